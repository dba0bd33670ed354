' Uses the Global namespace like CLS_HijosInfo; each record pairs a Date with a Tope and three
' zone amounts, all Decimal.
Namespace Global.LORVAVEX.ZALBENO.EntityObjects
    Public Class CLS_HistorialMinimosInfo
        Public Property Fecha As Date
        Public Property Id As Integer
        Public Property Tope As Decimal
        Public Property ZonaA As Decimal
        Public Property ZonaB As Decimal
        Public Property ZonaC As Decimal
    End Class
End Namespace
