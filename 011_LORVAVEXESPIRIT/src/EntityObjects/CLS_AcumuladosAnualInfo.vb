' Holds one worker's yearly accumulated values: the header holds the year as text and the worker
' key. Detalle starts as an empty list for each instance and takes rows keyed by concept, each
' with five Decimal amounts.
Namespace EntityObjects
    Public Class CLS_AcumuladosAnualInfo
        Public Property Ano As String
        Public Property ClaveTrabajador As String
        Public Property Id As Integer
        Public Property Detalle As New List(Of CLS_AcumuladosAnualDETInfo)
    End Class

    Public Class CLS_AcumuladosAnualDETInfo
        Public Property Aguinaldo As Decimal
        Public Property Anual As Decimal
        Public Property ClaveConcepto As String
        Public Property Especial As Decimal
        Public Property Finiquito As Decimal
        Public Property PTU As Decimal
    End Class
End Namespace
