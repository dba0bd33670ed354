' A flat row type for payroll receipt lines: every line repeats the worker's bank, address and
' social security data alongside its own amount, so grouping lines into one receipt is up to the
' code that reads them. Properties are listed alphabetically, with amounts as Decimal and dates as
' Date.
Namespace Global.LORVAVEX.MINETRA.Satelites.Facturak.Entity
    ''' <summary>
    ''' One line of a stamped payroll receipt (CFDI nómina): the worker, the pay period and one perception,
    ''' deduction or other payment.
    ''' </summary>
    Public Class CLS_ReciboInfo
        Public Property Banco As String
        Public Property CLABE As String
        Public Property CURP As String
        Public Property Calle As String
        Public Property Clave As String
        Public Property CodigoPostal As String
        Public Property Colonia As String
        Public Property Concepto As String
        Public Property ConceptoPago As String
        Public Property CuentaBancaria As String
        ''' <summary>
        ''' Deductions, exempt and taxed perceptions and other payments each have their own Decimal
        ''' field. A single String, TipoPercepcion_Deduccion, serves both perceptions and
        ''' deductions.
        ''' </summary>
        Public Property DeduccionImporte As Decimal
        Public Property Departamento As String
        Public Property Email As String
        Public Property Estado As String
        ''' <summary>
        ''' The four Date properties keep Date.MinValue when not filled, and the caller must tell
        ''' that apart from a real period date.
        ''' </summary>
        Public Property FechaFinalPago As Date
        Public Property FechaInicialPago As Date
        Public Property FechaInicioRelLaboral As Date
        Public Property FechaPago As Date
        Public Property ImporteExento As Decimal
        Public Property ImporteGravado As Decimal
        Public Property Localidad As String
        Public Property MetodoPago As String
        Public Property Municipio As String
        Public Property NoExterior As String
        Public Property NumEmpleado As String
        Public Property NumSeguridadSocial As String
        Public Property OtroPagoClave As String
        Public Property OtroPagoConcepto As String
        Public Property OtroPagoImporte As Decimal
        Public Property PeriodicidadPago As String
        Public Property Puesto As String
        Public Property RFC As String
        Public Property RazonSocial As String
        Public Property RegistroPatronal As String
        Public Property SalarioBaseCotApor As Decimal
        Public Property SalarioDiarioIntegrado As Decimal
        Public Property Sindicalizado As String
        Public Property TipoContrato As String
        Public Property TipoMovimiento As String
        Public Property TipoOtroPago As String
        Public Property TipoPercepcion_Deduccion As String
        ''' <summary>
        ''' Total is its own stored Decimal and is not calculated from the amount fields in this
        ''' class.
        ''' </summary>
        Public Property Total As Decimal
        Public Property Version As String
    End Class
End Namespace
