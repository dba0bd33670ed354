''' <summary>
''' A payroll period (dbENC46 with its dbDET46 detail): the payroll type, key, description, the
''' period dates, the administrative cut-off dates and the status.
''' </summary>
Public Class CLS_PeriodoInfo
    Public Property Id As Integer
    Public Property TipoNomina As Integer
    Public Property Descripcion As String
    Public Property Clave As String
    Public Property FechaInicial As Date
    Public Property FechaFinal As Date
    Public Property FechaCorteInicial As Date
    Public Property FechaCorteFinal As Date
    Public Property Estatus As String
End Class
