''' <summary>
''' A report request and its result: the filter the data object applies (a year or a period key)
''' and the rows it returned.
''' </summary>
Public Class CLS_ReporteInfo
    Public Property Filtro As String
    Public Property Datos As DataTable
End Class
