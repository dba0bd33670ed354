' Models one payroll concept line for a worker and moves it between the calculation and SQL Server
' stored procedures. The shared loaders build a CLS_COLLECTION_CONCEPTOS from the concept catalog
' with every amount zeroed. The two worker loaders then overlay onto it, indexed by each source
' row's trimmed concept key, either captured inputs from gdtPERcDEDUC or accumulated figures from
' gdtACUMULADOS. Instance methods write the concept's current amounts back as an incidencia, while
' the other shared helpers fetch single figures such as another period's value, a pension amount
' or a sobregiro amount. Each database method builds its own connection from
' gCONFIG.CONN_STRING_SIST, and all but GetCatalogoConceptosTabla catch failures, show them in a
' MessageBox and fall through to the return type's default.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.SQLCLIENT
Imports System.Windows.Forms
Imports MINETRA.CLASES.CLS_CONCEPTOS
Namespace Global.LORVAVEX.ESPIRIT.CALCULO
Partial Public Class CLS_CONCEPTO
    ''' <summary>
    ''' No loader here sets it, so for loaded concepts it stays at the constructor's 0.
    ''' </summary>
    Protected _ID As Integer
    Protected _CLAVE_CONCEPTO As String
    Protected _descripcion As String
    ''' <summary>
    ''' Backing store shared by Cap1 (rounded to 2 decimals), Dias and AcumuladoAnual (both
    ''' unrounded). Writing any of them changes what the others return, so after
    ''' GetTrabajadorAnualesToCalculo, Cap1 holds the annual accumulation.
    ''' </summary>
    Protected _cap1 As Double
    ''' <summary>
    ''' Shared in the same way by Cap2, Horas and Aguinaldo.
    ''' </summary>
    Protected _cap2 As Double
    ''' <summary>
    ''' Shared in the same way by Cap3, Monto and Finiquito.
    ''' </summary>
    Protected _cap3 As Double
    ''' <summary>
    ''' Shared by Cap4 and Porcentaje. No incidencia procedure here sends it, and the constructor
    ''' does not reset it, though as a Double field it still starts at 0.
    ''' </summary>
    Protected _cap4 As Double
    ''' <summary>
    ''' Only the Total setter writes this, and it keeps a value only while _is_vigente is True; any
    ''' other assignment leaves 0.
    ''' </summary>
    Protected _total As Double
    ''' <summary>
    ''' Stored unrounded, unlike the Cap amounts, and only UpdateIncidencia sends it.
    ''' </summary>
    Protected _saldo As Double
    Private _exento As Double
    Private _gravado As Double
    Protected _tipo As String
    Private _capturado As Boolean
    Protected _captura As String
    Protected _id_prestamo As Integer
    Protected _cveempresa As String
    ''' <summary>
    ''' Exposed as Orden; the catalog loaders fill it from the ordeninsert column, or 0 when that
    ''' column is NULL.
    ''' </summary>
    Private _ordenInsert As Integer
    Private _frecuencia As String
    Private _reglamento As Integer
    Private _totaliza As Boolean
    Private _impresion As Boolean
    Private _is_manejaSaldo As Boolean
    Private _is_restaSaldo As Boolean
    Private _is_finiquito As Boolean
    ''' <summary>
    ''' Gate for Total. It stays False unless set, and GetCatalogoConceptosToCalculo2 is the only
    ''' loader that fills it, from Is_Vigente.
    ''' </summary>
    Private _is_vigente As Boolean
    Private _aplica_nomina As Boolean
    Private _aplica_ptu As Boolean
    Private _aplica_aguinaldo As Boolean
    Private _aplica_fondoahorro As Boolean
    Private _aplica_especial As Boolean
    Private _aplica_contingencia As Boolean
    Private _aplica_especial2 As Boolean
    Private _Exento_UMA As Boolean
    ''' <summary>
    ''' Kept apart from the Cap fields, unlike the annual accumulation, so the monthly and bimonthly
    ''' figures never overwrite captured amounts.
    ''' </summary>
    Private _acumulado_mensual As Double
    Private _acumulado_bimestral As Double
    ''' <summary>
    ''' GetCatalogoConceptosToCalculo2 fills it with 3 when Aplica_Finiquito is NULL, while a newly
    ''' constructed concept starts at 0.
    ''' </summary>
    Private _AplicaFiniquito As Integer
    Private _ClaseCon As String
    Private _PS_Fiscal As String
    Private _AplicaUma As String
    Private _Ref_Neg As String


    ''' <summary>
    ''' This and the other Aplica_ flags are plain stored values. GetCatalogoConceptosToCalculo2 is
    ''' the only loader that sets them, and it uses False when the column is NULL.
    ''' </summary>
    Public Property Aplica_Contingencia() As Boolean
        Get
            Return _aplica_contingencia
        End Get
        Set(ByVal Value As Boolean)
            _aplica_contingencia = Value
        End Set
    End Property
    Public Property Aplica_Especial2() As Boolean
        Get
            Return _aplica_especial2
        End Get
        Set(ByVal Value As Boolean)
            _aplica_especial2 = Value
        End Set
    End Property
    Public Property Exento_UMA() As Boolean
        Get
            Return _Exento_UMA
        End Get
        Set(ByVal Value As Boolean)
            _Exento_UMA = Value
        End Set
    End Property
    Public Property Ref_Neg() As String
        Get
            Return _Ref_Neg
        End Get
        Set(ByVal Value As String)
            _Ref_Neg = Value
        End Set
    End Property

    ''' <summary>
    ''' AplicaUma, PS_Fiscal, ClaseCon and Ref_Neg are strings copied straight from their columns
    ''' with no DBNull fallback.
    ''' </summary>
    Public Property AplicaUma() As String
        Get
            Return _AplicaUma
        End Get
        Set(ByVal Value As String)
            _AplicaUma = Value
        End Set
    End Property

    Public Property PS_Fiscal() As String
        Get
            Return _PS_Fiscal
        End Get
        Set(ByVal Value As String)
            _PS_Fiscal = Value
        End Set
    End Property

    Public Property ClaseCon() As String
        Get
            Return _ClaseCon
        End Get
        Set(ByVal Value As String)
            _ClaseCon = Value
        End Set
    End Property

    Public Property Aplica_Especial() As Boolean
        Get
            Return _aplica_especial
        End Get
        Set(ByVal Value As Boolean)
            _aplica_especial = Value
        End Set
    End Property
    Public Property Aplica_FondoAhorro() As Boolean
        Get
            Return _aplica_fondoahorro
        End Get
        Set(ByVal Value As Boolean)
            _aplica_fondoahorro = Value
        End Set
    End Property
    Public Property Aplica_Aguinaldo() As Boolean
        Get
            Return _aplica_aguinaldo
        End Get
        Set(ByVal Value As Boolean)
            _aplica_aguinaldo = Value
        End Set
    End Property
    Public Property Aplica_Ptu() As Boolean
        Get
            Return _aplica_ptu
        End Get
        Set(ByVal Value As Boolean)
            _aplica_ptu = Value
        End Set
    End Property
    Public Property Aplica_Nomina() As Boolean
        Get
            Return _aplica_nomina
        End Get
        Set(ByVal Value As Boolean)
            _aplica_nomina = Value
        End Set
    End Property

    Public Property Id() As Integer
        Get
            Return _ID
        End Get
        Set(ByVal Value As Integer)
            _ID = Value
        End Set
    End Property

    Public Property Clave() As String
        Get
            Return _CLAVE_CONCEPTO
        End Get
        Set(ByVal Value As String)
            _CLAVE_CONCEPTO = Value
        End Set
    End Property

    Public Property CveEmpresa() As String
        Get
            Return _cveempresa
        End Get
        Set(ByVal Value As String)
            _cveempresa = Value
        End Set
    End Property

    Public Property Descripcion() As String
        Get
            Return _descripcion
        End Get
        Set(ByVal Value As String)
            _descripcion = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter rounds with Math.Round's default midpoint-to-even rule, so 0.125 is stored as
    ''' 0.12 and 0.375 as 0.38.
    ''' </summary>
    Public Property Cap1() As Double
        Get
            Return _cap1
        End Get
        Set(ByVal Value As Double)
            _cap1 = Math.Round(Value, 2)
        End Set
    End Property

    Public Property Cap2() As Double
        Get
            Return _cap2
        End Get
        Set(ByVal Value As Double)
            _cap2 = Math.Round(Value, 2)
        End Set
    End Property

    Public Property Cap3() As Double
        Get
            Return _cap3
        End Get
        Set(ByVal Value As Double)
            _cap3 = Math.Round(Value, 2)
        End Set
    End Property

    Public Property Cap4() As Double
        Get
            Return _cap4
        End Get
        Set(ByVal Value As Double)
            _cap4 = Math.Round(Value, 2)
        End Set
    End Property

    ''' <summary>
    ''' The stored value depends on IsVigente at the moment of assignment. With IsVigente False,
    ''' Total = 123.456 stores 0; with it True, it stores 123.46. Set IsVigente first, because
    ''' flipping it later neither restores nor clears what was stored.
    ''' </summary>
    Public Property Total() As Double
        Get
            Return _total
        End Get
        Set(ByVal Value As Double)
            If _is_vigente Then
                _total = Math.Round(Value, 2)
            Else
                _total = 0
            End If
        End Set
    End Property

    Public Property TipoConcepto() As String
        Get
            Return _tipo
        End Get
        Set(ByVal Value As String)
            _tipo = Value
        End Set
    End Property

    Public Property Exento() As Double
        Get
            Return _exento
        End Get
        Set(ByVal Value As Double)
            _exento = Math.Round(Value, 2)
        End Set
    End Property

    Public Property Gravado() As Double
        Get
            Return _gravado
        End Get
        Set(ByVal Value As Double)
            _gravado = Math.Round(Value, 2)
        End Set
    End Property

    ''' <summary>
    ''' No rounding here, so Saldo keeps whatever precision the caller computed.
    ''' </summary>
    Public Property Saldo() As Double
        Get
            Return _saldo
        End Get
        Set(ByVal Value As Double)
            _saldo = Value
        End Set
    End Property

    Public Property IsManejaSaldo() As Boolean
        Get
            Return _is_manejaSaldo
        End Get
        Set(ByVal Value As Boolean)
            _is_manejaSaldo = Value
        End Set
    End Property

    Public Property IsRestaSaldo() As Boolean
        Get
            Return _is_restaSaldo
        End Get
        Set(ByVal Value As Boolean)
            _is_restaSaldo = Value
        End Set
    End Property

    Public Property IsFiniquito() As Boolean
        Get
            Return _is_finiquito
        End Get
        Set(ByVal Value As Boolean)
            _is_finiquito = Value
        End Set
    End Property

    Public Property IsVigente() As Boolean
        Get
            Return _is_vigente
        End Get
        Set(ByVal Value As Boolean)
            _is_vigente = Value
        End Set
    End Property


    ''' <summary>
    ''' Reads and writes _ordenInsert.
    ''' </summary>
    Public Property Orden() As Integer
        Get
            Return _ordenInsert
        End Get
        Set(ByVal Value As Integer)
            _ordenInsert = Value
        End Set
    End Property

    Public Property Capturado() As Boolean
        Get
            Return _capturado
        End Get
        Set(ByVal Value As Boolean)
            _capturado = Value
        End Set
    End Property

    Public Property Captura() As String
        Get
            Return _captura
        End Get
        Set(ByVal Value As String)
            _captura = Value
        End Set
    End Property

    Public Property id_prestamo() As Integer
        Get
            Return _id_prestamo
        End Get
        Set(ByVal Value As Integer)
            _id_prestamo = Value
        End Set
    End Property

    Public Property Frecuencia() As String
        Get
            Return _frecuencia
        End Get
        Set(ByVal Value As String)
            _frecuencia = Value
        End Set
    End Property

    Public Property Reglamento() As Integer
        Get
            Return _reglamento
        End Get
        Set(ByVal Value As Integer)
            _reglamento = Value
        End Set
    End Property

    Public Property Impresion() As Boolean
        Get
            Return _impresion
        End Get
        Set(ByVal Value As Boolean)
            _impresion = Value
        End Set
    End Property

    Public Property Totaliza() As Boolean
        Get
            Return _totaliza
        End Get
        Set(ByVal Value As Boolean)
            _totaliza = Value
        End Set
    End Property

    ''' <summary>
    ''' Alias of Cap1 without rounding: Dias = 1.5555 stores 1.5555, while Cap1 = 1.5555 would store
    ''' 1.56.
    ''' </summary>
    Public Property Dias() As Double
        Get
            Return _cap1
        End Get
        Set(ByVal Value As Double)
            _cap1 = Value
        End Set
    End Property

    ''' <summary>
    ''' Alias of Cap2 without rounding.
    ''' </summary>
    Public Property Horas() As Double
        Get
            Return _cap2
        End Get
        Set(ByVal Value As Double)
            _cap2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Alias of Cap3 without rounding.
    ''' </summary>
    Public Property Monto() As Double
        Get
            Return _cap3
        End Get
        Set(ByVal Value As Double)
            _cap3 = Value
        End Set
    End Property

    ''' <summary>
    ''' Alias of Cap4 without rounding.
    ''' </summary>
    Public Property Porcentaje() As Double
        Get
            Return _cap4
        End Get
        Set(ByVal Value As Double)
            _cap4 = Value
        End Set
    End Property

    Public Property AplicaFiniquito() As Integer
        Get
            Return _AplicaFiniquito
        End Get
        Set(ByVal Value As Integer)
            _AplicaFiniquito = Value
        End Set
    End Property

    ''' <summary>
    ''' Another view of _cap1. GetTrabajadorAnualesToCalculo writes the annual accumulation here,
    ''' which is then what Cap1 and Dias return.
    ''' </summary>
    Public Property AcumuladoAnual() As Double
        Get
            Return _cap1
        End Get
        Set(ByVal Value As Double)
            _cap1 = Value
        End Set
    End Property

    Public Property AcumuladoMensual() As Double
        Get
            Return _acumulado_mensual
        End Get
        Set(ByVal Value As Double)
            _acumulado_mensual = Value
        End Set
    End Property

    Public Property AcumuladoBimestral() As Double
        Get
            Return _acumulado_bimestral
        End Get
        Set(ByVal Value As Double)
            _acumulado_bimestral = Value
        End Set
    End Property

    ''' <summary>
    ''' Another view of _cap2, written from the aguinaldo column by GetTrabajadorAnualesToCalculo.
    ''' </summary>
    Public Property Aguinaldo() As Double
        Get
            Return _cap2
        End Get
        Set(ByVal Value As Double)
            _cap2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Another view of _cap3, written from the finiquito column by GetTrabajadorAnualesToCalculo.
    ''' </summary>
    Public Property Finiquito() As Double
        Get
            Return _cap3
        End Get
        Set(ByVal Value As Double)
            _cap3 = Value
        End Set
    End Property

    ''' <summary>
    ''' A new concept gets empty strings and zero amounts, with Totaliza and Impresion set True.
    ''' _is_vigente is left False, so Total stays 0 until IsVigente is set.
    ''' </summary>
    Public Sub New()
        _ID = 0
        _CLAVE_CONCEPTO = ""
        _descripcion = ""
        _cap1 = 0
        _cap2 = 0
        _cap3 = 0
        _total = 0
        _exento = 0
        _gravado = 0
        _saldo = 0
        _tipo = ""
        _capturado = False
        _id_prestamo = 0
        _ordenInsert = 0
        _frecuencia = ""
        _reglamento = 0
        ' These True defaults match the ones the catalog loaders use when the totaliza and
        ' impresion columns are NULL.
        _totaliza = True
        _impresion = True
        _is_manejaSaldo = False
        _is_restaSaldo = False
        _acumulado_mensual = 0
        _acumulado_bimestral = 0
    End Sub

    ''' <summary>
    ''' Sends this concept's key, Cap1 to Cap3, Total, Exento and Capturado for the given worker,
    ''' along with the current user's initials. Cap4, Gravado, Saldo and id_prestamo are not sent.
    ''' After a failure shown in a MessageBox, the function falls through and returns 0.
    ''' </summary>
    Public Function InsertIncidencia(ByVal ClaveTrabajador As String) As Integer
        Dim dba As SqlConnection
        Dim cmd As SqlCommand
        Try
            dba = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            dba.Open()
            cmd = New SqlCommand
            cmd.Connection = dba
            ' CommandTimeout is in seconds, so 30000 lets a call run about 8.3 hours before
            ' ADO.NET cancels it; every method here uses the same value.
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CONCEPTOS_InsertIncidencia_"
            ' Parameters.Add(name, value) infers the SQL type from the .NET value, so _cap1 goes
            ' as float and _capturado as bit.
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            cmd.Parameters.Add("@CLAVE_CONCEPTO", _CLAVE_CONCEPTO)
            cmd.Parameters.Add("@cap1", _cap1)
            cmd.Parameters.Add("@cap2", _cap2)
            cmd.Parameters.Add("@cap3", _cap3)
            cmd.Parameters.Add("@total", _total)
            cmd.Parameters.Add("@exento", _exento)
            cmd.Parameters.Add("@capturado", _capturado)
            cmd.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            ' ExecuteScalar returns the first column of the first row, and VB converts that Object
            ' to the Integer result.
            Return cmd.ExecuteScalar()
        Catch ex As Exception
            MessageBox.Show("InsertIncidencia : " & ex.Message)
        Finally
            ' Runs on both success and failure. Each call opens its own connection, so it is
            ' closed and disposed here together with the command.
            dba.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dba.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Writes back the concept's amounts, saldo and loan id for a worker in the current period
    ''' g_PERIODO_ACTUAL. It returns ExecuteNonQuery's affected-row count, or 0 after a failure
    ''' shown in a MessageBox.
    ''' </summary>
    Public Function UpdateIncidencia(ByVal ClaveTrabajador As String, ByVal CveEmpresa As String) As Integer
        Dim dba As SqlConnection
        Dim cmd As SqlCommand
        Try
            dba = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            dba.Open()
            cmd = New SqlCommand
            cmd.Connection = dba
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CONCEPTOS_UpdateIncidencia_"
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            cmd.Parameters.Add("@CLAVE_CONCEPTO", _CLAVE_CONCEPTO)
            cmd.Parameters.Add("@cap1", _cap1)
            cmd.Parameters.Add("@cap2", _cap2)
            cmd.Parameters.Add("@cap3", _cap3)
            cmd.Parameters.Add("@total", _total)
            cmd.Parameters.Add("@saldo", _saldo)
            cmd.Parameters.Add("@exento", _exento)
            cmd.Parameters.Add("@capturado", _capturado)
            cmd.Parameters.Add("@CLAVE_PERIODO", g_PERIODO_ACTUAL)
            cmd.Parameters.Add("@ID_PRESTAMO", _id_prestamo)
            ' The CveEmpresa argument shadows the CveEmpresa property, so the trimmed argument is
            ' what gets sent and _cveempresa is not used.
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            Return cmd.ExecuteNonQuery()

        Catch ex As Exception
            ' The message carries the worker, concept and total, so a failing row can be found
            ' among many updates.
            MessageBox.Show("CLS_CONCEPTOS.UpdateIncidencia - " & ClaveTrabajador & " -  " & _CLAVE_CONCEPTO & " Total: " & _total & "  : " & ex.Message)
        Finally
            dba.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dba.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs the procedure for one worker, period, company and payroll type, trimming all four keys
    ''' first. Returns the affected-row count, or 0 after a failure.
    ''' </summary>
    Public Function NetosEnCeros(ByVal ClaveTrabajador As String, ByVal ClavePeriodo As String, ByVal CveEmpresa As String, ByVal TipoNomina As String) As Integer
        Dim dba As SqlConnection
        Dim cmd As SqlCommand
        Try
            dba = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            dba.Open()
            cmd = New SqlCommand
            cmd.Connection = dba
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CONCEPTOS_NetosCeros_"
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
            cmd.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo.Trim)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@TIPONOMINA", TipoNomina.Trim)

            Return cmd.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("CLS_CONCEPTOS.NetosEnCeros : " & ex.Message)
        Finally
            dba.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dba.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Passes an Operacion code together with the worker, period and company keys. All four are
    ''' trimmed inside the Try, so a Nothing argument throws there and is reported instead of being
    ''' sent.
    ''' </summary>
    Public Function ActualizaEstadoCalculado(ByVal ClaveTrabajador As String, ByVal ClavePeriodo As String, ByVal Operacion As String, ByVal CveEmpresa As String) As Integer
        Dim dba As SqlConnection
        Dim cmd As SqlCommand
        Try
            dba = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            dba.Open()
            cmd = New SqlCommand
            cmd.Connection = dba
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_ActualizaEstadoCalculado_"
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
            cmd.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo.Trim)
            cmd.Parameters.Add("@OPERACION", Operacion.Trim)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            Return cmd.ExecuteNonQuery()

        Catch ex As Exception
            ' Failures here are reported under the NetosEnCeros label, so a message with that
            ' prefix may come from either method.
            MessageBox.Show("CLS_CONCEPTOS.NetosEnCeros : " & ex.Message)
        Finally
            dba.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dba.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes by incidencia id and records the current user's initials. The id is a Double, so it
    ''' reaches the procedure as a float parameter.
    ''' </summary>
    Public Function DeleteIncidencia(ByVal IdIncidencia As Double) As Integer
        Dim dba As SqlConnection
        Dim cmd As SqlCommand
        Try
            dba = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            dba.Open()
            cmd = New SqlCommand
            cmd.Connection = dba
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CONCEPTOS_DeleteIncidencia_"
            cmd.Parameters.Add("@ID_INCIDENCIA", IdIncidencia)
            cmd.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            Return cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("DeleteIncidencia : " & ex.Message)
        Finally
            dba.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dba.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns VALOR from the first row for one concept of a worker in the given period, or 0 when
    ''' no row comes back; any later rows are ignored. A DBNull VALOR fails the CType conversion and
    ''' takes the MessageBox path, which also returns 0.
    ''' </summary>
    Public Shared Function GetConceptoOtroPeriodo(ByVal CveEmp As String, ByVal CveTra As String, ByVal CvePer As String, ByVal CveCon As String) As Double
        Dim dba As SqlConnection
        Dim cmd As SqlCommand
        Dim ds As New DataTable
        Try
            dba = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            dba.Open()
            cmd = New SqlCommand
            cmd.Connection = dba
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_GetConceptoOtroPeriodo_"
            cmd.Parameters.Add("@CVEEMPRESA", CveEmp.Trim)
            cmd.Parameters.Add("@CVETRAB", CveTra.Trim)
            cmd.Parameters.Add("@CVEPERIODO", CvePer.Trim)
            cmd.Parameters.Add("@CVECON", CveCon.Trim)
            ' SqlDataAdapter.Fill runs the command on the connection that is already open and
            ' leaves it open for the Finally block to close.
            Dim da As New SqlDataAdapter(cmd)
            da.Fill(ds)
            Dim ConTempo As Double = 0
            If Not ds Is Nothing Then
                If ds.Rows.Count > 0 Then
                    ConTempo = CType(ds.Rows(0)("VALOR"), Double)
                End If
            End If
            Return ConTempo
        Catch ex As Exception
            MessageBox.Show("CLS_CONCEPTO.GetConceptoOtroPeriodo : " & ex.Message)
        Finally
            dba.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dba.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends the base perception and the listed concept amounts to the pension procedure and
    ''' returns PENSION from the first row. The result is 0 when no row comes back or the call
    ''' fails. Optional amounts default to 0, so a caller passing only Con51, Con51A and Con52 sends
    ''' 0 for the rest.
    ''' </summary>
    Public Shared Function CalculaPensionAlimenticia(ByVal CveEmp As String, ByVal CveTra As String, ByVal CveNom As String, ByVal CvePer As String, ByVal Perc As Double, ByVal Con51 As Double, ByVal Con51A As Double, ByVal Con52 As Double, Optional ByVal Con45 As Double = 0, Optional ByVal Con42 As Double = 0, Optional ByVal Con53A As Double = 0, Optional ByVal Con59 As Double = 0, Optional ByVal Con51B As Double = 0, Optional ByVal Con51D As Double = 0, Optional ByVal NOGR As Double = 0) As Double

        Dim dba As SqlConnection
        Dim cmd As SqlCommand
        Dim ds As New DataTable
        Dim Pension As Double
        Try
            dba = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            dba.Open()
            cmd = New SqlCommand
            cmd.Connection = dba
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_CalculaPensionesAlimenticias_"
            cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", CveTra.Trim)
            cmd.Parameters.Add("@CLAVE_NOMINA", CveNom.Trim)
            cmd.Parameters.Add("@CLAVE_PERIODO", CvePer.Trim)
            cmd.Parameters.Add("@CON_PERC", Perc)
            cmd.Parameters.Add("@CON_51", Con51)
            cmd.Parameters.Add("@CON_51A", Con51A)
            cmd.Parameters.Add("@CON_52", Con52)
            cmd.Parameters.Add("@CON_45", Con45)
            cmd.Parameters.Add("@CON_42", Con42)
            cmd.Parameters.Add("@CON_53A", Con53A)
            cmd.Parameters.Add("@CON_59", Con59)
            cmd.Parameters.Add("@CON_51B", Con51B)
            cmd.Parameters.Add("@CON_51D", Con51D)
            cmd.Parameters.Add("@NOGR", NOGR)
            Dim da As New SqlDataAdapter(cmd)
            da.Fill(ds)
            ' Starting at 0 makes an empty result return 0.
            Pension = 0
            If Not ds Is Nothing Then
                If ds.Rows.Count > 0 Then
                    Pension = CType(ds.Rows(0)("PENSION"), Double)
                End If
            End If
            Return Pension
        Catch ex As Exception
            MessageBox.Show("CLS_CONCEPTO.sp_CAL_CalculaPensionesAlimenticias_ : " & ex.Message)
        Finally
            dba.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dba.Dispose()

        End Try
    End Function

    ''' <summary>
    ''' Sends an amount for a worker, sequence and period, with the worker and period keys trimmed,
    ''' and returns the procedure's scalar as an Integer, or 0 after a failure.
    ''' </summary>
    Public Shared Function CreaSobreGiro(ByVal ClaveTrabajador As String, ByVal Secuencia As Integer, ByVal Importe As Double, ByVal Periodo As String) As Integer
        Dim dba As SqlConnection
        Dim cmd As SqlCommand

        Try
            dba = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            dba.Open()
            cmd = New SqlCommand
            cmd.Connection = dba
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_CreaSobreGiro_"
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
            cmd.Parameters.Add("@CLAVE_PERIODO", Periodo.Trim)
            cmd.Parameters.Add("@SECUENCIA", Secuencia)
            cmd.Parameters.Add("@IMPORTE", Importe)
            Return cmd.ExecuteScalar()
        Catch ex As Exception
            MessageBox.Show("CLS_CONCEPTO.CreaSobreGiro : " & ex.Message)
        Finally
            dba.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dba.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reads a figure for a worker, sequence and period as a Double. Unlike CreaSobreGiro, the keys
    ''' are sent untrimmed, so a padded key is passed as it is. Returns 0 after a failure.
    ''' </summary>
    Public Shared Function GetSobreGiro(ByVal ClaveTrabajador As String, ByVal Secuencia As Integer, ByVal ClavePeriodo As String) As Double
        Dim dba As SqlConnection
        Dim cmd As SqlCommand

        Try
            dba = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            dba.Open()
            cmd = New SqlCommand
            cmd.Connection = dba
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_GetSobreGiro_"
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            cmd.Parameters.Add("@SECUENCIA", Secuencia)
            cmd.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)

            Return cmd.ExecuteScalar()
        Catch ex As Exception
            MessageBox.Show("CLS_CONCEPTO.GetSobreGiro : " & ex.Message)
        Finally
            dba.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dba.Dispose()
        End Try
    End Function

    ''' <summary>The concept catalog as a table (CLAVE_CONCEPTO, descripcion, ...), for the screens' lookups.</summary>
    Public Shared Function GetCatalogoConceptosTabla() As DataTable
        ' Fill opens the closed connection itself and closes it afterwards. There is no Try here,
        ' so a failure reaches the caller as an exception rather than as a MessageBox.
        Dim dt As New DataTable
        Using da As New SqlDataAdapter(New SqlCommand("sp_CLS_CATALOGOS_GetCatalogoConceptos_", New SqlConnection(gCONFIG.CONN_STRING_SIST)) With {.CommandType = CommandType.StoredProcedure})
            da.Fill(dt)
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' Builds the company-wide catalog as new concepts with every amount zeroed and flags taken
    ''' from each row. Returns Nothing when the procedure yields no rows or the load fails, so
    ''' callers must allow for that.
    ''' </summary>
    Public Shared Function GetCatalogoConceptosToCalculo() As CLS_COLLECTION_CONCEPTOS
        Dim dba As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim ds As New DataTable
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim _Concepto As CLS_CONCEPTO
        Try
            dba = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            dba.Open()
            cmd = New SqlCommand
            cmd.Connection = dba
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoConceptos_"
            da = New SqlDataAdapter(cmd)
            da.Fill(ds)
            If Not ds Is Nothing Then
                If ds.Rows.Count > 0 Then
                    oConceptos = New CLS_COLLECTION_CONCEPTOS
                    For Each registro As DataRow In ds.Rows
                        _Concepto = New CLS_CONCEPTO
                        _Concepto.Clave = CType(registro("CLAVE_CONCEPTO"), String)
                        _Concepto.Descripcion = CType(registro("descripcion"), String)
                        _Concepto.Cap1 = 0
                        _Concepto.Cap2 = 0
                        _Concepto.Cap3 = 0
                        _Concepto.Cap4 = 0
                        ' This loader never sets IsVigente, so Total here, and any later Total
                        ' assignment on these concepts, stores 0.
                        _Concepto.Total = 0
                        _Concepto.Saldo = 0
                        _Concepto.Exento = 0
                        _Concepto.Gravado = 0
                        _Concepto.Capturado = False
                        ' IIf evaluates both branches before choosing, which is harmless here
                        ' because both are plain reads. A NULL column takes the default shown:
                        ' NULL resta_saldo becomes True, while NULL maneja_saldo becomes False.
                        _Concepto.TipoConcepto = IIf(Not IsDBNull(registro("concepto_pdc")), registro("concepto_pdc"), "")
                        _Concepto.Orden = IIf(Not IsDBNull(registro("ordeninsert")), registro("ordeninsert"), 0)
                        _Concepto.Totaliza = IIf(Not IsDBNull(registro("totaliza")), registro("totaliza"), True)
                        _Concepto.Impresion = IIf(Not IsDBNull(registro("impresion")), registro("impresion"), True)
                        _Concepto.Reglamento = IIf(Not IsDBNull(registro("reglamento")), registro("reglamento"), 0)
                        _Concepto.IsManejaSaldo = IIf(Not IsDBNull(registro("maneja_saldo")), registro("maneja_saldo"), False)
                        _Concepto.IsRestaSaldo = IIf(Not IsDBNull(registro("resta_saldo")), registro("resta_saldo"), True)
                        oConceptos.Add(_Concepto)
                    Next
                End If
            End If
            ' The concepts hold values read from the rows, so disposing the DataTable in Finally
            ' leaves the returned collection intact.
            Return oConceptos
        Catch ex As Exception
            MessageBox.Show("CLS_CONCEPTO.GetCatalogoConceptosToCalculo : " & ex.Message)
        Finally
            dba.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            ds.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dba.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Builds the same way as GetCatalogoConceptosToCalculo, but from a per-worker procedure. It
    ''' adds the loan id, the finiquito and vigente flags, every Aplica flag and the string
    ''' attributes, and it is the base for both worker loaders below.
    ''' </summary>
    Public Shared Function GetCatalogoConceptosToCalculo2(ByVal ClaveTrabajador As String) As CLS_COLLECTION_CONCEPTOS
        Dim dba As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim ds As New DataTable
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim _Concepto As CLS_CONCEPTO
        Try
            dba = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            dba.Open()
            cmd = New SqlCommand
            cmd.Connection = dba
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoConceptosCalc_"
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            da = New SqlDataAdapter(cmd)
            da.Fill(ds)
            If Not ds Is Nothing Then
                If ds.Rows.Count > 0 Then
                    oConceptos = New CLS_COLLECTION_CONCEPTOS
                    For Each registro As DataRow In ds.Rows
                        _Concepto = New CLS_CONCEPTO
                        _Concepto.Clave = CType(registro("CLAVE_CONCEPTO"), String)
                        _Concepto.Descripcion = CType(registro("descripcion"), String)
                        _Concepto.Cap1 = 0
                        _Concepto.Cap2 = 0
                        _Concepto.Cap3 = 0
                        _Concepto.Cap4 = 0
                        _Concepto.Total = 0
                        _Concepto.Saldo = 0
                        _Concepto.Exento = 0
                        _Concepto.Gravado = 0
                        _Concepto.Capturado = False
                        ' A NULL id_prestamo becomes 0.
                        _Concepto.id_prestamo = IIf(Not IsDBNull(registro("id_prestamo")), registro("id_prestamo"), 0)
                        _Concepto.TipoConcepto = IIf(Not IsDBNull(registro("concepto_pdc")), registro("concepto_pdc"), "")
                        _Concepto.Orden = IIf(Not IsDBNull(registro("ordeninsert")), registro("ordeninsert"), 0)
                        _Concepto.Totaliza = IIf(Not IsDBNull(registro("totaliza")), registro("totaliza"), True)
                        _Concepto.Impresion = IIf(Not IsDBNull(registro("impresion")), registro("impresion"), True)
                        _Concepto.Reglamento = IIf(Not IsDBNull(registro("reglamento")), registro("reglamento"), 0)
                        _Concepto.IsManejaSaldo = IIf(Not IsDBNull(registro("maneja_saldo")), registro("maneja_saldo"), False)
                        _Concepto.IsRestaSaldo = IIf(Not IsDBNull(registro("resta_saldo")), registro("resta_saldo"), True)
                        ' A NULL Aplica_Finiquito becomes 3, not the 0 that a new concept starts
                        ' with.
                        _Concepto.AplicaFiniquito = IIf(Not IsDBNull(registro("Aplica_Finiquito")), registro("Aplica_Finiquito"), 3)
                        _Concepto.IsFiniquito = IIf(Not IsDBNull(registro("Is_Finiquito")), registro("Is_Finiquito"), False)
                        ' Set after Total was already zeroed above, so Total stays 0 here; the
                        ' flag only affects later Total assignments.
                        _Concepto.IsVigente = IIf(Not IsDBNull(registro("Is_Vigente")), registro("Is_Vigente"), False)
                        _Concepto.Aplica_Nomina = IIf(Not IsDBNull(registro("APLICA_NOMINA")), registro("APLICA_NOMINA"), False)
                        _Concepto.Aplica_Ptu = IIf(Not IsDBNull(registro("APLICA_PTU")), registro("APLICA_PTU"), False)
                        _Concepto.Aplica_Aguinaldo = IIf(Not IsDBNull(registro("APLICA_AGUINALDO")), registro("APLICA_AGUINALDO"), False)
                        _Concepto.Aplica_FondoAhorro = IIf(Not IsDBNull(registro("APLICA_FONDOAHORRO")), registro("APLICA_FONDOAHORRO"), False)
                        _Concepto.Aplica_Especial = IIf(Not IsDBNull(registro("APLICA_ESPECIAL")), registro("APLICA_ESPECIAL"), False)
                        ' These four columns are assigned without a DBNull check. A DBNull in any
                        ' of them fails the String conversion, and the whole load ends in the
                        ' MessageBox with Nothing returned.
                        _Concepto.ClaseCon = registro("CLASE")
                        _Concepto.PS_Fiscal = registro("PS_FISCAL")

                        _Concepto.AplicaUma = registro("APLICA_UMA")
                        _Concepto.Ref_Neg = registro("REF_NEG")
                        _Concepto.Exento_UMA = IIf(Not IsDBNull(registro("EXENTO_UMA")), registro("EXENTO_UMA"), False)
                        _Concepto.Aplica_Contingencia = IIf(Not IsDBNull(registro("APLICA_CONTINGENCIA")), registro("APLICA_CONTINGENCIA"), False)
                        _Concepto.Aplica_Especial2 = IIf(Not IsDBNull(registro("APLICA_ESPECIAL2")), registro("APLICA_ESPECIAL2"), False)
                        oConceptos.Add(_Concepto)
                    Next
                End If
            End If
            Return oConceptos
        Catch ex As Exception
            MessageBox.Show("CLS_CONCEPTO.GetCatalogoConceptosToCalculo2 : " & ex.Message)
        Finally
            dba.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            ds.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dba.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Starts from the per-worker catalog and overlays the worker's captured amounts from the
    ''' in-memory table gdtPERcDEDUC. Concepts without a captured row keep zero amounts and
    ''' Capturado False. Returns Nothing after a failure.
    ''' </summary>
    Public Shared Function GetTrabajadorConceptosToCalculo(ByVal ClaveTrabajador As String) As CLS_COLLECTION_CONCEPTOS
        Try
            Dim _Clave_Concepto As String
            Dim rowConcepto As DataRow
            ' If the catalog comes back Nothing, the next line throws a NullReferenceException,
            ' which the Catch below reports.
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = GetCatalogoConceptosToCalculo2(ClaveTrabajador)
            oConceptos.ClaveTrabajador = ClaveTrabajador
            ' DataTable.Select takes a filter expression, so each single quote in the key is
            ' doubled: a key AB'1 becomes 'AB''1' and stays a valid literal.
            Dim rowsTrabConceptos() As DataRow = gdtPERcDEDUC.Select("CLAVE_TRABAJADOR ='" & ClaveTrabajador.Trim.Replace("'", "''") & "'")
            If rowsTrabConceptos.Length > 0 Then
                For Each rowConcepto In rowsTrabConceptos
                    ' The key is trimmed before it is used to index the collection.
                    _Clave_Concepto = Trim(CType(rowConcepto("CLAVE_CONCEPTO"), String))
                    With oConceptos(_Clave_Concepto)
                        ' The Cap setters round to 2 decimals, and NULL columns become 0. Cap4 is
                        ' not overlaid.
                        .Cap1 = IIf(Not IsDBNull(rowConcepto("cap1")), rowConcepto("cap1"), 0)
                        .Cap2 = IIf(Not IsDBNull(rowConcepto("cap2")), rowConcepto("cap2"), 0)
                        .Cap3 = IIf(Not IsDBNull(rowConcepto("cap3")), rowConcepto("cap3"), 0)
                        ' Total and Saldo are reset to 0 for captured concepts; Total would be 0
                        ' anyway unless IsVigente is True.
                        .Total = 0
                        .Saldo = 0
                        ' Marks which concepts had input; both incidencia writers send this flag.
                        .Capturado = True
                    End With
                Next
            End If
            Return oConceptos

        Catch ex As Exception
            MessageBox.Show("CLS_CONCEPTO.GetTrabajadorConceptosToCalculo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same base collection, overlaid with accumulations from gdtACUMULADOS.
    ''' AcumuladoAnual, Aguinaldo and Finiquito alias _cap1 to _cap3, so these figures land
    ''' unrounded in Cap1 to Cap3. The monthly and bimonthly accumulations go to their own fields.
    ''' </summary>
    Public Shared Function GetTrabajadorAnualesToCalculo(ByVal ClaveTrabajador As String) As CLS_COLLECTION_CONCEPTOS
        Try
            Dim _Clave_Concepto As String
            Dim rowConcepto As DataRow
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = GetCatalogoConceptosToCalculo2(ClaveTrabajador)
            oConceptos.ClaveTrabajador = ClaveTrabajador
            Dim rowsTrabConceptos() As DataRow = gdtACUMULADOS.Select("CLAVE_TRABAJADOR = '" & ClaveTrabajador.Trim.Replace("'", "''") & "'")
            If rowsTrabConceptos.Length > 0 Then
                For Each rowConcepto In rowsTrabConceptos
                    _Clave_Concepto = Trim(CType(rowConcepto("CLAVE_CONCEPTO"), String))
                    With oConceptos(_Clave_Concepto)
                        ' For example, an acum_anual of 1500.456 makes both AcumuladoAnual and
                        ' Cap1 read 1500.456, because the alias setter does not round.
                        .AcumuladoAnual = IIf(Not IsDBNull(rowConcepto("acum_anual")), rowConcepto("acum_anual"), 0)
                        .AcumuladoBimestral = IIf(Not IsDBNull(rowConcepto("acum_bimestral")), rowConcepto("acum_bimestral"), 0)
                        .AcumuladoMensual = IIf(Not IsDBNull(rowConcepto("acum_mensual")), rowConcepto("acum_mensual"), 0)
                        .Aguinaldo = IIf(Not IsDBNull(rowConcepto("aguinaldo")), rowConcepto("aguinaldo"), 0)
                        .Finiquito = IIf(Not IsDBNull(rowConcepto("finiquito")), rowConcepto("finiquito"), 0)
                    End With
                Next
            End If
            Return oConceptos

        Catch ex As Exception
            MessageBox.Show("CLS_CONCEPTO.GetTrabajadorAnualesToCalculo  : " & ex.Message)
        End Try
    End Function


End Class
End Namespace
