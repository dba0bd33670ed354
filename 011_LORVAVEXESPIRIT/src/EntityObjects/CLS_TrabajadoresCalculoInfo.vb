' Declared as a relative namespace, so it nests under the project's root namespace, unlike the
' Global ones. The class is a flat set of auto-properties with no logic, so every value comes from
' whatever fills it.
Namespace EntityObjects
    ''' <summary>
    ''' The worker being calculated (book "Trabajadores de Calculo", dbTRABAJADORESCALCULO, a row a
    ''' worker): the data the calculation procedures read, and the period's absence day counts.
    ''' </summary>
    Public Class CLS_TrabajadoresCalculoInfo
        Public Property Clave As String
        Public Property ClaveCompania As String
        Public Property ClaveSucursal As String
        ''' <summary>
        ''' A Date property that is not filled keeps Date.MinValue (1 January of year 1), which
        ''' looks the same here as a real date.
        ''' </summary>
        Public Property FechaUltimoMov As Date
        Public Property ClaveTipoNomina As String
        Public Property DiasTrabajados As Integer
        Public Property TipoTrabajador As String
        ''' <summary>
        ''' Salaries and factors are Double, not Decimal as in the Facturak entities, so binary
        ''' rounding applies to them.
        ''' </summary>
        Public Property SueldoIntegrado As Double
        Public Property SueldoDiario As Double
        Public Property CategoriaFactor As String
        Public Property DiasMovimiento As Integer
        Public Property SalarioAnterior As Double
        Public Property ClaveDepartamento As String
        Public Property ClavePuesto As String
        Public Property Descanso1 As String
        Public Property f_pvaca As Double
        Public Property FechaIngreso As Date
        Public Property FechaAlta As Date
        Public Property f_vaca As Double
        ''' <summary>
        ''' Aplica_Uma, like Descanso1 and TipoFactor, is text, not a Boolean or number; its
        ''' accepted values are set by the code that reads it.
        ''' </summary>
        Public Property Aplica_Uma As String
        Public Property FechaIniciaCredito As Date
        Public Property FechaOtorgamiento As Date
        Public Property ValorCredito As Double
        Public Property TipoFactor As String
        Public Property MovimientoEnPeriodoActual As Integer
        ''' <summary>
        ''' The day counts from here to DVAC are whole Integers and start at 0 when not set.
        ''' </summary>
        Public Property DIASF As Integer
        Public Property DPXP As Integer
        Public Property DINCAP As Integer
        Public Property DIASM As Integer
        Public Property DIAST As Integer
        Public Property DIASO As Integer
        Public Property DIASP As Integer
        Public Property DIASR As Integer
        Public Property DIASS As Integer
        Public Property DIASC As Integer
        Public Property DDESC As Integer
        Public Property DIASX As Integer
        Public Property DVAC As Integer
    End Class
End Namespace
