' Keeps one worker's exit record in memory and moves it to and from SQL Server through stored
' procedures, opening a new connection for each call. LoadFiniquito fills the fields from a record
' Id and then reads the concept detail into the Conceptos collection. Insert, Update,
' UpdateFiniquitoDetalle, Close and Delete write that state back, and Insert sets Id from the new
' key. CalculoFiniquito loads the worker and the pay period that holds the exit date, sets global
' parameters and tables, derives worked days, runs the calculation, then reloads the detail and
' marks the record. Every database method catches its own errors and shows them in a message box
' instead of throwing.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.SqlClient
Imports System.Windows.Forms
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Partial Public Class CLS_FINIQUITO
    ''' <summary>
    ''' Key of the stored record. It stays 0 until LoadFiniquito, Insert or GetExisteFiniquitoMasivo
    ''' assigns it, and every per-record procedure in this class is called with it, so it must be
    ''' set before Update, Delete, Close or any detail call.
    ''' </summary>
    Private _ID As Integer
    ''' <summary>
    ''' Worker key. The detail loaders use it to build the concept catalog, and CalculoFiniquito
    ''' uses it to build the worker object, so it must be set before either runs. Because it
    ''' defaults to an empty string, the Trim calls on it never meet Nothing.
    ''' </summary>
    Private _CLAVE_TRABAJADOR As String = ""
    Private _nombre As String = ""
    Private _rfc As String = ""
    Private _CLAVE_COMPANIA As String = ""
    Private _CLAVE_SUCURSAL As String = ""
    Private _CLAVE_CENTRO As String = ""
    Private _CLAVE_PUESTO As String = ""
    Private _CLAVE_DEPTO As String = ""
    ''' <summary>
    ''' The factor type and integration factor are only stored, loaded and sent to Insert and
    ''' Update. No calculation in this class reads them.
    ''' </summary>
    Private _tipo_factor As String = ""
    Private _factor_integracion As Double = 0
    Private _sueldo_diario As Double = 0
    Private _sueldo_integrado As Double = 0
    Private _percepcion_mes As Double = 0
    Private _ispt_mes As Double = 0
    Private _anios As Integer = 0
    Private _meses As Integer = 0
    Private _dias As Integer = 0
    ''' <summary>
    ''' Both dates default to the moment the object is built. Antiguedad is derived only when one of
    ''' the two date setters runs, so a new object reports 0 until then.
    ''' </summary>
    Private _fecha_baja As Date = Date.Now
    Private _fecha_ingreso As Date = Date.Now
    ''' <summary>
    ''' Seniority in years. Only the FechaIngreso and FechaBaja setters write it. LoadFiniquito
    ''' assigns the date fields directly, so it leaves this value as it was.
    ''' </summary>
    Private _antiguedad As Double = 0
    Private _cheque As Double = 0
    ''' <summary>
    ''' Application date. It is sent to Insert, Update, Close, Close_Saldar and the table setup in
    ''' CalculoFiniquito. It defaults to the current time, and LoadFiniquito also falls back to the
    ''' current time when the column is null.
    ''' </summary>
    Private _fecha_finiquito As Date = Date.Now
    ''' <summary>
    ''' When False, CalculoFiniquito forces the worker's worked days to 0 after every other day
    ''' adjustment. A True value keeps the computed days.
    ''' </summary>
    Private _considera_nomina As Boolean = False
    ''' <summary>
    ''' Text mode sent trimmed by Insert and Update. "MANUAL" is both the default here and the
    ''' fallback when the loaded column is null, so it is never Nothing unless a caller assigns
    ''' Nothing.
    ''' </summary>
    Private _modo As String = "MANUAL"

    ''' <summary>
    ''' Catalog key of the settlement type. GetConfiguracionFiniquito uses it to pick the catalog
    ''' row that fills the indemnity and seniority amounts below.
    ''' </summary>
    Private _CLAVE_FINIQUITO As String
    Private _CLAVE_CAUSA As String

    ''' <summary>
    ''' These seven amounts are filled together by GetConfiguracionFiniquito from the first catalog
    ''' row matching ClaveFiniquito. When no row matches, each one keeps its previous value, which
    ''' is 0 on a new object. A null column becomes 0.
    ''' </summary>
    Private _indem_dias_fijos As Double = 0
    Private _indem_meses_fijos As Double = 0
    Private _indem_importe_fijo As Double = 0

    Private _antig_dias_variables As Double = 0
    Private _antig_meses_variables As Double = 0
    Private _antig_importe_variable As Double = 0

    Private _prima_antiguedad As Double = 0

    Private _salario_minimo As Double
    ''' <summary>
    ''' CalculoFiniquito copies these three benefit values into the worker object before anything
    ''' else is calculated. They have no initializer, so they are 0 unless a caller sets them.
    ''' </summary>
    Private _dias_aguinaldo As Double
    Private _dias_vacaciones As Double
    Private _porcentaje_prima As Double
    ''' <summary>
    ''' Yes/no flag kept as text with "NO" as its default. Insert and Update send it as is, without
    ''' trimming.
    ''' </summary>
    Private _liquidaSaldos As String = "NO" '-> #022128

    ''' <summary>
    ''' CalculoFiniquito reads the validity history only when this is exactly "SI". Insert and
    ''' Update call Trim on it, so it must be assigned first. LoadFiniquito supplies "NO" when the
    ''' column is null.
    ''' </summary>
    Private _historial_vig As String '-> 040118

    ''' <summary>
    ''' Has no initializer and is not loaded by LoadFiniquito. Insert and Update call Trim on it, so
    ''' a caller must assign it before either, or the call fails inside the Try and only a message
    ''' is shown.
    ''' </summary>
    Private _operacion As String '-> 020218

    ''' <summary>
    ''' Concept collection shared by the detail loaders, CalculoFiniquito and
    ''' UpdateFiniquitoDetalle. Each loader replaces it with a fresh catalog for the worker before
    ''' copying the stored amounts in, so references taken earlier stop reflecting the current
    ''' collection.
    ''' </summary>
    Private mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    ''' <summary>
    ''' Chooses the starting date for worked days in CalculoFiniquito. True uses the stored entry
    ''' date. False picks among the worker's entry date, last movement date and period start.
    ''' </summary>
    Private _calculo_por_dias As Boolean = False

    Private _Calculado As String '-> 240419

    ''' <summary>
    ''' Category and Estado_Calculo have no initializer, and Insert and Update trim both.
    ''' LoadFiniquito defaults them to "NORMAL" and "Previo" when the columns are null.
    ''' </summary>
    Private _Categoria As String
    Private _Confijos As Integer
    Private _Cat_Pago As Integer = 0
    Private _Estado_Calculo As String

    Private _foliouuid As String
    ''' <summary>
    ''' LoadFiniquito turns a null stamp date into Nothing, which a Date holds as its minimum value.
    ''' </summary>
    Private _fecha_timbrado As Date
    Private _fecha_pago As Date

    ''' <summary>
    ''' Kept here as a Boolean but stored as "SI"/"NO". Insert and Update convert it to text, and
    ''' LoadFiniquito sets it to True only when the column equals "SI" exactly.
    ''' </summary>
    Private _AplicaPagoSubs As Boolean

    ''' <summary>
    ''' No initializer. Insert and Update trim it, so it must be set first. LoadFiniquito defaults
    ''' it to "NO".
    ''' </summary>
    Private _PagaVac As String

    Public Property PagaVac As String
        Get
            Return _PagaVac
        End Get
        Set(ByVal value As String)
            _PagaVac = value
        End Set
    End Property

    Public Property Fecha_Pago As Date
        Get
            Return _fecha_pago
        End Get
        Set(ByVal value As Date)
            _fecha_pago = value
        End Set
    End Property

    Public Property Fecha_Timbrado As Date
        Get
            Return _fecha_timbrado
        End Get
        Set(ByVal value As Date)
            _fecha_timbrado = value
        End Set
    End Property

    Public Property FolioUUID As String
        Get
            Return _foliouuid
        End Get
        Set(ByVal value As String)
            _foliouuid = value
        End Set
    End Property

    Public Property Estado_Calculo As String
        Get
            Return _Estado_Calculo
        End Get
        Set(ByVal value As String)
            _Estado_Calculo = value
        End Set
    End Property


    Public Property Cat_Pago As Integer
        Get
            Return _Cat_Pago
        End Get
        Set(ByVal value As Integer)
            _Cat_Pago = value
        End Set
    End Property

    Public Property Confijos As Integer
        Get
            Return _Confijos
        End Get
        Set(ByVal value As Integer)
            _Confijos = value
        End Set
    End Property

    Public Property Categoria As String
        Get
            Return _Categoria
        End Get
        Set(ByVal value As String)
            _Categoria = value
        End Set
    End Property

    Public Property operacion() As String
        Get
            Return _operacion
        End Get
        Set(ByVal value As String)
            _operacion = value
        End Set
    End Property

    Public Property modo() As String
        Get
            Return _modo
        End Get
        Set(ByVal value As String)
            _modo = value
        End Set
    End Property

    Public Property Historial_Vig() As String
        Get
            Return _historial_vig
        End Get
        Set(ByVal value As String)
            _historial_vig = value
        End Set
    End Property

    Public Property Id() As Integer
        Get
            Return _ID
        End Get
        Set(ByVal value As Integer)
            _ID = value
        End Set
    End Property

    Public Property Calculado() As String '-> 240419
        Get
            Return _Calculado
        End Get
        Set(ByVal value As String)
            _Calculado = value
        End Set
    End Property

    Public Property ClaveTrabajador() As String
        Get
            Return _CLAVE_TRABAJADOR
        End Get
        Set(ByVal value As String)
            _CLAVE_TRABAJADOR = value
        End Set
    End Property

    Public Property Nombre() As String
        Get
            Return _nombre
        End Get
        Set(ByVal value As String)
            _nombre = value
        End Set
    End Property

    Public Property RFC() As String
        Get
            Return _rfc
        End Get
        Set(ByVal value As String)
            _rfc = value
        End Set
    End Property

    Public Property ClaveCompania() As String
        Get
            Return _CLAVE_COMPANIA
        End Get
        Set(ByVal value As String)
            _CLAVE_COMPANIA = value
        End Set
    End Property

    Public Property ClaveSucursal() As String
        Get
            Return _CLAVE_SUCURSAL
        End Get
        Set(ByVal value As String)
            _CLAVE_SUCURSAL = value
        End Set
    End Property

    Public Property ClaveCentro() As String
        Get
            Return _CLAVE_CENTRO
        End Get
        Set(ByVal value As String)
            _CLAVE_CENTRO = value
        End Set
    End Property

    Public Property ClavePuesto() As String
        Get
            Return _CLAVE_PUESTO
        End Get
        Set(ByVal value As String)
            _CLAVE_PUESTO = value
        End Set
    End Property

    Public Property ClaveDepartamento() As String
        Get
            Return _CLAVE_DEPTO
        End Get
        Set(ByVal value As String)
            _CLAVE_DEPTO = value
        End Set
    End Property

    Public Property TipoFactor() As String
        Get
            Return _tipo_factor
        End Get
        Set(ByVal value As String)
            _tipo_factor = value
        End Set
    End Property

    Public Property FactorIntegracion() As Double
        Get
            Return _factor_integracion
        End Get
        Set(ByVal value As Double)
            _factor_integracion = value
        End Set
    End Property

    Public Property SalarioDiario() As Double
        Get
            Return _sueldo_diario
        End Get
        Set(ByVal value As Double)
            _sueldo_diario = value
        End Set
    End Property

    Public Property SalarioIntegrado() As Double
        Get
            Return _sueldo_integrado
        End Get
        Set(ByVal value As Double)
            _sueldo_integrado = value
        End Set
    End Property

    Public Property PercepcionesMes() As Double
        Get
            Return _percepcion_mes
        End Get
        Set(ByVal value As Double)
            _percepcion_mes = value
        End Set
    End Property

    Public Property ISPT() As Double
        Get
            Return _ispt_mes
        End Get
        Set(ByVal value As Double)
            _ispt_mes = value
        End Set
    End Property

    Public Property Anios() As Integer
        Get
            Return _anios
        End Get
        Set(ByVal value As Integer)
            _anios = value
        End Set
    End Property

    Public Property Meses() As Integer
        Get
            Return _meses
        End Get
        Set(ByVal value As Integer)
            _meses = value
        End Set
    End Property

    Public Property Dias() As Integer
        Get
            Return _dias
        End Get
        Set(ByVal value As Integer)
            _dias = value
        End Set
    End Property

    Public Property FechaIngreso() As Date
        Get
            Return _fecha_ingreso
        End Get
        Set(ByVal value As Date)
            _fecha_ingreso = value
            ' Counts both end days and divides by 365. For example, 729 days between entry and
            ' exit gives (729 + 1) / 365 = 2.0 years. Leap days are not treated specially.
            _antiguedad = (DateDiff(DateInterval.Day, _fecha_ingreso, _fecha_baja) + 1) / 365
        End Set
    End Property

    Public Property FechaBaja() As Date
        Get
            Return _fecha_baja
        End Get
        Set(ByVal value As Date)
            _fecha_baja = value
            ' The same formula runs here, so setting the two dates in either order gives the same
            ' seniority once both are set.
            _antiguedad = (DateDiff(DateInterval.Day, _fecha_ingreso, _fecha_baja) + 1) / 365
        End Set
    End Property

    Public Property FechaAplicacion() As Date
        Get
            Return _fecha_finiquito
        End Get
        Set(ByVal value As Date)
            _fecha_finiquito = value
        End Set
    End Property

    Public Property Cheque() As Double
        Get
            Return _cheque
        End Get
        Set(ByVal value As Double)
            _cheque = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only. Its value changes only through the two date setters above.
    ''' </summary>
    Public ReadOnly Property Antiguedad() As Double
        Get
            Return _antiguedad
        End Get
    End Property

    Public Property ClaveFiniquito() As String
        Get
            Return _CLAVE_FINIQUITO
        End Get
        Set(ByVal value As String)
            _CLAVE_FINIQUITO = value
        End Set
    End Property

    Public Property ClaveCausa() As String
        Get
            Return _CLAVE_CAUSA
        End Get
        Set(ByVal value As String)
            _CLAVE_CAUSA = value
        End Set
    End Property

    Public Property ConsideraNomina() As Boolean
        Get
            Return _considera_nomina
        End Get
        Set(ByVal value As Boolean)
            _considera_nomina = value
        End Set
    End Property

    Public Property DiasAguinaldo() As Double
        Get
            Return _dias_aguinaldo
        End Get
        Set(ByVal value As Double)
            _dias_aguinaldo = value
        End Set
    End Property

    Public Property DiasVacaciones() As Double
        Get
            Return _dias_vacaciones
        End Get
        Set(ByVal value As Double)
            _dias_vacaciones = value
        End Set
    End Property

    ''' <summary>
    ''' Typed as Object so callers can pass text or numbers. CDbl turns "25" or 25 into 25.0 and
    ''' turns Nothing into 0. Non-numeric text throws InvalidCastException to the caller. The getter
    ''' returns the stored Double boxed.
    ''' </summary>
    Public Property PorcentajePrima() As Object
        Get
            Return _porcentaje_prima
        End Get
        Set(ByVal value As Object)
            _porcentaje_prima = CDbl(value)
        End Set
    End Property

    ''' <summary>
    ''' Exposes the shared collection by reference. Replacing it changes what UpdateFiniquitoDetalle
    ''' writes, and a later detail load replaces it again.
    ''' </summary>
    Public Property Conceptos() As CLS_COLLECTION_CONCEPTOS
        Get
            Return mCONCEPTOS
        End Get
        Set(ByVal value As CLS_COLLECTION_CONCEPTOS)
            mCONCEPTOS = value
        End Set
    End Property

    Public Property CalculoPorDias() As Boolean
        Get
            Return _calculo_por_dias
        End Get
        Set(ByVal value As Boolean)
            _calculo_por_dias = value
        End Set
    End Property
    Public Property LiquidaSaldos() As String '-> #022128
        Get
            Return _liquidaSaldos
        End Get
        Set(ByVal value As String)
            _liquidaSaldos = value
        End Set
    End Property

    Public Property AplicaPagoSubs() As Boolean
        Get
            Return _AplicaPagoSubs
        End Get
        Set(ByVal value As Boolean)
            _AplicaPagoSubs = value
        End Set
    End Property

    Public Property IndeminizacionDias() As Double
        Get
            Return _indem_dias_fijos
        End Get
        Set(ByVal value As Double)
            _indem_dias_fijos = value
        End Set
    End Property

    Public Property IndemnizacionMeses() As Double
        Get
            Return _indem_meses_fijos
        End Get
        Set(ByVal value As Double)
            _indem_meses_fijos = value
        End Set
    End Property

    Public Property IndemnizacionMonto() As Double
        Get
            Return _indem_importe_fijo
        End Get
        Set(ByVal value As Double)
            _indem_importe_fijo = value
        End Set
    End Property

    Public Property AntiguedadDias() As Double
        Get
            Return _antig_dias_variables
        End Get
        Set(ByVal value As Double)
            _antig_dias_variables = value
        End Set
    End Property

    Public Property AntiguedadMeses() As Double
        Get
            Return _antig_meses_variables
        End Get
        Set(ByVal value As Double)
            _antig_meses_variables = value
        End Set
    End Property

    Public Property AntiguedadMonto() As Double
        Get
            Return _antig_importe_variable
        End Get
        Set(ByVal value As Double)
            _antig_importe_variable = value
        End Set
    End Property

    Public Property PrimaAntiguedad() As Double
        Get
            Return _prima_antiguedad
        End Get
        Set(ByVal value As Double)
            _prima_antiguedad = value
        End Set
    End Property

    ''' <summary>
    ''' Does no setup. All state comes from the property setters, LoadFiniquito, or the field
    ''' initializers above.
    ''' </summary>
    Sub New()

    End Sub

    ''' <summary>
    ''' Asks the procedure for an existing record matching the company, the worker key and the exit
    ''' date, and stores the scalar it returns in Id. ClaveCompania, ClaveTrabajador and FechaBaja
    ''' must be set first. An empty result set converts to 0. On an error, Id is left unchanged.
    ''' </summary>
    Public Sub GetExisteFiniquitoMasivo()
        Dim existe As Integer
        Dim tcn As SqlConnection
        Dim cmd As SqlCommand
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                ' CommandTimeout is in seconds, so 30000 allows about eight hours. Every command
                ' in this class uses the same value.
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_GRL_GetExisteFiniquitoMasivo_"
                ' Parameters.Add with a name and a value lets the provider infer the SQL type from
                ' the .NET value. The company and worker keys are trimmed before they are sent.
                .Parameters.Add("@CVEEMPRESA", _CLAVE_COMPANIA.Trim)
                .Parameters.Add("@CVETRABAJADOR", _CLAVE_TRABAJADOR.Trim)
                .Parameters.Add("@FECHABAJA", _fecha_baja)
                existe = .ExecuteScalar
                _ID = existe
            End With
        Catch ex As Exception
            MessageBox.Show("GetExisteFiniquitoMasivo : " & ex.Message)
        Finally
            ' The Finally block runs after success and after the error message alike. It closes
            ' and disposes the connection and the command.
            tcn.Close()
            cmd.Dispose()
            tcn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Instance method that uses only its arguments. It returns the rows the procedure reports for
    ''' a company when comparing a previous and a new factor key at a given seniority. On an error
    ''' it shows a message and returns Nothing.
    ''' </summary>
    Public Function FactoresDiferentes(ByVal CveEmpresa As String, ByVal FactorAnterior As String, ByVal FactorNuevo As String, Antiguedad As Integer) As DataTable
        Dim tcn As SqlConnection
        Dim cmd As SqlCommand
        Dim dt As New DataTable
        Dim da As SqlDataAdapter
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_FINIQUITO_GetFiniquitosDiferenciaPrestaciones_"
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
                .Parameters.Add("@CVEFACTOR_ANT", FactorAnterior.Trim)
                .Parameters.Add("@CVEFACTOR_NEW", FactorNuevo.Trim)
                .Parameters.Add("@ANTIGUEDAD", Antiguedad)
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return dt
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.FactoresDiferentes : " & ex.Message)
        Finally
            tcn.Close()
            cmd.Dispose()
            dt.Dispose()
            da.Dispose()
            tcn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Shared check for a record Id. It returns the procedure's rows unchanged, so the caller
    ''' decides what the columns mean. On an error it returns Nothing after the message.
    ''' </summary>
    Public Shared Function ValidaNetoPagar(ByVal IdFin As Integer) As DataTable
        Dim tcn As SqlConnection
        Dim cmd As SqlCommand
        Dim dt As New DataTable
        Dim da As SqlDataAdapter
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_FIN_ValidanetoPagar_"
                .Parameters.Add("@ID_FINIQUITO", IdFin)
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return dt
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.ValidaNetoPagar : " & ex.Message)
        Finally
            tcn.Close()
            cmd.Dispose()
            dt.Dispose()
            da.Dispose()
            tcn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as ValidaNetoPagar, calling a different procedure for the same record Id. The
    ''' caller interprets the rows.
    ''' </summary>
    Public Shared Function ValidaNetoPercDedu(ByVal IdFin As Integer) As DataTable
        Dim tcn As SqlConnection
        Dim cmd As SqlCommand
        Dim dt As New DataTable
        Dim da As SqlDataAdapter
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_FIN_ValidanetoPercDedu_"
                .Parameters.Add("@ID_FINIQUITO", IdFin)
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return dt
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.ValidaNetoPercDedu : " & ex.Message)
        Finally
            tcn.Close()
            cmd.Dispose()
            dt.Dispose()
            da.Dispose()
            tcn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows of the closing check for the record Id. On an error it returns Nothing.
    ''' </summary>
    Public Shared Function ValidaCierreFiniquito(ByVal IdFin As Integer) As DataTable
        Dim tcn As SqlConnection
        Dim cmd As SqlCommand
        Dim dt As New DataTable
        Dim da As SqlDataAdapter
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_FIN_ValidaCierre_"
                .Parameters.Add("@ID_FINIQUITO", IdFin)
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return dt
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.ValidaCierreFiniquito : " & ex.Message)
        Finally
            tcn.Close()
            cmd.Dispose()
            dt.Dispose()
            da.Dispose()
            tcn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs the marking procedure through a fill, discarding its rows, and returns 0. On an error
    ''' it shows a message and also returns 0, the function's default, so the result cannot tell the
    ''' two cases apart. CalculoFiniquito calls it with an empty value after a calculation.
    ''' </summary>
    Public Shared Function MarcaFiniquito(ByVal IdFin As Integer, ByVal Valor As String) As Integer
        Dim tcn As SqlConnection
        Dim cmd As SqlCommand
        Dim dt As New DataTable
        Dim da As SqlDataAdapter
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_FINIQUITO_MarcaFiniquito_"
                .Parameters.Add("@ID_FINIQUITO", IdFin)
                .Parameters.Add("@VALOR", Valor.Trim)
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return 0
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.MarcaFiniquito : " & ex.Message)
        Finally
            tcn.Close()
            cmd.Dispose()
            dt.Dispose()
            da.Dispose()
            tcn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Takes no filter. It lists whatever the procedure returns for all companies.
    ''' </summary>
    Public Shared Function GetFiniquitosAtivos() As DataTable
        Dim tcn As SqlConnection
        Dim cmd As SqlCommand
        Dim dt As New DataTable
        Dim da As SqlDataAdapter
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_FINIQUITO_GetFiniquitosActivos_"
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return dt
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.GetFiniquitosAtivos : " & ex.Message)
        Finally
            tcn.Close()
            cmd.Dispose()
            dt.Dispose()
            da.Dispose()
            tcn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Passes a record Id to the procedure and returns its rows. On an error it returns Nothing.
    ''' </summary>
    Public Shared Function DesacumulaFiniquitos(ByVal id As Integer) As DataTable
        Dim tcn As SqlConnection
        Dim cmd As SqlCommand
        Dim dt As New DataTable
        Dim da As SqlDataAdapter
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_FIN_Desacumula_Finiquito_byID_"
                .Parameters.Add("@ID_FINIQUITO", id)
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return dt
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.DesacumulaFiniquitos : " & ex.Message)
        Finally
            tcn.Close()
            cmd.Dispose()
            dt.Dispose()
            da.Dispose()
            tcn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Converts the EXISTE column of the first row to Boolean. It returns False when no row comes
    ''' back, and False again after an error, since that is the function's default.
    ''' </summary>
    Public Shared Function ValidaConceptosFiniquitos(ByVal id As Integer) As Boolean
        Dim tcn As SqlConnection
        Dim cmd As SqlCommand
        Dim dt As New DataTable
        Dim da As SqlDataAdapter
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_FIN_ValidaConceptosFiniquitos_ByID_"
                .Parameters.Add("@ID_FINIQUITO", id)
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Return dt.Rows(0)("EXISTE")
                Else
                    Return False
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.ValidaConceptosFiniquitos : " & ex.Message)
        Finally
            tcn.Close()
            cmd.Dispose()
            dt.Dispose()
            da.Dispose()
            tcn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reads the PROCEDE column of the first row as the result. No rows gives False, and so does an
    ''' error.
    ''' </summary>
    Public Shared Function ValidaTimbradoFiniquito(ByVal id As Integer) As Boolean
        Dim tcn As SqlConnection
        Dim cmd As SqlCommand
        Dim dt As New DataTable
        Dim da As SqlDataAdapter
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_FIN_ValidaTimbradoFiniquito_ByID_"
                .Parameters.Add("@ID_FINIQUITO", id)
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Return dt.Rows(0)("PROCEDE")
                Else
                    Return False
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.ValidaTimbradoFiniquito : " & ex.Message)
        Finally
            tcn.Close()
            cmd.Dispose()
            dt.Dispose()
            da.Dispose()
            tcn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Lists records for one trimmed company key. The calculated filter is sent as an Integer here,
    ''' while GetFiniquitosDefinitivosPorEmpresa sends it as trimmed text.
    ''' </summary>
    Public Shared Function GetFiniquitosAtivosPorEmpresa(ByVal CveEmpresa As String, ByVal FinCalculados As Integer) As DataTable
        Dim tcn As SqlConnection
        Dim cmd As SqlCommand
        Dim dt As New DataTable
        Dim da As SqlDataAdapter
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_FINIQUITO_GetFiniquitosActivosEmpresa_"
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
                .Parameters.Add("@CALCULADOS", FinCalculados)
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return dt
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.GetFiniquitosAtivosPorEmpresa : " & ex.Message)
        Finally
            tcn.Close()
            cmd.Dispose()
            dt.Dispose()
            da.Dispose()
            tcn.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Same shape as GetFiniquitosAtivosPorEmpresa with a different procedure. Both arguments are
    ''' trimmed, so neither may be Nothing.
    ''' </summary>
    Public Shared Function GetFiniquitosDefinitivosPorEmpresa(ByVal CveEmpresa As String, ByVal FinCalculados As String) As DataTable
        Dim tcn As SqlConnection
        Dim cmd As SqlCommand
        Dim dt As New DataTable
        Dim da As SqlDataAdapter
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_FINIQUITO_GetFiniquitosDefinitivosEmpresa_"
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
                .Parameters.Add("@CALCULADOS", FinCalculados.Trim)
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return dt
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.GetFiniquitosDefinitivosPorEmpresa : " & ex.Message)
        Finally
            tcn.Close()
            cmd.Dispose()
            dt.Dispose()
            da.Dispose()
            tcn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns all rows the procedure reports, without any filter argument.
    ''' </summary>
    Public Shared Function GetFiniquitosCerrados() As DataTable
        Dim tcn As SqlConnection
        Dim cmd As SqlCommand
        Dim dt As New DataTable
        Dim da As SqlDataAdapter
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_FINIQUITO_GetFiniquitosCerrados_"
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return dt
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.GetFiniquitosCerrados : " & ex.Message)
        Finally
            tcn.Close()
            cmd.Dispose()
            dt.Dispose()
            da.Dispose()
            tcn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The worker key is sent untrimmed here, unlike the other lookups in this class, so any
    ''' padding reaches the procedure.
    ''' </summary>
    Public Shared Function GetFiniquitosCerradosByTrabajador(ByVal ClaveTrabajador As String) As DataTable
        Dim tcn As SqlConnection
        Dim cmd As SqlCommand
        Dim dt As New DataTable
        Dim da As SqlDataAdapter
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_FIN_GetCatalogoFiniquitosCerradosByTrabajador_"
                .Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return dt
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.GetFiniquitosCerradosByTrabajador : " & ex.Message)
        Finally
            tcn.Close()
            cmd.Dispose()
            dt.Dispose()
            da.Dispose()
            tcn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Instance method that uses only its two arguments, both trimmed. It returns the procedure's
    ''' rows for that worker in that company.
    ''' </summary>
    Public Function GetSaldosByTrabajador(ByVal ClaveEmpresa As String, ByVal ClaveTrabajador As String) As DataTable
        Dim tcn As SqlConnection
        Dim cmd As SqlCommand
        Dim dt As New DataTable
        Dim da As SqlDataAdapter
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_FIN_GetSaldosByTrabajador_"
                .Parameters.Add("@CVEEMP", ClaveEmpresa.Trim)
                .Parameters.Add("@CVETRA", ClaveTrabajador.Trim)
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return dt
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.GetSaldosByTrabajador : " & ex.Message)
        Finally
            tcn.Close()
            cmd.Dispose()
            dt.Dispose()
            da.Dispose()
            tcn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Loads one record by Id into the fields and then reads its concept detail through
    ''' GetFiniquitoDetalle2. Any error, including a missing row, is caught and shown with the last
    ''' step label reached.
    ''' </summary>
    Public Sub LoadFiniquito(ByVal IdFiniquito As Integer)
        Dim tcn As SqlConnection
        Dim cmd As SqlCommand
        Dim dt As New DataTable
        Dim da As SqlDataAdapter
        ' Step label naming the last block entered. The error message includes it, which narrows
        ' down which column failed to convert.
        Dim paso As String = ""
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_FINIQUITO_GetFiniquito_"
                .Parameters.Add("@ID_FINIQUITO", IdFiniquito)
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                If dt IsNot Nothing Then
                    ' Only the first row is read. An empty result throws here, before any step
                    ' label is set, so the message shows an empty label and the fields keep their
                    ' old values.
                    Dim row As DataRow = dt.Rows(0)
                    paso = "Paso 1"
                    _ID = IdFiniquito
                    ' Each column follows the same pattern: a null becomes a default, and
                    ' otherwise the value is converted implicitly to the field type. IIf evaluates
                    ' both arms, which is harmless here because each arm only reads the row.
                    _CLAVE_TRABAJADOR = IIf(Not IsDBNull(row("CLAVE_TRABAJADOR")), row("CLAVE_TRABAJADOR"), "")
                    _nombre = IIf(Not IsDBNull(row("nombre")), row("nombre"), "")
                    _rfc = IIf(Not IsDBNull(row("rfc")), row("rfc"), "")
                    _CLAVE_COMPANIA = IIf(Not IsDBNull(row("CLAVE_COMPANIA")), row("CLAVE_COMPANIA"), "")
                    _CLAVE_SUCURSAL = IIf(Not IsDBNull(row("CLAVE_SUCURSAL")), row("CLAVE_SUCURSAL"), "")
                    _CLAVE_DEPTO = IIf(Not IsDBNull(row("CLAVE_DEPTO")), row("CLAVE_DEPTO"), "")
                    _CLAVE_PUESTO = IIf(Not IsDBNull(row("CLAVE_PUESTO")), row("CLAVE_PUESTO"), "")
                    paso = "Paso 2"
                    ' A null date becomes Nothing, that is the minimum Date. Assigning the field
                    ' directly does not recompute Antiguedad the way the FechaIngreso setter does.
                    _fecha_ingreso = IIf(Not IsDBNull(row("fecha_ingreso")), row("fecha_ingreso"), Nothing)
                    _tipo_factor = IIf(Not IsDBNull(row("tipo_factor")), row("tipo_factor"), "")
                    _factor_integracion = IIf(Not IsDBNull(row("factor_integracion")), row("factor_integracion"), 0)
                    _sueldo_diario = IIf(Not IsDBNull(row("salario_diario")), row("salario_diario"), 0)
                    _sueldo_integrado = IIf(Not IsDBNull(row("salario_integrado")), row("salario_integrado"), 0)
                    _percepcion_mes = IIf(Not IsDBNull(row("percepcion_mes")), row("percepcion_mes"), 0)
                    _cheque = IIf(Not IsDBNull(row("cheque")), row("cheque"), 0)
                    _ispt_mes = IIf(Not IsDBNull(row("ispt_mes")), row("ispt_mes"), 0)
                    paso = "Paso 3"
                    ' The exit date is also assigned directly, so Antiguedad still reflects
                    ' whatever dates were set through the properties before this load.
                    _fecha_baja = IIf(Not IsDBNull(row("fecha_baja")), row("fecha_baja"), Nothing)
                    _CLAVE_FINIQUITO = IIf(Not IsDBNull(row("CLAVE_FINIQUITO")), row("CLAVE_FINIQUITO"), "")
                    _CLAVE_CAUSA = IIf(Not IsDBNull(row("CLAVE_CAUSA")), row("CLAVE_CAUSA"), "")
                    _considera_nomina = IIf(Not IsDBNull(row("considera_nomina")), row("considera_nomina"), False)
                    ' A null application date falls back to the current time, matching the field
                    ' initializer.
                    _fecha_finiquito = IIf(Not IsDBNull(row("fecha_aplicacion")), row("fecha_aplicacion"), Date.Now)
                    '-> #190220
                    _fecha_pago = IIf(Not IsDBNull(row("fecha_pago")), row("fecha_pago"), Date.Now)
                    _liquidaSaldos = IIf(Not IsDBNull(row("liquida_Saldos")), row("liquida_Saldos"), "NO") '-> #022128
                    _Calculado = IIf(Not IsDBNull(row("calculado")), row("calculado"), "")  '-> 240419
                    _historial_vig = IIf(Not IsDBNull(row("historial_vig")), row("historial_vig"), "NO")    '-> 040118
                    paso = "Paso 4"
                    ' These defaults match the values Insert and Update expect to be able to trim,
                    ' so a loaded record can be saved without setting them first.
                    _Categoria = IIf(Not IsDBNull(row("categoria_con")), row("categoria_con"), "NORMAL")
                    _Confijos = IIf(Not IsDBNull(row("CON_FIJOS")), row("CON_FIJOS"), 0)
                    _Cat_Pago = IIf(Not IsDBNull(row("CAT_PAGO")), row("CAT_PAGO"), 0)
                    _Estado_Calculo = IIf(Not IsDBNull(row("ESTADO_CALCULO")), row("ESTADO_CALCULO"), "Previo")

                    _foliouuid = IIf(Not IsDBNull(row("FOLIO_UUID")), row("FOLIO_UUID"), "")
                    _fecha_timbrado = IIf(Not IsDBNull(row("FECHA_TIMBRADO")), row("FECHA_TIMBRADO"), Nothing)

                    _modo = IIf(Not IsDBNull(row("modo")), row("modo"), "MANUAL")

                    ' Unlike the other columns, this one has no null check. Only the exact text
                    ' "SI" yields True, and any other value yields False.
                    _AplicaPagoSubs = IIf(row("APLICA_PAGO_SUBS") = "SI", True, False)
                    _PagaVac = IIf(Not IsDBNull(row("PAGA_VAC")), row("PAGA_VAC"), "NO")
                    paso = "Paso 5"
                    ' Runs after _ID and _CLAVE_TRABAJADOR are set, because the detail query uses
                    ' the Id and the concept catalog is built from the worker key.
                    GetFiniquitoDetalle2()
                    paso = "Paso 6"
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.GetFiniquitoDetalle (" & paso.Trim & ") : " & ex.Message)
        Finally
            tcn.Close()
            cmd.Dispose()
            da.Dispose()
            dt.Dispose()
            tcn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the stored detail for the current Id into a fresh catalog, matching rows by trimmed
    ''' concept key only. When two rows share a key, both write to the same concept and the later
    ''' row wins. Cap4 and Saldo are always reset to 0.
    ''' </summary>
    Private Function GetFiniquitoDetalle() As CLS_COLLECTION_CONCEPTOS
        Dim tcn As SqlConnection
        Dim cmd As SqlCommand
        Dim dt As New DataTable
        Dim da As SqlDataAdapter
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_FINIQUITO_GetFiniquitoDetalle_"
                .Parameters.Add("@ID_FINIQUITO", _ID)
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                ' The catalog is built before the rows are copied, so concepts without a stored
                ' row keep their catalog values.
                mCONCEPTOS = CLS_CONCEPTO.GetCatalogoConceptosToCalculo2(_CLAVE_TRABAJADOR)
                If dt IsNot Nothing Then
                    For Each row As DataRow In dt.Rows
                        Dim cveconce As String = row("CLAVE_CONCEPTO")
                        cveconce = cveconce.Trim
                        With mCONCEPTOS
                            .Item(cveconce).Id = row("ID")
                            .Item(cveconce).Cap1 = IIf(Not IsDBNull(row("cap1")), row("cap1"), 0)
                            .Item(cveconce).Cap2 = IIf(Not IsDBNull(row("cap2")), row("cap2"), 0)
                            .Item(cveconce).Cap3 = IIf(Not IsDBNull(row("cap3")), row("cap3"), 0)
                            .Item(cveconce).Cap4 = 0
                            .Item(cveconce).Total = IIf(Not IsDBNull(row("total")), row("total"), 0)
                            .Item(cveconce).Exento = IIf(Not IsDBNull(row("exento")), row("exento"), 0)
                            .Item(cveconce).Saldo = 0
                            .Item(cveconce).Capturado = IIf(Not IsDBNull(row("capturado")), row("capturado"), 0)
                        End With
                    Next row
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.GetFiniquitoDetalle : " & ex.Message)
        Finally
            tcn.Close()
            cmd.Dispose()
            dt.Dispose()
            da.Dispose()
            tcn.Dispose()
        End Try
    End Function

    '-> Cargar detalle 040118
    Private Function GetFiniquitoDetalle2() As CLS_COLLECTION_CONCEPTOS
        Dim tcn As SqlConnection
        Dim cmd As SqlCommand
        Dim dt As New DataTable
        Dim da As SqlDataAdapter
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_FINIQUITO_GetFiniquitoDetalle_"
                .Parameters.Add("@ID_FINIQUITO", _ID)
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                mCONCEPTOS = CLS_CONCEPTO.GetCatalogoConceptosToCalculo2(_CLAVE_TRABAJADOR)
                If dt IsNot Nothing Then
                    For Each row As DataRow In dt.Rows
                        Dim cveconce As String = row("CLAVE_CONCEPTO")
                        cveconce = cveconce.Trim
                        ' The loan Id is read without a null check, so the procedure must return a
                        ' value for every row.
                        Dim id_pres As Integer = row("ID_PRESTAMO")
                        If mCONCEPTOS IsNot Nothing Then
                            For Each conc As CLS_CONCEPTO In mCONCEPTOS
                                ' Both keys are trimmed before comparing, so padding differences
                                ' between the catalog and the detail rows do not prevent a match.
                                If conc.Clave.Trim = cveconce.Trim And conc.id_prestamo = id_pres Then
                                    conc.Id = row("ID")
                                    conc.Cap1 = IIf(Not IsDBNull(row("cap1")), row("cap1"), 0)
                                    conc.Cap2 = IIf(Not IsDBNull(row("cap2")), row("cap2"), 0)
                                    conc.Cap3 = IIf(Not IsDBNull(row("cap3")), row("cap3"), 0)
                                    ' Cap4 and Saldo are zeroed. This loader is the only one that
                                    ' also copies Gravado, and it defaults Captura to "NO".
                                    conc.Cap4 = 0
                                    conc.Total = IIf(Not IsDBNull(row("total")), row("total"), 0)
                                    conc.Exento = IIf(Not IsDBNull(row("exento")), row("exento"), 0)
                                    conc.Saldo = 0
                                    conc.Gravado = IIf(Not IsDBNull(row("Gravado")), row("Gravado"), 0)
                                    conc.Capturado = IIf(Not IsDBNull(row("capturado")), row("capturado"), 0)
                                    conc.Captura = IIf(Not IsDBNull(row("captura")), row("captura"), "NO")
                                End If
                            Next
                        End If
                    Next row
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.GetFiniquitoDetalle2 : " & ex.Message)
        Finally
            tcn.Close()
            cmd.Dispose()
            dt.Dispose()
            da.Dispose()
            tcn.Dispose()
        End Try
    End Function

    '-> 080118 Cargar detalle.
    Private Function GetFiniquitoDetalleByCalculo() As CLS_COLLECTION_CONCEPTOS
        Dim tcn As SqlConnection
        Dim cmd As SqlCommand
        Dim dt As New DataTable
        Dim da As SqlDataAdapter
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_FINIQUITO_GetFiniquitoDetalleByCalculo_"
                .Parameters.Add("@ID_FINIQUITO", _ID)
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                mCONCEPTOS = CLS_CONCEPTO.GetCatalogoConceptosToCalculo2(_CLAVE_TRABAJADOR)
                If dt IsNot Nothing Then
                    For Each row As DataRow In dt.Rows
                        Dim cveconce As String = row("CLAVE_CONCEPTO")
                        cveconce = cveconce.Trim
                        Dim id_pres As Integer = row("ID_PRESTAMO")
                        With mCONCEPTOS
                            .Item(cveconce).Id = row("ID")
                            .Item(cveconce).Cap1 = IIf(Not IsDBNull(row("cap1")), row("cap1"), 0)
                            .Item(cveconce).Cap2 = IIf(Not IsDBNull(row("cap2")), row("cap2"), 0)
                            .Item(cveconce).Cap3 = IIf(Not IsDBNull(row("cap3")), row("cap3"), 0)
                            .Item(cveconce).Cap4 = 0
                            .Item(cveconce).Total = IIf(Not IsDBNull(row("total")), row("total"), 0)
                            .Item(cveconce).Exento = IIf(Not IsDBNull(row("exento")), row("exento"), 0)
                            .Item(cveconce).Saldo = 0
                            .Item(cveconce).Captura = IIf(Not IsDBNull(row("captura")), row("captura"), 0)
                            .Item(cveconce).Capturado = IIf(Not IsDBNull(row("capturado")), row("capturado"), 0)
                        End With
                    Next row
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.GetFiniquitoDetalleByCalculo : " & ex.Message)
        Finally
            tcn.Close()
            cmd.Dispose()
            dt.Dispose()
            da.Dispose()
            tcn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends the whole record to the insert procedure and stores the returned scalar as the new Id.
    ''' Historial_Vig, operacion, modo, Categoria, Estado_Calculo and PagaVac are trimmed, so each
    ''' must be non-null. On an error, Id keeps its old value.
    ''' </summary>
    Public Sub Insert()
        Dim tcn As SqlConnection
        Dim cmd As SqlCommand
        Dim clave As Integer
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_FINIQUITO_InsertFiniquito_"
                .Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
                .Parameters.Add("@nombre", _nombre)
                .Parameters.Add("@rfc", _rfc)
                .Parameters.Add("@CLAVE_COMPANIA", _CLAVE_COMPANIA)
                .Parameters.Add("@CLAVE_SUCURSAL", _CLAVE_SUCURSAL)
                .Parameters.Add("@CLAVE_CENTRO", _CLAVE_CENTRO)
                .Parameters.Add("@CLAVE_DEPTO", _CLAVE_DEPTO)
                .Parameters.Add("@CLAVE_PUESTO", _CLAVE_PUESTO)
                .Parameters.Add("@tipo_factor", _tipo_factor)
                .Parameters.Add("@factor_integracion", _factor_integracion)
                .Parameters.Add("@salario_diario", _sueldo_diario)
                .Parameters.Add("@salario_integrado", _sueldo_integrado)
                .Parameters.Add("@percepcion_mes", _percepcion_mes)
                .Parameters.Add("@ispt_mes", _ispt_mes)
                .Parameters.Add("@fecha_ingreso", _fecha_ingreso)
                .Parameters.Add("@fecha_baja", _fecha_baja)
                .Parameters.Add("@CLAVE_FINIQUITO", _CLAVE_FINIQUITO)
                .Parameters.Add("@CLAVE_CAUSA", _CLAVE_CAUSA)
                .Parameters.Add("@considera_nomina", _considera_nomina)
                .Parameters.Add("@fecha_aplicacion", _fecha_finiquito)
                ' The user column always receives the same fixed text, whoever runs the program.
                .Parameters.Add("@USUARIO", "LORVAVEX")
                .Parameters.Add("@LIQUIDA", _liquidaSaldos)
                .Parameters.Add("@HISTVIG", _historial_vig.Trim)
                .Parameters.Add("@OPERACION", _operacion.Trim)
                .Parameters.Add("@MODO", _modo.Trim)
                .Parameters.Add("@cheque", _cheque)
                .Parameters.Add("@CATEGORIA", _Categoria.Trim)
                .Parameters.Add("@confijos", _Confijos)
                .Parameters.Add("@CAT_PAGO", _Cat_Pago)
                .Parameters.Add("@ESTADO_CALCULO", _Estado_Calculo.Trim)
                .Parameters.Add("@fecha_pago", _fecha_pago)

                ' The Boolean is stored as "SI" or "NO", which is the form LoadFiniquito compares
                ' against.
                .Parameters.Add("@APLICA_PAGO_SUBS", IIf(_AplicaPagoSubs, "SI", "NO"))
                .Parameters.Add("@PAGAVAC", _PagaVac.Trim)

                ' The scalar is converted implicitly to Integer, so the procedure must return the
                ' new key as its first column.
                clave = .ExecuteScalar
                _ID = clave
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.Insert : " & ex.Message)
        Finally
            tcn.Close()
            cmd.Dispose()
            tcn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the editable fields for the current Id. The worker, name, RFC, company, branch,
    ''' center, department and position are not sent, so those stay as inserted. The same non-null
    ''' preconditions as Insert apply to the trimmed fields.
    ''' </summary>
    Public Sub Update()
        Dim tcn As SqlConnection
        Dim cmd As SqlCommand
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_FINIQUITO_UpdateFiniquito_"
                .Parameters.Add("@ID_FINIQUITO", _ID)
                .Parameters.Add("@tipo_factor", _tipo_factor)
                .Parameters.Add("@factor_integracion", _factor_integracion)
                .Parameters.Add("@salario_diario", _sueldo_diario)
                .Parameters.Add("@salario_integrado", _sueldo_integrado)
                .Parameters.Add("@percepcion_mes", _percepcion_mes)
                .Parameters.Add("@ispt_mes", _ispt_mes)
                .Parameters.Add("@fecha_ingreso", _fecha_ingreso)
                .Parameters.Add("@fecha_baja", _fecha_baja)
                .Parameters.Add("@CLAVE_FINIQUITO", _CLAVE_FINIQUITO)
                .Parameters.Add("@CLAVE_CAUSA", _CLAVE_CAUSA)
                .Parameters.Add("@considera_nomina", _considera_nomina)
                .Parameters.Add("@fecha_aplicacion", _fecha_finiquito)
                .Parameters.Add("@USUARIO", "LORVAVEX")
                .Parameters.Add("@LIQUIDA", _liquidaSaldos)
                .Parameters.Add("@HISTVIG", _historial_vig.Trim)
                .Parameters.Add("@OPERACION", _operacion.Trim)
                .Parameters.Add("@MODO", _modo.Trim)
                .Parameters.Add("@cheque", _cheque)
                .Parameters.Add("@CATEGORIA", _Categoria.Trim)
                .Parameters.Add("@confijos", _Confijos)
                .Parameters.Add("@CAT_PAGO", _Cat_Pago)
                .Parameters.Add("@ESTADO_CALCULO", _Estado_Calculo.Trim)
                .Parameters.Add("@fecha_pago", _fecha_pago)
                .Parameters.Add("@APLICA_PAGO_SUBS", IIf(_AplicaPagoSubs, "SI", "NO"))
                .Parameters.Add("@PAGAVAC", _PagaVac.Trim)

                .ExecuteNonQuery()
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.Update : " & ex.Message)
        Finally
            tcn.Close()
            cmd.Dispose()
            tcn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the detail for the current Id: it first deletes every stored row, then inserts one
    ''' row per concept worth keeping, then runs the net-zero procedure.
    ''' </summary>
    Public Sub UpdateFiniquitoDetalle()
        Dim tcn As SqlConnection
        Dim cmd, cmd2 As SqlCommand
        Dim l_concepto As CLS_CONCEPTO
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                ' The delete and the inserts are separate commands on one connection with no
                ' transaction, so an error partway through leaves only the rows written before it.
                .CommandText = "sp_CLS_FINIQUITO_DeleteFiniquitoDetalle_"
                .Parameters.Add("@ID_FINIQUITO", _ID)
                .ExecuteNonQuery()
            End With
            ' One command object is reused for every row. Its parameters are cleared after each
            ' execution.
            cmd2 = New SqlCommand()
            With cmd2
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_FINIQUITO_UpdateFiniquitoDetalle_"
                If mCONCEPTOS IsNot Nothing Then
                    For Each l_concepto In mCONCEPTOS
                        ' A concept is written when any amount is non-zero or it is marked as
                        ' captured. For example, Total 0 and Cap1 0 with Capturado True is still
                        ' stored, while an all-zero uncaptured concept is skipped.
                        If l_concepto.Total <> 0 Or l_concepto.Cap1 <> 0 Or l_concepto.Cap2 <> 0 Or l_concepto.Cap3 <> 0 Or l_concepto.Capturado = True Then
                            With l_concepto
                                cmd2.Parameters.Add("@ID_FINIQUITO", _ID)
                                cmd2.Parameters.Add("@CLAVE_CONCEPTO", .Clave)
                                cmd2.Parameters.Add("@cap1", .Cap1)
                                cmd2.Parameters.Add("@cap2", .Cap2)
                                cmd2.Parameters.Add("@cap3", .Cap3)
                                cmd2.Parameters.Add("@total", .Total)
                                cmd2.Parameters.Add("@exento", .Exento)
                                cmd2.Parameters.Add("@saldo", .Saldo)
                                cmd2.Parameters.Add("@capturado", .Capturado)
                                cmd2.Parameters.Add("@ID_PRESTAMO", .id_prestamo)
                            End With
                            cmd2.ExecuteNonQuery()
                            ' Clearing prevents duplicate parameter names when the next concept
                            ' adds the same ten parameters.
                            cmd2.Parameters.Clear()
                        End If
                    Next
                    ' Runs only when the collection exists, and only after all rows are written.
                    ' When there is no collection, the delete still runs but nothing is
                    ' reinserted.
                    FiniquitosNetosEnCeros(_ID)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.UpdateFiniquitoDetalle : " & ex.Message)
        Finally
            tcn.Close()
            cmd.Dispose()
            cmd2.Dispose()
            tcn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Updates the three capture amounts of one concept for any record Id. It ignores this
    ''' instance's state and does not touch Conceptos.
    ''' </summary>
    Public Sub UpdateFiniquitoDetalleByConcepto(ByVal idf As Integer, ByVal conce As String, cap1 As Double, cap2 As Double, cap3 As Double)
        Dim tcn As SqlConnection
        Dim cmd As SqlCommand
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_FINIQUITO_UpdateFiniquitoDetalleByConcepto_"
                .Parameters.Add("@ID_FINIQUITO", idf)
                .Parameters.Add("@CLAVE_CONCEPTO", conce.Trim)
                .Parameters.Add("@CAP1", cap1)
                .Parameters.Add("@CAP2", cap2)
                .Parameters.Add("@CAP3", cap3)
                .ExecuteNonQuery()
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.UpdateFiniquitoDetalleByConcepto : " & ex.Message)
        Finally
            tcn.Close()
            cmd.Dispose()
            tcn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the current Id through the procedure. The in-memory fields and Conceptos are left
    ''' as they are.
    ''' </summary>
    Public Sub Delete()
        Dim tcn As SqlConnection
        Dim cmd As SqlCommand
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_FINIQUITO_DeleteFiniquito_"
                .Parameters.Add("@ID_FINIQUITO", _ID)
                .ExecuteNonQuery()
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.Delete : " & ex.Message)
        Finally
            tcn.Close()
            cmd.Dispose()
            tcn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Closes the settlement by Id with FechaAplicacion as the application date and its Cheque.
    ''' </summary>
    Public Sub Close()
        Dim tcn As SqlConnection
        Dim cmd As SqlCommand
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_FINIQUITO_CloseFiniquito_"
                .Parameters.Add("@ID_FINIQUITO", _ID)
                .Parameters.Add("@fecha_aplicacion", _fecha_finiquito)
                .Parameters.Add("@cheque", _cheque)
                .ExecuteNonQuery()
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.Close : " & ex.Message)
        Finally
            tcn.Close()
            cmd.Dispose()
            tcn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Uses a different closing procedure than Close and sends only the Id and the application
    ''' date. The Cheque value is not passed here.
    ''' </summary>
    Public Sub Close_Saldar()
        Dim tcn As SqlConnection
        Dim cmd As SqlCommand
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_FINIQUITO_CloseFiniquito_SALDAR_"
                .Parameters.Add("@ID_FINIQUITO", _ID)
                .Parameters.Add("@fecha_aplicacion", _fecha_finiquito)
                .ExecuteNonQuery()
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.Close : " & ex.Message)
        Finally
            tcn.Close()
            cmd.Dispose()
            tcn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Runs the full calculation for this record. It returns Nothing in every path, and the results
    ''' end up in Conceptos, the stored detail and the record mark. LiqPrestamos is passed through
    ''' to the calculation process, and CveEmpresa selects the period and the tables.
    ''' </summary>
    Public Function CalculoFiniquito(ByVal LiqPrestamos As Boolean, ByVal CveEmpresa As String) As Object
        ' Step number shown in the error message so a failure can be traced to a stage. It stays
        ' unassigned only if an exception is raised before step 1.
        Dim paso As String
        Try
            Dim l_periodo As CLS_PERIODO
            Dim l_concepto As CLS_CONCEPTO
            paso = "1"
            ' The worker is first loaded from the kardex as of the exit date, so the pay type used
            ' for the period lookup reflects that date.
            Dim trabajador As New CLS_TRABAJADORc
            trabajador.Clave = _CLAVE_TRABAJADOR
            With trabajador
                paso = "2"
                .LoadKardexBasicoByFecha(_fecha_baja)
                .GetTrabajadorDatosNomina()
                .GetTrabajadorDatosInfonavit()
                .GetTrabajadorDatosExtras()

                paso = "3"
                ' The instance's benefit values override whatever the worker loaders set, because
                ' they are assigned after those loads.
                .PrestacionAguinaldo = _dias_aguinaldo
                .PrestacionVacaciones = _dias_vacaciones
                .PrestacionPrimaVacacional = _porcentaje_prima

                paso = "4"
                .FechaBaja = _fecha_baja
                .Antiguedad = _antiguedad
            End With

            ' Busca periodo abierto donde se encuentre la fecha de aplicacion del finiquito
            paso = "5"
            ' Needs the worker's pay type, which is only known after the loaders above have run.
            l_periodo = CLS_PERIODO.GetPeriodoByFechaEmpresa(trabajador.ClaveTipoNomina, _fecha_baja, CveEmpresa.Trim)
            ' Si el periodo no existe, abortamos el calculo
            paso = "6"
            ' An empty period key means no open period contains the exit date. The calculation
            ' stops here, before any global or stored state is changed, and returns Nothing.
            If l_periodo.Clave.Trim = String.Empty Then
                MessageBox.Show("No Existe Referencia entre Fecha de Aplicacion y Periodos de Pago.", "Calculo de Finiquito Abortado.", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Function
            End If
            paso = "7"
            ' Parameters are loaded before the environment and the tables are set. The
            ' PagoVigencia check further down reads them.
            gPARAMS02.LoadParametrosByTrabajador(trabajador.Clave.Trim, _CLAVE_COMPANIA.Trim)
            paso = "8"
            MOD_GLOBAL.SetVariablesDeEntorno(l_periodo)

            paso = "9"
            ' An existing collection keeps its captured amounts, but calculated totals are
            ' cleared. Only entries with a non-zero Total also have Exento reset.
            If mCONCEPTOS Is Nothing Then
                mCONCEPTOS = CLS_CONCEPTO.GetCatalogoConceptosToCalculo2(trabajador.Clave)
            Else
                For Each l_concepto In mCONCEPTOS
                    If l_concepto.Total <> 0 Then
                        l_concepto.Total = 0
                        l_concepto.Exento = 0
                    End If
                Next l_concepto
            End If

            paso = "10"
            ' Table setup receives both the exit date and the application date, and also whether
            ' payroll days are considered.
            MOD_TABLAS.SetTablasCalculoFiniquito(_CLAVE_TRABAJADOR, l_periodo.Clave, _fecha_baja, _considera_nomina, _fecha_ingreso, CveEmpresa.Trim, _fecha_finiquito)

            ' Llena informacion variable del trabajador
            paso = "11"
            ' The worker variable is replaced by the returned object, so all later steps use the
            ' period-specific data.
            trabajador = CLS_TRABAJADORc.GetTrabajadorToFiniquito(trabajador, l_periodo)
            paso = "12"
            ' Fills the indemnity and seniority amounts from the catalog before the calculation
            ' process uses them.
            GetConfiguracionFiniquito()

            Dim MarcadorAnt As Date

            ' Selecciona fecha de ingreso
            paso = "13"
            ' For example, with the period starting on day 1, entry on day 5 and exit on day 12,
            ' the stored entry date is used when this flag is True. Otherwise the worker's entry
            ' date is used because it falls in the range. If neither the entry nor the last
            ' movement falls in the range, the period start is used.
            If _calculo_por_dias = True Then
                trabajador.FechaIngreso = _fecha_ingreso
                MarcadorAnt = _fecha_ingreso
            Else
                paso = "14"
                If trabajador.FechaIngreso >= l_periodo.FechaInicial And trabajador.FechaIngreso <= _fecha_baja Then
                    MarcadorAnt = trabajador.FechaIngreso
                ElseIf trabajador.FechaUltimoMov >= l_periodo.FechaInicial And trabajador.FechaUltimoMov <= _fecha_baja Then
                    MarcadorAnt = trabajador.FechaUltimoMov
                Else
                    MarcadorAnt = l_periodo.FechaInicial
                End If
            End If


            paso = "15"
            trabajador.BajaEnPeriodo = False
            ' The flag is True only when the exit date lies within the period's first and last
            ' dates, both inclusive.
            If _fecha_baja >= l_periodo.FechaInicial And _fecha_baja <= l_periodo.FechaFinal Then
                trabajador.BajaEnPeriodo = True
            End If

            paso = "16"
            ' Counts both ends: a start 10 days before the exit gives 11 worked days.
            trabajador.DiasTrabajados = DateDiff(DateInterval.Day, MarcadorAnt, _fecha_baja) + 1

            '-> #130120
            paso = "17"
            ' Periods whose category starts with "S" count only one end, so the same 10-day gap
            ' gives 10.
            If Mid(l_periodo.Categoria, 1, 1) = "S" Then
                trabajador.DiasTrabajados = DateDiff(DateInterval.Day, MarcadorAnt, _fecha_baja)
            End If

            ' A start date after the exit date would give a negative count, so it is clamped to 0.
            If trabajador.DiasTrabajados < 0 Then
                trabajador.DiasTrabajados = 0
            End If

            paso = "18"
            ' Absence and incapacity days are subtracted only when PagoVigencia is "SI" and days
            ' remain. For example, 15 days minus 2 absences and 1 incapacity leaves 12.
            If gPARAMS02.PagoVigencia = "SI" AndAlso trabajador.DiasTrabajados > 0 Then
                trabajador.DiasTrabajados -= (trabajador.DiasAusentismo + trabajador.DiasIncapacidad)
            End If

            paso = "19"
            Dim Dias_AntigV = 0
            trabajador.Dias_AntiguedadVig = 0
            ' Runs after every other adjustment, so a record that does not consider payroll always
            ' ends with 0 worked days.
            trabajador.DiasTrabajados = IIf(_considera_nomina = False, 0, trabajador.DiasTrabajados)
            ' Agrega historial de vigencia 
            paso = "20"
            ' Only the first history row with non-zero days is used, and its days become the
            ' worker's validity seniority. With no such row, that value stays 0.
            If _historial_vig = "SI" Then
                Dim rowsarr() As DataRow
                Dim row As DataRow
                rowsarr = GetFiniquitosHistorialVigencia(_CLAVE_TRABAJADOR.Trim, _CLAVE_COMPANIA, _fecha_ingreso, _fecha_baja).Select("dias <> 0")
                If rowsarr.Length > 0 Then
                    row = rowsarr(0)
                    Dias_AntigV = IIf(Not IsDBNull(row("dias")), row("dias"), 0)
                    trabajador.Dias_AntiguedadVig = Dias_AntigV
                End If
            End If

            paso = "21"
            ' Fixed captures for this Id are loaded before the detail is re-read, and the detail
            ' is re-read before the calculation process runs on the collection.
            CLS_TRABAJADORc.CargaCapturasFijasFiniquitos(_ID)
            GetFiniquitoDetalleByCalculo()
            paso = "22"
            ProcesoCalculoFiniquito(trabajador, l_periodo, LiqPrestamos)
            paso = "23"
            ' After the calculation, the net-zero procedure runs first. The detail is then
            ' reloaded matching by loan, and the record is marked with an empty value, in that
            ' order.
            FiniquitosNetosEnCeros(_ID)
            GetFiniquitoDetalle2()
            paso = "24"
            MarcaFiniquito(_ID, "")
        Catch ex As Exception
            ' Errors end the calculation at the reported step. Steps already completed, including
            ' stored changes, are not undone.
            MessageBox.Show("CLS_FINIQUITO.CalculoFiniquito (" & paso.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the procedure's rows for one worker and company between two dates, with the keys
    ''' trimmed. CalculoFiniquito keeps only rows whose days column is non-zero.
    ''' </summary>
    Public Shared Function GetFiniquitosHistorialVigencia(ByVal ClaveTrabajador As String, ByVal ClaveEmpresa As String, ByVal FechaI As Date, ByVal FechaF As Date) As DataTable
        Dim tcn As SqlConnection
        Dim cmd As SqlCommand
        Dim dt As New DataTable
        Dim da As SqlDataAdapter
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAL_GetMovimientosVigentesAfil_"
                .Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
                .Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
                .Parameters.Add("@fecha_i", FechaI)
                .Parameters.Add("@fecha_f", FechaF)
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return dt
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.GetFiniquitosCerradosByTrabajador : " & ex.Message)
        Finally
            tcn.Close()
            cmd.Dispose()
            dt.Dispose()
            da.Dispose()
            tcn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs the net-zero procedure for a record Id and returns ExecuteNonQuery's count. That count
    ''' is -1 when the procedure suppresses row counts, and 0 after an error.
    ''' </summary>
    Public Shared Function FiniquitosNetosEnCeros(ByVal ID_Finiquito As Integer) As Integer
        Dim tcn As SqlConnection
        Dim cmd As SqlCommand
        Dim filas As Integer
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_CONCEPTOS_FiniquitosNetosCeros_"
                .Parameters.Add("@ID", ID_Finiquito)
                filas = .ExecuteNonQuery
                Return filas
            End With
        Catch ex As Exception
            MessageBox.Show("FiniquitosNetosEnCeros : " & ex.Message)
        Finally
            tcn.Close()
            cmd.Dispose()
            tcn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reads the liquidation catalog and copies the first row matching ClaveFiniquito into the
    ''' seven indemnity and seniority fields. A null column becomes 0.
    ''' </summary>
    Private Sub GetConfiguracionFiniquito()
        Dim rows() As DataRow
        Dim row As DataRow
        Try
            ' Single quotes in the key are doubled so the value cannot break the Select filter
            ' expression.
            rows = CLS_CATALOGOS.GetCatalogoLiquidaciones().Select("CLAVE_FINIQUITO='" & Replace(_CLAVE_FINIQUITO, "'", "''") & " '")
            If rows.Length > 0 Then
                row = rows(0)
                _indem_dias_fijos = IIf(Not IsDBNull(row("dias_fijos")), row("dias_fijos"), 0)
                _indem_meses_fijos = IIf(Not IsDBNull(row("meses_fijos")), row("meses_fijos"), 0)
                _indem_importe_fijo = IIf(Not IsDBNull(row("importe_fijo")), row("importe_fijo"), 0)
                _antig_dias_variables = IIf(Not IsDBNull(row("dias_var")), row("dias_var"), 0)
                _antig_meses_variables = IIf(Not IsDBNull(row("meses_var")), row("meses_var"), 0)
                _antig_importe_variable = IIf(Not IsDBNull(row("importe_var")), row("importe_var"), 0)
                _prima_antiguedad = IIf(Not IsDBNull(row("prima_antiguedad")), row("prima_antiguedad"), 0)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.SetConfiguracionFiniquito : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the workers for the trimmed company and payroll filters. For each one it updates the
    ''' label with the worker key and advances the progress bar by its Step value, pumping UI
    ''' messages so the form repaints. It returns 0, or shows a message when no rows come back.
    ''' </summary>
    Public Shared Function CalculoFiniquitoGeneral(ByVal Periodo As CLS_PERIODO, ByVal FiltroEmpresa As String, ByVal FiltroSucursal As String, ByVal FiltroNomina As String, ByVal lblEstatus As Label, ByVal pbarCal As ProgressBar, ByVal Usuario As String, ByVal CveEmpresa As String) As Integer
        Try
            Dim l_periodo As New CLS_PERIODO
            Dim TrabajadoresNominaActiva As DataTable
            'Obtener trabajadores que tengan una fecha de ingreso inferior a la fecha fin de periodo
            TrabajadoresNominaActiva = GetTrabajadoresFiniGral(FiltroEmpresa.Trim, FiltroNomina.Trim)
            If TrabajadoresNominaActiva IsNot Nothing And TrabajadoresNominaActiva.Rows.Count > 0 Then
                pbarCal.Value = 0
                ' The bar maximum is the worker count, and PerformStep adds the bar's Step value
                ' on each pass.
                pbarCal.Maximum = TrabajadoresNominaActiva.Rows.Count
                For Each row As DataRow In TrabajadoresNominaActiva.Rows
                    Dim ClaveTrabajador As String = row("clave_trabajador").trim
                    lblEstatus.Text = "Realizando cálculo finiquito (" & ClaveTrabajador & ")"
                    pbarCal.PerformStep()
                    Application.DoEvents()
                Next row
            Else
                MessageBox.Show("No existen trabajadores a calcular", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            Return 0
        Catch ex As Exception
            MessageBox.Show("CalculoFiniquitoGeneral : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the procedure's workers for a trimmed company key and payroll type. On an error it
    ''' returns Nothing.
    ''' </summary>
    Public Shared Function GetTrabajadoresFiniGral(ByVal ClaveEmpresa As String, ByVal TipoNomina As String) As DataTable
        Dim tcn As SqlConnection
        Dim cmd As SqlCommand
        Dim dt As New DataTable
        Dim da As SqlDataAdapter
        Try
            tcn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = tcn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_FIN_GetTrabajadoresFiniGral_"
                .Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
                .Parameters.Add("@CLAVE_NOMINA", TipoNomina.Trim)
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return dt
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.GetTrabajadoresFiniGral : " & ex.Message)
        Finally
            tcn.Close()
            cmd.Dispose()
            dt.Dispose()
            da.Dispose()
            tcn.Dispose()
        End Try
    End Function
End Class
End Namespace
