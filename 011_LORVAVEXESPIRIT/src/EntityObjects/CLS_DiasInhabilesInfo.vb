' Pairs a described event and its TipoEvento text with a Detalle list, empty on creation, of dated
' entries each keyed by Clave.
Namespace EntityObjects
    Public Class CLS_DiasInhabilesInfo
        Public Property Descripcion As String
        Public Property Id As Integer
        Public Property TipoEvento As String
        Public Property Detalle As New List(Of CLS_DiasInhabilesDETInfo)
    End Class

    Public Class CLS_DiasInhabilesDETInfo
        Public Property Clave As String
        Public Property Fecha As Date
    End Class
End Namespace
