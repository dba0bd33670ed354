' A costing record whose totals (Instructor, PorPersona, Recursos, Total) are stored Decimal
' fields, not computed from Detalle, whose rows carry name, note, cost and num229. Costos is text.
Namespace EntityObjects
    Public Class CLS_RecursosNecesarios2Info
        Public Property Costos As String
        Public Property Id As Integer
        Public Property Instructor As Decimal
        Public Property PorPersona As Decimal
        Public Property Recursos As Decimal
        Public Property Total As Decimal
        Public Property Detalle As New List(Of CLS_RecursosNecesarios2DETInfo)
    End Class

    Public Class CLS_RecursosNecesarios2DETInfo
        Public Property Costo As Decimal
        Public Property Nombre As String
        Public Property Nota As String
        Public Property num229 As Decimal
    End Class
End Namespace
