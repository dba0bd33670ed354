' A header with dated note rows; each row's text property shares the name Detalle with the
' header's list.
Namespace EntityObjects
    Public Class CLS_RegistroNotasInfo
        Public Property Descripcion As String
        Public Property Id As Integer
        Public Property Detalle As New List(Of CLS_RegistroNotasDETInfo)
    End Class

    Public Class CLS_RegistroNotasDETInfo
        Public Property Detalle As String
        Public Property FechaRegistro As Date
    End Class
End Namespace
