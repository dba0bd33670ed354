' A keyed table whose rows have the same four Decimal columns as CLS_TablaArt114DETInfo, with no
' description or Subsidio on the header.
Namespace EntityObjects
    Public Class CLS_TablaInfo
        Public Property ClaveTabla As String
        Public Property Id As Integer
        Public Property Detalle As New List(Of CLS_TablaDETInfo)
    End Class

    Public Class CLS_TablaDETInfo
        Public Property CuotaFija As Decimal
        Public Property LimInferior As Decimal
        Public Property LimSuperior As Decimal
        Public Property Porc_Exced As Decimal
    End Class
End Namespace
