' A plain keyed record: Clave, Descripcion and numeric Id.
Namespace EntityObjects
    Public Class CLS_FrecuenciaInfo
        Public Property Clave As String
        Public Property Descripcion As String
        Public Property Id As Integer
    End Class
End Namespace
