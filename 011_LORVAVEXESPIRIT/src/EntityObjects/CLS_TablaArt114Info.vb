' A keyed table with a Decimal Subsidio and rows of lower and upper limits, fixed amount and
' percentage. The spelling PorcExedente differs from Porc_Exced in CLS_TablaDETInfo, so name-based
' mapping must use each spelling.
Namespace EntityObjects
    Public Class CLS_TablaArt114Info
        Public Property Clave As String
        Public Property Descripcion As String
        Public Property Id As Integer
        Public Property Subsidio As Decimal
        Public Property Detalle As New List(Of CLS_TablaArt114DETInfo)
    End Class

    Public Class CLS_TablaArt114DETInfo
        Public Property CuotaFija As Decimal
        Public Property LimInferior As Decimal
        Public Property LimSuperior As Decimal
        Public Property PorcExedente As Decimal
    End Class
End Namespace
