' A flat keyed record with country fields and Porcentaje, which is held as text rather than a
' number.
Namespace EntityObjects
    Public Class CLS_EntidadFederativaInfo
        Public Property ClaveEntidad As String
        Public Property Codigo As String
        Public Property EntidadFederativa As String
        Public Property Id As Integer
        Public Property Pais As String
        Public Property PaisSAT As String
        Public Property Porcentaje As String
    End Class
End Namespace
