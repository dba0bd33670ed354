' Declared with Global, so it lands in LORVAVEX.ZALBENO.EntityObjects whatever the root namespace
' is; rows keep Edad as a Decimal beside FechaNacimiento.
Namespace Global.LORVAVEX.ZALBENO.EntityObjects
    Public Class CLS_HijosInfo
        Public Property Id As Integer
        Public Property Nombre As String
        Public Property Detalle As New List(Of CLS_HijosDETInfo)
    End Class

    Public Class CLS_HijosDETInfo
        Public Property Edad As Decimal
        Public Property FechaNacimiento As Date
        Public Property Nombre As String
    End Class
End Namespace
