' Loads, derives and refreshes the per-worker data that a payroll calculation or a settlement
' reads, and wraps the stored procedures and ad-hoc queries that supply it.
' GetTrabajadoresToCalculo walks the shared gdtTRABAJADORES table and hands each key to
' GetTrabajadorToCalculo. That method copies the worker's columns, pulls the rest from other
' shared tables through the GetDatos* readers and the counting helpers, and then derives
' DiasTrabajados, the Infonavit day counts and CalcularNomina with CalcDiasTrabajados and
' CalcDiasUltimoMovimiento. GetTrabajadorToFiniquito repeats those steps for a worker object that
' already exists. The shared tables and gPARAMS02 must be loaded before either builder runs. Most
' methods catch exceptions, show them in a message box and then return their type's default value.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Namespace Global.LORVAVEX.ESPIRIT.CALCULO
''' <summary>
''' Sealed worker model for the calculation. It adds previous-period perception fields, the salary
''' in force before a change (filled by MovimientoEnPeriodoActual), and two sets of
''' previous-calculation concept totals: the plain *_anterior set read from gdtDATOsANTERIORES2 and
''' the *_anterior2 set read from gdtDATOsANTERIORES. Its shared members build and refresh instances
''' from the global tables.
''' </summary>
Public NotInheritable Class CLS_TRABAJADORc
    Inherits CLS_TRABAJADOR

    ''' <summary>
    ''' GetDatosAnterioresCalculo2 writes only the concepts it finds rows for, so these explicit
    ''' zeros are the values the calculation sees for any concept a worker has no row for. The
    ''' *_anterior2 set and SUPE_anterior/DICG_anterior are not touched here.
    ''' </summary>
    Public Sub New()
        ISR_anterior = 0
        PGR1_anterior = 0
        DVIG_anterior = 0
        DIAS_anterior = 0
        DPEND_anterior = 0
        DAUS_anterior = 0
        DINC_anterior = 0
        IMP1_anterior = 0
        SUBS_anterior = 0
        SUBN_anterior = 0
        AJUSTE_anterior = 0
        CRED_anterior = 0
    End Sub

#Region "PROPIEDADES"
    ''' <summary>
    ''' Total perceptions of the worker in the previous payroll, from the 'total' column of
    ''' gdtPERcNOMINaANTERIOR. It is set to 0 when the worker has no row there.
    ''' </summary>
    Private _PERC_periodo_ant As Double
    Public Property PercPeriodoAnt() As Double
        Get
            Return _PERC_periodo_ant
        End Get
        Set(ByVal Value As Double)
            _PERC_periodo_ant = Value
        End Set
    End Property

    ''' <summary>
    ''' CLAVE_PERIODO of the worker's previous-payroll row. It is left untouched when the worker has
    ''' no row, so it can remain Nothing while PercPeriodoAnt is 0.
    ''' </summary>
    Private _clave_periodo_ant As String
    Public Property ClavePeriodoAnt() As String
        Get
            Return _clave_periodo_ant
        End Get
        Set(ByVal Value As String)
            _clave_periodo_ant = Value
        End Set
    End Property

    ''' <summary>
    ''' Start of the previous payroll, read from the first row of gdtPERcNOMINaANTERIOR. When that
    ''' table is empty it falls back to the current period's FechaCorteInicial in the calculation,
    ''' or to the day before the period end in a settlement.
    ''' </summary>
    Private _fecha_inicial_periodo_ant As Date
    Public Property FechaInicialPeriodoAnt() As Date
        Get
            Return _fecha_inicial_periodo_ant
        End Get
        Set(ByVal Value As Date)
            _fecha_inicial_periodo_ant = Value
        End Set
    End Property

    ''' <summary>
    ''' End of the previous payroll. It is filled alongside FechaInicialPeriodoAnt with the matching
    ''' fallback: FechaCorteFinal in the calculation, the day before the period end in a settlement.
    ''' </summary>
    Private _fecha_final_periodo_ant As Date
    Public Property FechaFinalPeriodoAnt() As Date
        Get
            Return _fecha_final_periodo_ant
        End Get
        Set(ByVal Value As Date)
            _fecha_final_periodo_ant = Value
        End Set
    End Property

    ''' <summary>
    ''' Inclusive day count from the salary-change move to the end of the period, as computed by
    ''' MovimientoEnPeriodoActual.
    ''' </summary>
    Private _dias_movimiento As Integer
    Public Property DiasMovimiento() As Integer
        Get
            Return _dias_movimiento
        End Get
        Set(ByVal Value As Integer)
            _dias_movimiento = Value
        End Set
    End Property

    ''' <summary>
    ''' Daily salary taken from the move that was in force before the change
    ''' MovimientoEnPeriodoActual detected.
    ''' </summary>
    Private _salario_anterior As Double
    Public Property SalarioAnterior() As Double
        Get
            Return _salario_anterior
        End Get
        Set(ByVal Value As Double)
            _salario_anterior = Value
        End Set
    End Property

    ''' <summary>
    ''' Integrated salary from that same earlier move. MovimientoEnPeriodoActual compares it with
    ''' SueldoIntegrado to decide whether the salary changed.
    ''' </summary>
    Private _integrado_anterior As Double
    Public Property SalarioIntegradoAnterior() As Double
        Get
            Return _integrado_anterior
        End Get
        Set(ByVal Value As Double)
            _integrado_anterior = Value
        End Set
    End Property

    ''' <summary>
    ''' Variable salary from that same earlier move. It is stored but plays no part in the change
    ''' test.
    ''' </summary>
    Private _variable_anterior As Double
    Public Property SalarioVariableAnterior() As Double
        Get
            Return _variable_anterior
        End Get
        Set(ByVal Value As Double)
            _variable_anterior = Value
        End Set
    End Property

    ''' <summary>
    ''' Date of the change move that MovimientoEnPeriodoActual found inside the period.
    ''' </summary>
    Private _fecha_modificacion As Date
    Public Property FechaModificacion() As Date
        Get
            Return _fecha_modificacion
        End Get
        Set(ByVal Value As Date)
            _fecha_modificacion = Value
        End Set
    End Property

    ''' <summary>
    ''' Concept totals for SUPE, DAUS, DINC and DICG in the plain set, read from gdtDATOsANTERIORES2
    ''' by GetDatosAnterioresCalculo2. A concept with no row keeps its previous value.
    ''' </summary>
    Private _SUPE_anterior As Double
    Public Property SUPE_anterior() As Double
        Get
            Return _SUPE_anterior
        End Get
        Set(ByVal Value As Double)
            _SUPE_anterior = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike SUPE_anterior and DICG_anterior, this field and DINC_anterior are zeroed explicitly
    ''' in the constructor.
    ''' </summary>
    Private _DAUS_anterior As Double
    Public Property DAUS_anterior() As Double
        Get
            Return _DAUS_anterior
        End Get
        Set(ByVal Value As Double)
            _DAUS_anterior = Value
        End Set
    End Property

    Private _DINC_anterior As Double
    Public Property DINC_anterior() As Double
        Get
            Return _DINC_anterior
        End Get
        Set(ByVal Value As Double)
            _DINC_anterior = Value
        End Set
    End Property

    Private _DICG_anterior As Double
    Public Property DICG_anterior() As Double
        Get
            Return _DICG_anterior
        End Get
        Set(ByVal Value As Double)
            _DICG_anterior = Value
        End Set
    End Property

    ''' <summary>
    ''' The *_anterior2 totals for SUPE, DAUS, DINC and DICG come from gdtDATOsANTERIORES via
    ''' GetDatosAnterioresCalculo. That reader is the one the settlement path calls.
    ''' </summary>
    Private _SUPE_anterior2 As Double
    Public Property SUPE_anterior2() As Double
        Get
            Return _SUPE_anterior2
        End Get
        Set(ByVal Value As Double)
            _SUPE_anterior2 = Value
        End Set
    End Property

    Private _DAUS_anterior2 As Double
    Public Property DAUS_anterior2() As Double
        Get
            Return _DAUS_anterior2
        End Get
        Set(ByVal Value As Double)
            _DAUS_anterior2 = Value
        End Set
    End Property

    Private _DINC_anterior2 As Double
    Public Property DINC_anterior2() As Double
        Get
            Return _DINC_anterior2
        End Get
        Set(ByVal Value As Double)
            _DINC_anterior2 = Value
        End Set
    End Property

    Private _DICG_anterior2 As Double
    Public Property DICG_anterior2() As Double
        Get
            Return _DICG_anterior2
        End Get
        Set(ByVal Value As Double)
            _DICG_anterior2 = Value
        End Set
    End Property

#End Region

#Region "ALTERNO 2"
    ''' <summary>
    ''' Returns the TOTAL of the first row that sp_GetTotalPagoReversa_ yields for the company,
    ''' period and worker keys, trimming each key first. A missing row or a NULL total gives 0.
    ''' After a failure the message is shown and the function ends without a Return, so the caller
    ''' also receives 0.
    ''' </summary>
    Public Shared Function GetTotalPagoReversa(CveEmp As String, CvePer As String, CveTra As String) As Double
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Dim valor As Double = 0
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmd = New SqlCommand()
            cmd.Connection = cn
            ' CommandTimeout is measured in seconds, so 30000 lets the procedure run for over
            ' eight hours before the command gives up. The same value is repeated in every helper
            ' below.
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GetTotalPagoReversa_"
            cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            cmd.Parameters.Add("@CLAVE_PERIODO", CvePer.Trim)
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", CveTra.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            valor = 0
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    ' IIf evaluates both arms. That is harmless here because reading a DBNull cell
                    ' does not throw; the IsDBNull test then chooses 0.
                    valor = IIf(IsDBNull(dt.Rows(0)("TOTAL")), 0, dt.Rows(0)("TOTAL"))
                End If
            End If

            Return valor

        Catch ex As Exception
            MessageBox.Show("GetTotalPagoReversa : " & ex.Message)
        Finally
            cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reads one row from sp_GetFAEspecial_ for a worker and payroll key, then returns one of its
    ''' columns. Tipo picks the column and is never sent to the procedure.
    ''' </summary>
    Public Shared Function GetFAEspecial(CveTra As String, CveNom As String, Tipo As String) As Double
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Dim valor As Double = 0
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GetFAEspecial_"
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", CveTra.Trim)
            cmd.Parameters.Add("@CLAVE_NOMINA", CveNom.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then

                    ' Tipo "T" returns FA_TRA, "E" returns FA_EMP and "S" returns SUMA; NULL cells
                    ' become 0. Any other Tipo leaves valor at 0, and so does an empty result.
                    If Tipo = "T" Then
                        valor = IIf(IsDBNull(dt.Rows(0)("FA_TRA")), 0, dt.Rows(0)("FA_TRA"))
                    ElseIf Tipo = "E" Then
                        valor = IIf(IsDBNull(dt.Rows(0)("FA_EMP")), 0, dt.Rows(0)("FA_EMP"))
                    ElseIf Tipo = "S" Then
                        valor = IIf(IsDBNull(dt.Rows(0)("SUMA")), 0, dt.Rows(0)("SUMA"))
                    End If


                End If
            End If


            Return valor

        Catch ex As Exception
            MessageBox.Show("GetFAEspecial : " & ex.Message)
        Finally
            cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Returns the BLOQUEO column of the first row that sp_CAL_GetBloqueoOperacion_ gives for the
    ''' operation and company, converted to Boolean. With no row, Valor keeps its default of False.
    ''' </summary>
    Public Shared Function ValidaBloqueo(Operacion As String, CveEmp As String) As Boolean
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Dim Valor As Boolean
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_GetBloqueoOperacion_"
            cmd.Parameters.Add("@OPERACION", Operacion.Trim)
            cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    Valor = dt.Rows(0)("BLOQUEO")
                End If
            End If

            Return Valor

        Catch ex As Exception
            MessageBox.Show("ValidaBloqueo : " & ex.Message)
        Finally
            cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Runs sp_CAL_BloqueaOperacion_ with the type, operation and company keys. Filling the table
    ''' is only a way to execute the procedure; its rows are discarded. The result is 0 after
    ''' success and, since the Catch has no Return, 0 after a failure as well, so the message box is
    ''' the only sign of an error.
    ''' </summary>
    Public Shared Function BloqueaOperacion(Tipo As String, Operacion As String, CveEmp As String) As Integer
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_BloqueaOperacion_"
            cmd.Parameters.Add("@TIPO", Tipo.Trim)
            cmd.Parameters.Add("@OPERACION", Operacion.Trim)
            cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return 0

        Catch ex As Exception
            MessageBox.Show("BloqueaOperacion : " & ex.Message)
        Finally
            cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Cuts a number down to a given count of decimals by slicing its text, with no rounding. For
    ''' example, 12.3456 with Decimales 2 gives "12.3456"; the dot is at position 3, Mid keeps 3 + 2
    ''' = 5 characters, giving "12.34", which is 12.34. For -12.3456 the result is -12.34, because
    ''' the minus sign shifts the dot's position.
    ''' </summary>
    Public Shared Function TruncaDecimalesDos(ByVal valor As Double, Decimales As Integer) As Double
        Try
            Dim pValor As String = valor.ToString.Trim
            ' The cut applies only when ToString puts a '.' in the text. A whole number such as 7
            ' has no dot and is returned unchanged; with Decimales 0 the text ends at the dot, as
            ' in "12.".
            If InStr(pValor, ".") > 0 Then
                pValor = Mid(pValor, 1, InStr(pValor, ".") + Decimales)
            End If

            ' The trimmed text is converted back to Double as it is returned.
            Return pValor
        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.TruncaDecimalesDos  : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the table sp_CLS_CALCULO_EmpleadosCalculados_ produces for company, payroll type,
    ''' period and worker. Operacion is passed through as an integer code; the procedure alone
    ''' decides what it means.
    ''' </summary>
    Public Shared Function EmpCalc(CveEmpresa As String, TipoNomina As String, Periodo As String, CveTrab As String, Operacion As Integer) As DataTable
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_EmpleadosCalculados_"
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@TIPONOMINA", TipoNomina.Trim)
            cmd.Parameters.Add("@CVEPERIODO", Periodo.Trim)
            cmd.Parameters.Add("@CVETRABAJADOR", CveTrab.Trim)
            cmd.Parameters.Add("@OPERACION", Operacion)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.EmpCalc  : " & ex.Message)
        Finally
            cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows sp_CAT_ValidaParametros_ produces for a company and branch filter. Both
    ''' filter strings are trimmed before being sent.
    ''' </summary>
    Public Shared Function ValidaParametros(filEmpresa As String, filSucursal As String) As DataTable
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAT_ValidaParametros_"
            cmd.Parameters.Add("@FILTRO_EMPRESA", filEmpresa.Trim)
            cmd.Parameters.Add("@FILTRO_SUCURSAL", filSucursal.Trim)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.ValidaParametros  : " & ex.Message)
        Finally
            cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows sp_ValidaCapturas45A_ produces for a company, payroll and branch filter.
    ''' The procedure name carries a suffix that the method name does not.
    ''' </summary>
    Public Shared Function ValidaCapturas45(filEmpresa As String, CveNomina As String, FilSuc As String) As DataTable
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_ValidaCapturas45A_"
            cmd.Parameters.Add("@CVEEMP", filEmpresa.Trim)
            cmd.Parameters.Add("@CVENOMINA", CveNomina.Trim)
            cmd.Parameters.Add("@FILSUC", FilSuc.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.ValidaCapturas45  : " & ex.Message)
        Finally
            cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the capture rows sp_CargaCapturasNomiAc_ gives for company, payroll, branch filter
    ''' and worker, with each key trimmed.
    ''' </summary>
    Public Shared Function CargaCapturasFijasNomiAct(filEmpresa As String, CveNomina As String, FilSuc As String, CveTrab As String) As DataTable
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CargaCapturasNomiAc_"
            cmd.Parameters.Add("@CVEEMP", filEmpresa.Trim)
            cmd.Parameters.Add("@CVENOMINA", CveNomina.Trim)
            cmd.Parameters.Add("@FILSUC", FilSuc.Trim)
            cmd.Parameters.Add("@CVETRAB", CveTrab.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.CargaCapturasFijasNomiAct  : " & ex.Message)
        Finally
            cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the capture rows sp_CargaCapturasFiniquitos_ gives for one settlement id. This is
    ''' the only helper in the region keyed by an integer id rather than by text codes.
    ''' </summary>
    Public Shared Function CargaCapturasFijasFiniquitos(id_finiquito As Integer) As DataTable
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CargaCapturasFiniquitos_"
            cmd.Parameters.Add("@ID_FINIQUITO", id_finiquito)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.CargaCapturasFijasFiniquitos  : " & ex.Message)
        Finally
            cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows sp_ValidaCalEmpleadosNegativos_ reports for a company, payroll, period and
    ''' branch filter. The parameters are added in a different order from the method signature; they
    ''' are bound by name.
    ''' </summary>
    Public Shared Function ValidaCalEmpleadosNegativos(filEmpresa As String, CveNomina As String, FilSuc As String, CvePer As String) As DataTable
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_ValidaCalEmpleadosNegativos_"
            cmd.Parameters.Add("@CVEEMP", filEmpresa.Trim)
            cmd.Parameters.Add("@CVENOMINA", CveNomina.Trim)
            cmd.Parameters.Add("@CVEPERIODO", CvePer.Trim)
            cmd.Parameters.Add("@FILSUC", FilSuc.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("ValidaCalEmpleadosNegativos  : " & ex.Message)
        Finally
            cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function

#End Region

#Region "FUNCIONES  --------------------------------------------------------------------------------------------------------"

#Region "GENERALES ************************************************************"
    ''' <summary>
    ''' Runs sp_PRO_AplicaAvisoAusentismo_ for a company, period and TopeAuse limit, and returns the
    ''' result set it produces. It connects through CONN_STRING_BOOK, whereas most of the other
    ''' helpers use CONN_STRING_SIST.
    ''' </summary>
    Public Shared Function ExecutaAvisoAusentismos(CveEmpresa As String, CvePeriodo As String, TopeAuse As Integer) As DataTable
        Dim cn1 As SqlConnection
        Dim cmd As SqlCommand
        Dim dt As New DataTable
        Try
            cn1 = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
            cn1.Open()

            cmd = New SqlCommand

            cmd.Connection = cn1
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_PRO_AplicaAvisoAusentismo_"
            cmd.CommandTimeout = 30000
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@CLAVE_PERIODO", CvePeriodo.Trim)
            cmd.Parameters.Add("@TOPE_AUSE", TopeAuse)
            cmd.ExecuteNonQuery()

            Dim da As New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("ExecutaAvisoAusentismos : " & ex.Message)
        Finally
            cn1.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            cn1.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Runs sp_FIN_FiniquitoBorraCalculoNomina_ for one worker. The returned Double is 0 whether
    ''' the call succeeds or fails, so callers cannot learn the outcome from it.
    ''' </summary>
    Public Shared Function FiniquitoBorraCalculoNomina(Clave_Trabajador As String) As Double
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim Total As Double

        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_FIN_FiniquitoBorraCalculoNomina_"
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", Clave_Trabajador.Trim)

            da = New SqlDataAdapter(cmd)

            da.Fill(dt)

            Total = 0

            Return Total

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.FiniquitoBorraCalculoNomina  : " & ex.Message)
        Finally
            cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the SALDO_DIAS of the first row from the vacation-balance procedure. Zero, negative,
    ''' NULL or missing values give 0. Because val is an Integer, a fractional balance is rounded
    ''' first; VB rounds halves to even, so 7.5 becomes 8 and 6.5 becomes 6.
    ''' </summary>
    Public Shared Function GetSaldoDiasVacaciones(Clave_Trabajador As String) As Double

        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim valor As Double
        Dim dt As New DataTable
        Dim val As Integer = 0
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_FINIQUITO_GetSaldoDiasVacaciones_"

            cmd.Parameters.Add("@CLAVE_TRABAJADOR", Clave_Trabajador.Trim)

            da = New SqlDataAdapter(cmd)

            da.Fill(dt)

            If dt.Rows.Count > 0 AndAlso Not IsDBNull(dt.Rows(0)("SALDO_DIAS")) Then
                val = dt.Rows(0)("SALDO_DIAS")
                If val > 0 Then
                    valor = val
                Else
                    valor = 0
                End If
            End If

            Return valor

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.GetSaldoDiasVacaciones  : " & ex.Message)
        Finally
            cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the 'dias' column for a worker, payroll type, period number and fiscal year from
    ''' sp_CLS_PERIODO_GetDiasPeriodoAnterior_. It applies the same Integer rounding and zero floor
    ''' as GetSaldoDiasVacaciones; for example, a stored -3 returns 0.
    ''' </summary>
    Public Shared Function GetDiasPeriodoAnterior(CveTrabajador As String, TipoNomina As String, CvePeriodo As Integer, Ejercicio As Integer) As Double

        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim valor As Double
        Dim dt As New DataTable
        Dim val As Integer = 0

        Try

            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_PERIODO_GetDiasPeriodoAnterior_"
            cmd.Parameters.Add("@CVETRABAJADOR", CveTrabajador.Trim)
            cmd.Parameters.Add("@TIPONOMINA", TipoNomina.Trim)
            cmd.Parameters.Add("@CVEPERIODO", CvePeriodo)
            cmd.Parameters.Add("@EJERCICIO", Ejercicio)

            da = New SqlDataAdapter(cmd)

            da.Fill(dt)

            If dt.Rows.Count > 0 AndAlso Not IsDBNull(dt.Rows(0)("dias")) Then
                val = dt.Rows(0)("dias")
                If val > 0 Then
                    valor = val
                Else
                    valor = 0
                End If
            End If

            Return valor

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.GetSaldoDiasVacaciones  : " & ex.Message)
        Finally
            cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Runs a text query with the supplied parameters and returns the filled table. Fill opens and
    ''' closes the connection itself, and the Using blocks dispose the adapter, command and
    ''' connection even on error. Nothing is caught here, so exceptions reach the caller's own
    ''' Catch, and the command keeps the default timeout.
    ''' </summary>
    Private Shared Function ConsultaParametrizada(ByVal Query As String, ByVal ConnString As String, ByVal ParamArray Parametros() As SqlParameter) As DataTable
        Dim dt As New DataTable
        Using cn As New SqlConnection(ConnString)
            Using cmd As New SqlCommand(Query, cn)
                cmd.Parameters.AddRange(Parametros)
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' Reads one concept value for a worker from the table that Operacion selects. "PAC" reads the
    ''' current payroll table; "PAN" reads the period-numbered payroll table; "A" reads the annual
    ''' total for Ejercicio; "B" reads the Periodo-numbered bimester column; "M" reads the month
    ''' column for Periodo. Results of zero or below are returned as 0.
    ''' </summary>
    Public Shared Function GetConceptoConsulta(CveTrabajador As String, CveConcepto As String, Operacion As String, Periodo As Integer, Ejercicio As Integer) As Double
        Dim val As Integer = 0
        Dim MyQuery As String
        Dim MyDt As DataTable
        Dim mes As String

        Try

            If Operacion.Trim.ToUpper = "PAC" Then
                MyQuery = "select total as valor from dbTRABNOMI_ACT where (clave_trabajador = @CLAVE_TRABAJADOR) and (clave_concepto = @CLAVE_CONCEPTO)"
            ElseIf Operacion.Trim.ToUpper = "PAN" Then
                ' The table name is built from the period number, so Periodo 5 reads from dt5NOMI.
                ' Only the worker and concept keys are bound as parameters.
                MyQuery = "select total as valor from dt" & Periodo.ToString.Trim & "NOMI where (clave_trabajador = @CLAVE_TRABAJADOR) and (clave_concepto = @CLAVE_CONCEPTO)"
            ElseIf Operacion.Trim.ToUpper = "A" Then
                ' Ejercicio is an Integer and is written into the text as digits, while the worker
                ' and concept keys stay bound as parameters.
                MyQuery = "select anual as valor from dbTRABACUM_A where (clave_trabajador = @CLAVE_TRABAJADOR) and (anio = " & Ejercicio.ToString & ") and (clave_concepto = @CLAVE_CONCEPTO)"
            ElseIf Operacion.Trim.ToUpper = "B" Then
                ' The column is picked by number: Periodo 3 selects bimestre_3 from the bimester
                ' table for that year.
                MyQuery = "select bimestre_" & Periodo.ToString.Trim & " as valor from dbTRABACUM_B where (clave_trabajador = @CLAVE_TRABAJADOR) and (anio = " & Ejercicio.ToString & ") and (clave_concepto = @CLAVE_CONCEPTO)"
            ElseIf Operacion.Trim.ToUpper = "M" Then

                ' Maps Periodo 1 to 12 onto the Spanish month-name columns of dbTRABACUM_M, so
                ' Periodo 4 reads the column abril.
                If Periodo = 1 Then mes = "enero"
                If Periodo = 2 Then mes = "febrero"
                If Periodo = 3 Then mes = "marzo"
                If Periodo = 4 Then mes = "abril"
                If Periodo = 5 Then mes = "mayo"
                If Periodo = 6 Then mes = "junio"
                If Periodo = 7 Then mes = "julio"
                If Periodo = 8 Then mes = "agosto"
                If Periodo = 9 Then mes = "septiembre"
                If Periodo = 10 Then mes = "octubre"
                If Periodo = 11 Then mes = "noviembre"
                If Periodo = 12 Then mes = "diciembre"
                MyQuery = "select " & mes & " as valor from dbTRABACUM_M where (clave_trabajador = @CLAVE_TRABAJADOR) and (anio = " & Ejercicio.ToString & ") and (clave_concepto = @CLAVE_CONCEPTO)"

            End If

            ' Every branch queries CONN_STRING_BOOK and binds the same two parameters, so each
            ' query text must use exactly @CLAVE_TRABAJADOR and @CLAVE_CONCEPTO.
            MyDt = ConsultaParametrizada(MyQuery, gCONFIG.CONN_STRING_BOOK, New SqlParameter("@CLAVE_TRABAJADOR", CveTrabajador.Trim), New SqlParameter("@CLAVE_CONCEPTO", CveConcepto.Trim))

            Dim valor As Double = 0
            ' The first row's 'valor' passes through the Integer val, and anything not above zero
            ' becomes 0. An empty result or a NULL also leaves 0.
            If MyDt.Rows.Count > 0 AndAlso Not IsDBNull(MyDt.Rows(0)("valor")) Then
                val = MyDt.Rows(0)("valor")
                If val > 0 Then
                    valor = val
                Else
                    valor = 0
                End If
            End If

            Return valor


        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.GetConceptoConsulta : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Returns, for the month before MesAcumula, the worker's summed DVIG, DVAC and SEPD month
    ''' values minus the DAUS value, floored at 0. For example, 15 + 0 + 2 = 17; with a DAUS of 3
    ''' the result is 14, and with a DAUS of 20 it would be -3, which is returned as 0.
    ''' </summary>
    Public Shared Function GetTrabajadorVigenteMesAnterior(ClaveTrabajador As String, Ejercicio As Integer, MesAcumula As Integer) As Double

        Dim val As Integer = 0
        Dim MyDt As DataTable
        Dim mes As String
        Dim valor As Double
        Try

            ' Steps back one month and wraps across the year. MesAcumula 1 becomes 0, which is
            ' replaced by 12, and Ejercicio drops by one, so the query reads the diciembre column
            ' of the prior year. MesAcumula 5 simply becomes 4, which reads abril.
            MesAcumula = MesAcumula - 1
            If MesAcumula <= 0 Then
                MesAcumula = 12
                Ejercicio = Ejercicio - 1
            End If

            If MesAcumula = 1 Then mes = "enero"
            If MesAcumula = 2 Then mes = "febrero"
            If MesAcumula = 3 Then mes = "marzo"
            If MesAcumula = 4 Then mes = "abril"
            If MesAcumula = 5 Then mes = "mayo"
            If MesAcumula = 6 Then mes = "junio"
            If MesAcumula = 7 Then mes = "julio"
            If MesAcumula = 8 Then mes = "agosto"
            If MesAcumula = 9 Then mes = "septiembre"
            If MesAcumula = 10 Then mes = "octubre"
            If MesAcumula = 11 Then mes = "noviembre"
            If MesAcumula = 12 Then mes = "diciembre"

            ' SUM over the three concept rows gives one total per month column. If the worker has
            ' none of those rows, SUM yields NULL, which the test below turns into 0.
            MyDt = ConsultaParametrizada("select SUM(" & mes.Trim & ") as valor from dbTRABACUM_M where (anio = " & Ejercicio & ") and (clave_concepto IN ('DVIG','DVAC','SEPD')) and (clave_trabajador = @CLAVE_TRABAJADOR)", gCONFIG.CONN_STRING_BOOK, New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim))

            valor = 0
            If MyDt.Rows.Count > 0 AndAlso Not IsDBNull(MyDt.Rows(0)("valor")) Then
                val = MyDt.Rows(0)("valor")
                If val > 0 Then
                    valor = val
                Else
                    valor = 0
                End If
            End If

            ' Only a positive DAUS total is subtracted. A NULL or non-positive DAUS leaves the
            ' first sum unchanged.
            MyDt = ConsultaParametrizada("select SUM(" & mes.Trim & ") as valor from dbTRABACUM_M where (anio = " & Ejercicio & ") and (clave_concepto IN ('DAUS')) and (clave_trabajador = @CLAVE_TRABAJADOR)", gCONFIG.CONN_STRING_BOOK, New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim))

            If MyDt.Rows.Count > 0 AndAlso Not IsDBNull(MyDt.Rows(0)("valor")) Then
                val = MyDt.Rows(0)("valor")
                If val > 0 Then
                    valor -= val
                End If
            End If

            ' The subtraction can go below zero when DAUS exceeds the other concepts, so the
            ' result is clamped here.
            If valor < 0 Then
                valor = 0
            End If

            Return valor


        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same monthly DVIG, DVAC and SEPD sum as GetTrabajadorVigenteMesAnterior, but it reads
    ''' MesAcumula itself with no year wrap and subtracts no DAUS. A sum of zero or below returns 0.
    ''' </summary>
    Public Shared Function GetTrabajadorVigenteMesActual(ClaveTrabajador As String, Ejercicio As Integer, MesAcumula As Integer) As Double

        Dim val As Integer = 0
        Dim MyDt As DataTable
        Dim mes As String

        Try

            If MesAcumula = 1 Then mes = "enero"
            If MesAcumula = 2 Then mes = "febrero"
            If MesAcumula = 3 Then mes = "marzo"
            If MesAcumula = 4 Then mes = "abril"
            If MesAcumula = 5 Then mes = "mayo"
            If MesAcumula = 6 Then mes = "junio"
            If MesAcumula = 7 Then mes = "julio"
            If MesAcumula = 8 Then mes = "agosto"
            If MesAcumula = 9 Then mes = "septiembre"
            If MesAcumula = 10 Then mes = "octubre"
            If MesAcumula = 11 Then mes = "noviembre"
            If MesAcumula = 12 Then mes = "diciembre"


            MyDt = ConsultaParametrizada("select SUM(" & mes.Trim & ") as valor from dbTRABACUM_M where (anio = " & Ejercicio & ") and (clave_concepto IN ('DVIG','DVAC','SEPD')) and (clave_trabajador = @CLAVE_TRABAJADOR)", gCONFIG.CONN_STRING_BOOK, New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim))

            Dim valor As Double = 0
            If MyDt.Rows.Count > 0 AndAlso Not IsDBNull(MyDt.Rows(0)("valor")) Then
                val = MyDt.Rows(0)("valor")
                If val > 0 Then
                    valor = val
                End If
            End If

            Return valor


        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.GetTrabajadorVigenteMesActual : " & ex.Message)
        End Try


    End Function
#End Region

#End Region

#Region "SUBS - OLD VERSION"

    ''' <summary>
    ''' Builds the calculation collection from every row of the shared gdtTRABAJADORES. It updates
    ''' the label and progress bar per worker and calls Application.DoEvents so the form keeps
    ''' repainting during the loop. An empty table makes Exit Function return Nothing rather than an
    ''' empty collection.
    ''' </summary>
    Public Shared Function GetTrabajadoresToCalculo(ByVal lProceso As System.Windows.Forms.Label, ByVal pBar As System.Windows.Forms.ProgressBar, ByVal CveEmpresa As String, ByVal Periodo As CLS_PERIODO) As CLS_COLLECTION_TRABAJADORES
        Try
            Dim dtDatos As DataTable = gdtTRABAJADORES
            If Not dtDatos.Rows.Count > 0 Then Exit Function
            Dim Collection As New CLS_COLLECTION_TRABAJADORES
            Dim data_row As DataRow
            Dim Trabajador As CLS_TRABAJADORc
            pBar.Value = 0
            ' The bar's Maximum is the row count. Each worker then calls PerformStep, whether or
            ' not a worker object was built for it.
            pBar.Maximum = dtDatos.Rows.Count
            Application.DoEvents()

            For Each data_row In dtDatos.Rows
                lProceso.Text = "Obteniendo datos del trabajador: (" & CStr(data_row("CLAVE_TRABAJADOR")).Trim & ")"
                Application.DoEvents()
                ' Only the key is read here. GetTrabajadorToCalculo looks the row up again in the
                ' same table and loads everything else.
                Trabajador = GetTrabajadorToCalculo(CStr(data_row("CLAVE_TRABAJADOR")).Trim, CveEmpresa.Trim, Periodo)
                ' Nothing comes back when the key has no row or when the build failed after its
                ' message box. Such workers are left out of the collection.
                If Not Trabajador Is Nothing Then
                    Application.DoEvents()
                    Collection.Add(Trabajador)
                End If
                pBar.PerformStep()
                Application.DoEvents()
            Next
            Return Collection

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.GetTrabajadoresToCalculo : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Builds one worker for a payroll run. It copies the gdtTRABAJADORES row, loads per-worker
    ''' parameters, category and seniority factors, fills payroll, Infonavit and extra data from the
    ''' shared tables, and counts movements, absences and incapacities. It then derives
    ''' DiasTrabajados, the Infonavit days and CalcularNomina. With no matching row the function
    ''' returns Nothing, and after a failure the message names the last wLog step that was reached.
    ''' </summary>
    Public Shared Function GetTrabajadorToCalculo(ByVal ClaveTrabajador As String, ByVal CveEmpresa As String, ByVal Periodo As CLS_PERIODO) As CLS_TRABAJADORc
        Dim wLog As String = ""
        Try
            ' The filter selects the worker's rows, and only the first match is used.
            Dim filtro As String = "CLAVE_TRABAJADOR='" & ClaveTrabajador & "'"
            Dim data_row() As DataRow = gdtTRABAJADORES.Select(filtro)
            If data_row.Length > 0 Then
                Dim Dr As DataRow
                Dim mTRABAJADOR As New CLS_TRABAJADORc
                Dr = data_row(0)
                mTRABAJADOR.Clave = IIf(IsDBNull(Dr("CLAVE_TRABAJADOR")), "", Dr("CLAVE_TRABAJADOR"))
                mTRABAJADOR.Nombre = IIf(IsDBNull(Dr("nombre")), "", Dr("nombre"))
                mTRABAJADOR.Paterno = IIf(IsDBNull(Dr("paterno")), "", Dr("paterno"))
                mTRABAJADOR.Materno = IIf(IsDBNull(Dr("materno")), "", Dr("materno"))
                ' A NULL hire date becomes Now. The next line drops the time part by converting to
                ' a short date string and back.
                mTRABAJADOR.FechaIngreso = IIf(IsDBNull(Dr("fechaing")), Now, Dr("fechaing"))
                mTRABAJADOR.FechaIngreso = mTRABAJADOR.FechaIngreso.ToShortDateString
                mTRABAJADOR.ClaveSucursal = IIf(IsDBNull(Dr("CLAVE_SUCURSAL")), "", Dr("CLAVE_SUCURSAL"))
                mTRABAJADOR.ClaveDepartamento = IIf(IsDBNull(Dr("CLAVE_DEPTO")), "", Dr("CLAVE_DEPTO"))
                mTRABAJADOR.ClavePuesto = IIf(IsDBNull(Dr("CLAVE_PUESTO")), "", Dr("CLAVE_PUESTO"))
                ' TipoTrabajador and TipoFactor are both filled from the TIPO_FACTOR column.
                ' TipoTrabajador is the value later tested against gPARAMS02.TipoTrabajador in the
                ' day calculations.
                mTRABAJADOR.TipoTrabajador = IIf(IsDBNull(Dr("TIPO_FACTOR")), "", Dr("TIPO_FACTOR"))
                mTRABAJADOR.TipoFactor = IIf(IsDBNull(Dr("TIPO_FACTOR")), "", Dr("TIPO_FACTOR"))
                mTRABAJADOR.SueldoDiario = IIf(IsDBNull(Dr("sd")), 0, Dr("sd"))
                mTRABAJADOR.SueldoIntegrado = IIf(IsDBNull(Dr("sdi")), 0, Dr("sdi"))
                mTRABAJADOR.SueldoMensual = IIf(IsDBNull(Dr("sueldo_mensual")), 0, Dr("sueldo_mensual"))
                mTRABAJADOR.CuotaSindPuesto = IIf(IsDBNull(Dr("CuotaSindPuesto")), 0, Dr("CuotaSindPuesto"))

                mTRABAJADOR.Antiguedad = IIf(IsDBNull(Dr("antiguedad")), 0, Dr("antiguedad"))
                mTRABAJADOR.Dias_AntiguedadVig = 0
                mTRABAJADOR.FACTOR_SD = IIf(IsDBNull(Dr("FACTOR_SD")), 0, Dr("FACTOR_SD"))
                mTRABAJADOR.Puesto_Tope_Sm = IIf(IsDBNull(Dr("PUESTO_TOPE_SM")), 0, Dr("PUESTO_TOPE_SM"))
                mTRABAJADOR.Puesto_Proy_Importe = IIf(IsDBNull(Dr("PUESTO_PROY_IMPORTE")), 0, Dr("PUESTO_PROY_IMPORTE"))
                ' wLog records the last step reached, so a failure message shows which part of the
                ' build threw.
                wLog = "Paso 1"
                mTRABAJADOR.Vales_Frecuencia = IIf(IsDBNull(Dr("VALES_FRECUENCIA")), 0, Dr("VALES_FRECUENCIA"))
                mTRABAJADOR.Vales_Mes = IIf(IsDBNull(Dr("VALES_MES")), 0, Dr("VALES_MES"))
                mTRABAJADOR.Vales_Tipo = IIf(IsDBNull(Dr("VALES_TIPO")), 0, Dr("VALES_TIPO"))
                mTRABAJADOR.Vales_Valor = IIf(IsDBNull(Dr("VALES_VALOR")), 0, Dr("VALES_VALOR"))
                mTRABAJADOR.Rel_permitir_checar = IIf(IsDBNull(Dr("Rel_permitir_checar")), 0, Dr("Rel_permitir_checar"))
                mTRABAJADOR.Rel_horas_extras = IIf(IsDBNull(Dr("rel_horas_extras")), 0, Dr("rel_horas_extras"))
                mTRABAJADOR.Rel_horario_flexible = IIf(IsDBNull(Dr("rel_horario_flexible")), 0, Dr("rel_horario_flexible"))
                mTRABAJADOR.Rel_prima_dominical = IIf(IsDBNull(Dr("rel_prima_dominical")), 0, Dr("rel_prima_dominical"))
                mTRABAJADOR.Rel_festivos_trabajados = IIf(IsDBNull(Dr("rel_festivos_trabajados")), 0, Dr("rel_festivos_trabajados"))
                mTRABAJADOR.Rel_clave_supervisor = IIf(IsDBNull(Dr("rel_clave_supervisor")), 0, Dr("rel_clave_supervisor"))

                'Params By Trabajador
                wLog = "Paso 2"
                ' Loads the worker's own settings into the shared gPARAMS02. Every later read of
                ' PagoVigencia, PagoConfianza, PagoSindical, TipoTrabajador, DiasAplica and
                ' FechaFaltaFinal therefore refers to this worker and must come after this call.
                gPARAMS02.LoadParametrosByTrabajador(mTRABAJADOR.Clave.Trim, CveEmpresa.Trim)
                mTRABAJADOR.AntFactor = 0
                mTRABAJADOR.f_agui = 0
                mTRABAJADOR.f_vaca = 0
                mTRABAJADOR.f_pvaca = 0
                ' The category returned here ("C", "S", or another value) selects the adjustment
                ' branch inside CalcDiasTrabajados and CalcDiasUltimoMovimiento, and Paso 10 also
                ' tests it.
                mTRABAJADOR.CategoriaFactor = LoadCategoriaPuesto(mTRABAJADOR.ClavePuesto.Trim, CveEmpresa.Trim, mTRABAJADOR.ClaveDepartamento.Trim)
                ' The seniority procedure is called per worker and filtered again by key. If no
                ' row comes back, AntFactor and the three f_ fields keep the zeros set just above.
                Dim dRowAntig() As DataRow = LoadAntiguedadTrabajador(mTRABAJADOR.Clave.Trim).Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "'")
                If dRowAntig.Length > 0 Then
                    mTRABAJADOR.AntFactor = dRowAntig(0)("ANTIGUEDAD")
                    mTRABAJADOR.f_agui = dRowAntig(0)("D_AGUINALDO")
                    mTRABAJADOR.f_vaca = dRowAntig(0)("D_VACACIONES")
                    mTRABAJADOR.f_pvaca = dRowAntig(0)("D_PORVAC")
                End If

                wLog = "Paso 2.2"

                'Datos para el credito de la pension
                mTRABAJADOR.FechaInicioPension = IIf(IsDBNull(Dr("fecha_inicio_pension")), Now, Dr("fecha_inicio_pension"))
                ' NULL pension fields become 0, and a NULL pension start date becomes Now.
                mTRABAJADOR.TipoPension = IIf(IsDBNull(Dr("tipo_pension")), 0, Dr("tipo_pension"))
                mTRABAJADOR.TratamientoPension = IIf(IsDBNull(Dr("tratamiento_pension")), 0, Dr("tratamiento_pension"))
                mTRABAJADOR.ValorPension = IIf(IsDBNull(Dr("valor_pension")), 0, Dr("valor_pension"))

                'Datos Extras
                mTRABAJADOR.Aplica_Dev_ISR = IIf(Dr("APLICA_DEV_ISR") = "SI", True, False)
                ' A column value of exactly "SI" gives True; every other value gives False.
                mTRABAJADOR.Aplica_Cobro_Subs = IIf(Dr("APLICA_COBRO_SUBS") = "SI", True, False)

                wLog = "Paso 3"
                ' A NULL defaults to the text "NO", so these two properties hold "SI"/"NO" text
                ' rather than Booleans.
                mTRABAJADOR.Aplica_PsFiscal = IIf(IsDBNull(Dr("APLICA_PS_FISCAL")), "NO", Dr("APLICA_PS_FISCAL"))
                mTRABAJADOR.Aplica_Uma = IIf(IsDBNull(Dr("APLICA_UMA")), "NO", Dr("APLICA_UMA"))
                ' The order matters. The payroll reader sets ClaveTipoNomina, which the period
                ' lookup two lines below needs; the Infonavit reader sets TipoCredito and
                ' FechaIniciaCredito for Paso 9. The CalcularNomina value that the extras reader
                ' sets is overwritten at the end of this method.
                GetDatosNominaCalculo(mTRABAJADOR)
                GetDatosInfonavitCalculo(mTRABAJADOR)
                GetDatosExtrasCalculo(mTRABAJADOR)
                ' The period used from here on is looked up from the worker's own payroll type,
                ' not taken from the Periodo argument. VB names are case-insensitive, so mPERIODO
                ' below is this same variable. Periodo itself is only consulted for its
                ' Tipo_Periodo.
                Dim mPeriodo As CLS_PERIODO = CLS_PERIODO.GetPeriodoByTipoNominaByCveEmpresa(mTRABAJADOR.ClaveTipoNomina, CveEmpresa.Trim)
                mTRABAJADOR.AltaEnPeriodo = False
                wLog = "Paso 4"
                ' Movement fields are set only when gdtMOVIMIENTOS is loaded. Otherwise they keep
                ' whatever the object already held.
                If Not IsNothing(gdtMOVIMIENTOS) Then
                    Dim data_rows() As DataRow
                    mTRABAJADOR.FechaUltimoMov = Nothing
                    mTRABAJADOR.UltimoMovimiento = ""
                    ' Looks for alta ('A') moves dated inside the period, newest first. Finding
                    ' one marks AltaEnPeriodo and records its date and type.
                    data_rows = gdtMOVIMIENTOS.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "' and fecha >= '" & CStr(mPeriodo.FechaInicial) & "' and fecha <= '" & CStr(mPeriodo.FechaFinal) & "' and (mov_tipo = 'A')", "fecha DESC")
                    If data_rows.Length > 0 Then
                        mTRABAJADOR.AltaEnPeriodo = True
                        mTRABAJADOR.FechaUltimoMov = data_rows(0)("fecha")
                        mTRABAJADOR.UltimoMovimiento = IIf(IsDBNull(data_rows(0)("mov_tipo")), Nothing, data_rows(0)("mov_tipo").trim)
                    End If
                    ' This query then takes the newest 'A' or 'R' on or before the period end. It
                    ' may reach back before the period start. An alta found above is itself a
                    ' candidate here, so the result is that alta or a later reingreso.
                    data_rows = gdtMOVIMIENTOS.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "' and fecha<='" & mPeriodo.FechaFinal & "' and (mov_tipo = 'R' OR mov_tipo = 'A')", "fecha DESC")
                    If data_rows.Length > 0 Then
                        mTRABAJADOR.FechaUltimoMov = data_rows(0)("fecha")
                        mTRABAJADOR.UltimoMovimiento = IIf(IsDBNull(data_rows(0)("mov_tipo")), Nothing, data_rows(0)("mov_tipo").trim)
                    End If
                    ' A baja ('B') dated from the period start up to the worker's FechaBaja sets
                    ' BajaEnPeriodo. Nothing in this block sets the flag back to False.
                    data_rows = gdtMOVIMIENTOS.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "' and fecha>='" & mPeriodo.FechaInicial & "' AND fecha<='" & mTRABAJADOR.FechaBaja & "' and mov_tipo = 'B'", "fecha DESC")
                    If data_rows.Length > 0 Then
                        mTRABAJADOR.FechaUltimoMovBaja = data_rows(0)("fecha")
                        mTRABAJADOR.BajaEnPeriodo = True
                    End If
                End If
                wLog = "Paso 5"
                If Not IsNothing(gdtVACACIONES) Then
                    Dim data_rows() As DataRow
                    ' Each matching row counts as one day, so DiasVacaciones is a row count. The
                    ' same holds for descansos just below.
                    data_rows = gdtVACACIONES.Select("CLAVE_TRABAJADOR ='" & mTRABAJADOR.Clave & "'")
                    mTRABAJADOR.DiasVacaciones = data_rows.Length
                End If
                If Not IsNothing(gdtDESCANSOS) Then
                    Dim data_rows() As DataRow
                    data_rows = gdtDESCANSOS.Select("CLAVE_TRABAJADOR ='" & mTRABAJADOR.Clave & "'")
                    mTRABAJADOR.DiasDescanso = data_rows.Length
                End If
                If Not IsNothing(gdtFALTAS) Then
                    Dim data_rows() As DataRow
                    ' Faltas are keyed by cve146. All rows count toward DiasAusentismo, and the
                    ' subset with tipo 'X' is counted again as DiasDescansoVacaciones.
                    data_rows = gdtFALTAS.Select("cve146 = '" & ClaveTrabajador & "'")
                    mTRABAJADOR.DiasAusentismo = data_rows.Length
                    data_rows = gdtFALTAS.Select("cve146 = '" & ClaveTrabajador & "' AND (tipo='X')")
                    mTRABAJADOR.DiasDescansoVacaciones = data_rows.Length
                End If
                wLog = "Paso 6"
                ' Counts every incapacity row for the worker with no date limit. The branches
                ' below replace this count when they need incapacities from a specific date
                ' onward.
                mTRABAJADOR.DiasIncapacidad = GetIncapacidadesCalculo(mTRABAJADOR.Clave.Trim)
                mTRABAJADOR.TipoIncapacidad = TiposDeIncapacidades_(mTRABAJADOR.Clave)

                If Not IsNothing(gdtAUSENTISMOSc) Then
                    Dim data_rows() As DataRow
                    ' Permission days are the gdtAUSENTISMOSc rows for the worker with Tipo 'C'.
                    ' The settlement path counts gdtFALTAS rows with Tipo 'P' instead.
                    data_rows = gdtAUSENTISMOSc.Select("cve146 = '" & ClaveTrabajador & "' AND Tipo = 'C'")
                    mTRABAJADOR.DiasPermiso = data_rows.Length
                End If

                'Obtener percepciones fiscales para el credito al salario del periodo anterior.

                If Not IsNothing(gdtPERcNOMINaANTERIOR) Then
                    ' The previous-period dates are shared by all workers, taken from the table's
                    ' first row. An empty table falls back to the current period's cut-off dates.
                    If gdtPERcNOMINaANTERIOR.Rows.Count > 0 Then
                        mTRABAJADOR.FechaInicialPeriodoAnt = gdtPERcNOMINaANTERIOR.Rows(0)("fecha_inicial")
                        mTRABAJADOR.FechaFinalPeriodoAnt = gdtPERcNOMINaANTERIOR.Rows(0)("fecha_final")
                    Else
                        mTRABAJADOR.FechaInicialPeriodoAnt = mPeriodo.FechaCorteInicial
                        mTRABAJADOR.FechaFinalPeriodoAnt = mPeriodo.FechaCorteFinal
                    End If

                    Dim data_rows() As DataRow
                    data_rows = gdtPERcNOMINaANTERIOR.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "'")
                    If data_rows.Length > 0 Then
                        mTRABAJADOR.PercPeriodoAnt = data_rows(0)("total")
                        mTRABAJADOR.ClavePeriodoAnt = data_rows(0)("CLAVE_PERIODO")
                    Else
                        mTRABAJADOR.PercPeriodoAnt = 0
                    End If
                End If

                ' "A" when an alta fell inside the period, otherwise "R". It is passed as the
                ' Status argument of CalcDiasUltimoMovimiento for new hires.
                Dim mOpcionMov As String = IIf(mTRABAJADOR.AltaEnPeriodo, "A", "R")

                wLog = "Paso 7"
                ' PTU, AGUINALDO and FONDO DE AHORRO periods skip the day calculation entirely, so
                ' DiasTrabajados keeps whatever value it already had.
                If Not (Periodo.Tipo_Periodo.Trim = "PTU") And Not (Periodo.Tipo_Periodo.Trim = "AGUINALDO") And Not (Periodo.Tipo_Periodo.Trim = "FONDO DE AHORRO") Then
                    ' First case: the last move is an alta or reingreso, and a baja also falls in
                    ' the period.
                    If (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") And mTRABAJADOR.BajaEnPeriodo Then
                        ' Both the move and the baja fall in the period, with the baja on or after
                        ' the move. Days run from move to baja inclusive. For example, a move on
                        ' day 3 and a baja on day 10 of a day 1 to day 15 period give 10 - 3 + 1 =
                        ' 8.
                        If mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal And mTRABAJADOR.FechaUltimoMovBaja >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMovBaja <= mPERIODO.FechaFinal And mTRABAJADOR.FechaUltimoMovBaja >= mTRABAJADOR.FechaUltimoMov Then
                            mTRABAJADOR.DiasTrabajados = DateDiff(DateInterval.Day, mTRABAJADOR.FechaUltimoMov, mTRABAJADOR.FechaUltimoMovBaja) + 1
                            mTRABAJADOR.BajaEnPeriodo = True
                        ElseIf mTRABAJADOR.FechaUltimoMov < mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMovBaja >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMovBaja <= mPERIODO.FechaFinal And mTRABAJADOR.FechaUltimoMovBaja >= mTRABAJADOR.FechaUltimoMov Then
                            ' The move predates the period, so counting starts at the period start
                            ' instead. With a baja on day 10 of a period starting on day 1 this
                            ' gives 10 days.
                            mTRABAJADOR.DiasTrabajados = DateDiff(DateInterval.Day, mPERIODO.FechaInicial, mTRABAJADOR.FechaUltimoMovBaja) + 1
                            mTRABAJADOR.BajaEnPeriodo = True
                        Else

                            ' In any other combination the baja is ignored. Days run from the move
                            ' to the period end and the baja flag is cleared.
                            mTRABAJADOR.DiasTrabajados = DateDiff(DateInterval.Day, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaFinal) + 1
                            mTRABAJADOR.BajaEnPeriodo = False

                        End If
                    ElseIf mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                        ' A hire inside the period recounts absences from the reingreso table,
                        ' from the last move up to gPARAMS02.FechaFaltaFinal. The dates are
                        ' written as dd/MM/yyyy text.
                        filtro = "cve146 = '" & ClaveTrabajador & "' and fha194 >='" & Format(mTRABAJADOR.FechaUltimoMov, "dd/MM/yyyy") & "' and fha194 <='" & Format(gPARAMS02.FechaFaltaFinal, "dd/MM/yyyy") & "'"
                        data_row = gdtFALTAsREINGRESO.Select(filtro)
                        mTRABAJADOR.DiasAusentismo = data_row.Length
                        ' Only incapacities dated on or after the hire date count for a worker
                        ' hired in the period.
                        mTRABAJADOR.DiasIncapacidad = GetIncapacidadesCalculo(mTRABAJADOR.Clave, mTRABAJADOR.FechaIngreso)
                        If gPARAMS02.PagoVigencia = "SI" Then
                            ' With PagoVigencia "SI", days run from hire to period end and
                            ' incapacities are subtracted, floored at 0. For example, a hire on
                            ' day 10 of a day 1 to day 15 period gives 6, or 5 with one
                            ' incapacity. Absences counted above are not subtracted in this
                            ' branch.
                            mTRABAJADOR.DiasTrabajados = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            mTRABAJADOR.DiasTrabajados = mTRABAJADOR.DiasTrabajados - mTRABAJADOR.DiasIncapacidad
                            mTRABAJADOR.DiasTrabajados = IIf(mTRABAJADOR.DiasTrabajados < 0, 0, mTRABAJADOR.DiasTrabajados)
                        Else
                            mTRABAJADOR.DiasTrabajados = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            ' Without PagoVigencia, the raw span is adjusted by
                            ' CalcDiasUltimoMovimiento with zero absences and incapacities and the
                            ' "A"/"R" status chosen earlier. The period's Dias is passed both as
                            ' DAplica and as DiasP.
                            mTRABAJADOR.DiasTrabajados = CalcDiasUltimoMovimiento(mTRABAJADOR.DiasTrabajados, mPERIODO.IsMesFin, 0, 0, mTRABAJADOR.CategoriaFactor, gPARAMS02.PagoConfianza, mPERIODO.Dias, gPARAMS02.TipoTrabajador, mTRABAJADOR.TipoTrabajador, gPARAMS02.PagoVigencia.Trim, mOpcionMov.Trim, mPERIODO.Dias, mPERIODO.Categoria, mPERIODO.FechaInicial, gPARAMS02.PagoSindical, mPERIODO.IsBisiesto)
                        End If
                        ' A weekly period caps a new hire at 6 days. A hire on the first day of a
                        ' 7-day period would otherwise get 7.
                        If mPERIODO.Categoria.Trim = "SEMANAL" And mTRABAJADOR.DiasTrabajados > 6 Then
                            mTRABAJADOR.DiasTrabajados = 6
                        End If
                        mTRABAJADOR.BajaEnPeriodo = False

                    ElseIf mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Then
                        ' Second case: the last move falls inside the period but the hire date
                        ' does not. Absences and incapacities are recounted from that move, and
                        ' both PagoVigencia branches below compute the same inclusive span to the
                        ' period end.
                        filtro = "cve146 = '" & ClaveTrabajador & "' and fha194 >='" & Format(mTRABAJADOR.FechaUltimoMov, "dd/MM/yyyy") & "' and fha194 <='" & Format(gPARAMS02.FechaFaltaFinal, "dd/MM/yyyy") & "'"
                        data_row = gdtFALTAsREINGRESO.Select(filtro)
                        mTRABAJADOR.DiasAusentismo = data_row.Length
                        mTRABAJADOR.DiasIncapacidad = GetIncapacidadesCalculo(mTRABAJADOR.Clave, mTRABAJADOR.FechaUltimoMov)
                        If gPARAMS02.PagoVigencia = "SI" Then
                            mTRABAJADOR.DiasTrabajados = DateDiff(DateInterval.Day, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaFinal) + 1
                        Else
                            mTRABAJADOR.DiasTrabajados = DateDiff(DateInterval.Day, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaFinal) + 1
                        End If
                        mTRABAJADOR.BajaEnPeriodo = False

                    ElseIf mTRABAJADOR.BajaEnPeriodo Then
                        ' A baja in the period with no qualifying alta or reingreso pays from the
                        ' period start to the baja only when the period's Incluye_Bajas is "SI";
                        ' otherwise it pays 0 days.
                        If mPERIODO.Incluye_Bajas = "SI" Then
                            mTRABAJADOR.DiasTrabajados = DateDiff(DateInterval.Day, mPERIODO.FechaInicial, mTRABAJADOR.FechaUltimoMovBaja) + 1
                        Else
                            mTRABAJADOR.DiasTrabajados = 0
                        End If
                    Else
                        ' Default case: the full period length goes through CalcDiasTrabajados
                        ' with this worker's absences and incapacities. The period's Dias is
                        ' passed as DAplica here, whereas the settlement path passes
                        ' gPARAMS02.DiasAplica.
                        mTRABAJADOR.DiasTrabajados = CalcDiasTrabajados(mPERIODO.Dias, mPERIODO.IsMesFin, mTRABAJADOR.DiasAusentismo, mTRABAJADOR.DiasIncapacidad, mTRABAJADOR.CategoriaFactor, gPARAMS02.PagoConfianza, mPERIODO.Dias, gPARAMS02.TipoTrabajador, mTRABAJADOR.TipoTrabajador, gPARAMS02.PagoVigencia.Trim, mPERIODO.FechaInicial, gPARAMS02.PagoSindical, mPERIODO.Categoria)
                        If mTRABAJADOR.DiasTrabajados < 0 Then mTRABAJADOR.DiasTrabajados = 0
                        ' When the last movement type is "B", the default count is replaced by a
                        ' span ending at the baja date, and the baja flag is cleared.
                        If Not mTRABAJADOR.UltimoMovimiento Is Nothing Then
                            If mTRABAJADOR.UltimoMovimiento.ToUpper = "B" Then
                                ' The span starts at the last move when it falls in or after the
                                ' period start; otherwise it starts at the period start. The
                                ' Status passed is "S" for the first branch and "" for the second.
                                If mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial Then
                                    If gPARAMS02.PagoVigencia = "SI" Then
                                        ' The span is computed net of absences and incapacities,
                                        ' and the same counts go to CalcDiasUltimoMovimiento,
                                        ' which subtracts them again under PagoVigencia "SI".
                                        mTRABAJADOR.DiasTrabajados = DateDiff(DateInterval.Day, mTRABAJADOR.FechaUltimoMov, mTRABAJADOR.FechaUltimoMovBaja) + 1 - mTRABAJADOR.DiasAusentismo - mTRABAJADOR.DiasIncapacidad
                                        mTRABAJADOR.DiasTrabajados = CalcDiasUltimoMovimiento(mTRABAJADOR.DiasTrabajados, mPERIODO.IsMesFin, mTRABAJADOR.DiasAusentismo, mTRABAJADOR.DiasIncapacidad, mTRABAJADOR.CategoriaFactor, gPARAMS02.PagoConfianza, gPARAMS02.DiasAplica, gPARAMS02.TipoTrabajador, mTRABAJADOR.TipoTrabajador, gPARAMS02.PagoVigencia.Trim, "S", mPERIODO.Dias, mPERIODO.Categoria, mPERIODO.FechaInicial, gPARAMS02.PagoSindical, mPERIODO.IsBisiesto)
                                    Else
                                        mTRABAJADOR.DiasTrabajados = DateDiff(DateInterval.Day, mTRABAJADOR.FechaUltimoMov, mTRABAJADOR.FechaUltimoMovBaja) + 1
                                        mTRABAJADOR.DiasTrabajados = CalcDiasUltimoMovimiento(mTRABAJADOR.DiasTrabajados, mPERIODO.IsMesFin, 0, 0, mTRABAJADOR.CategoriaFactor, gPARAMS02.PagoConfianza, gPARAMS02.DiasAplica, gPARAMS02.TipoTrabajador, mTRABAJADOR.TipoTrabajador, gPARAMS02.PagoVigencia.Trim, "S", mPERIODO.Dias, mPERIODO.Categoria, mPERIODO.FechaInicial, gPARAMS02.PagoSindical, mPERIODO.IsBisiesto)
                                    End If
                                    mTRABAJADOR.BajaEnPeriodo = False
                                Else
                                    If gPARAMS02.PagoVigencia = "SI" Then
                                        mTRABAJADOR.DiasTrabajados = DateDiff(DateInterval.Day, mPERIODO.FechaInicial, mTRABAJADOR.FechaUltimoMovBaja) + 1
                                        mTRABAJADOR.DiasTrabajados = CalcDiasUltimoMovimiento(mTRABAJADOR.DiasTrabajados, mPERIODO.IsMesFin, mTRABAJADOR.DiasAusentismo, mTRABAJADOR.DiasIncapacidad, mTRABAJADOR.CategoriaFactor, gPARAMS02.PagoConfianza, gPARAMS02.DiasAplica, gPARAMS02.TipoTrabajador, mTRABAJADOR.TipoTrabajador, gPARAMS02.PagoVigencia.Trim, "", mPERIODO.Dias, mPERIODO.Categoria, mPERIODO.FechaInicial, gPARAMS02.PagoSindical, mPERIODO.IsBisiesto)
                                    Else
                                        mTRABAJADOR.DiasTrabajados = DateDiff(DateInterval.Day, mPERIODO.FechaInicial, mTRABAJADOR.FechaUltimoMovBaja) + 1
                                        mTRABAJADOR.DiasTrabajados = CalcDiasUltimoMovimiento(mTRABAJADOR.DiasTrabajados, mPERIODO.IsMesFin, 0, 0, mTRABAJADOR.CategoriaFactor, gPARAMS02.PagoConfianza, gPARAMS02.DiasAplica, gPARAMS02.TipoTrabajador, mTRABAJADOR.TipoTrabajador, gPARAMS02.PagoVigencia.Trim, "", mPERIODO.Dias, mPERIODO.Categoria, mPERIODO.FechaInicial, gPARAMS02.PagoSindical, mPERIODO.IsBisiesto)
                                    End If
                                    mTRABAJADOR.BajaEnPeriodo = False
                                End If
                            End If
                        End If
                    End If
                End If

                wLog = "Paso 8"

                'Tratamiento de Infonavit
                mTRABAJADOR.AplicaInfonavit = False
                ' Infonavit defaults: not applied, not proportional, a 30-day cap, and zero
                ' calculation and confianza days. Only the credit types tested next change them.
                mTRABAJADOR.InfonavitProporcional = False
                mTRABAJADOR.DiasTopeInfonavit = 30
                mTRABAJADOR.DiasCalculoInfonavit = 0
                mTRABAJADOR.DiasConfianzaInfonavit = 0
                wLog = "Paso 9"
                ' Only credit types 1 to 4 switch on the Infonavit handling. Any other type,
                ' including the 0 used for NULL, keeps the defaults.
                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                    ' A quincenal IsMesFin period in a 31-day month with PagoConfianza records one
                    ' extra confianza day for the credit.
                    If mPERIODO.Categoria = "QUINCENAL" And mPERIODO.IsMesFin And Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month) = 31 And gPARAMS02.PagoConfianza Then
                        mTRABAJADOR.DiasConfianzaInfonavit = 1
                    End If

                    mTRABAJADOR.AplicaInfonavit = True
                    ' A credit that starts inside the period is proportional, counted from its
                    ' start to the period end. For example, a start on day 10 of a day 1 to day 15
                    ' period gives 6. With a baja on day 12 the count ends there instead, giving
                    ' 3.
                    If mTRABAJADOR.FechaIniciaCredito >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIniciaCredito <= mPERIODO.FechaFinal Then
                        mTRABAJADOR.DiasCalculoInfonavit = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIniciaCredito, mPERIODO.FechaFinal) + 1
                        mTRABAJADOR.InfonavitProporcional = True
                        If mTRABAJADOR.BajaEnPeriodo Then
                            mTRABAJADOR.DiasCalculoInfonavit = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIniciaCredito, mTRABAJADOR.FechaUltimoMovBaja) + 1
                        End If

                    End If


                    ' When the credit starts in the period's accumulation month and year, the cap
                    ' shrinks by the start day. A start on day 12 leaves a cap of 30 - 12 = 18.
                    If Month(mTRABAJADOR.FechaIniciaCredito) = mPERIODO.MesAcumula And Year(mTRABAJADOR.FechaIniciaCredito) = mPERIODO.Ejercicio Then
                        mTRABAJADOR.DiasTopeInfonavit = 30 - mTRABAJADOR.FechaIniciaCredito.Day
                    End If
                End If


                wLog = "Paso 10"
                ' A 16-day IsMesFin period for a "C" category worker with PagoConfianza takes one
                ' day off DiasCalculoInfonavit. This runs whatever the credit type is.
                If gPARAMS02.PagoConfianza And mTRABAJADOR.CategoriaFactor = "C" And mPERIODO.IsMesFin And mPERIODO.Dias = 16 Then
                    mTRABAJADOR.DiasCalculoInfonavit -= 1
                End If

                ' For ordinary periods, a worker with a baja is calculated only when the period
                ' includes bajas, and everyone else is calculated. Both PagoVigencia branches
                ' reach the same result. IsEspecial and IsEspecial2 periods always calculate the
                ' worker.
                If mPERIODO.IsEspecial = False And mPERIODO.IsEspecial2 = False Then
                    If gPARAMS02.PagoVigencia = "SI" Then
                        If mTRABAJADOR.BajaEnPeriodo Then
                            mTRABAJADOR.CalcularNomina = IIf(mPERIODO.Incluye_Bajas = "SI", True, False)
                            Return mTRABAJADOR
                        Else
                            mTRABAJADOR.CalcularNomina = True
                            Return mTRABAJADOR
                        End If
                    Else
                        If mTRABAJADOR.BajaEnPeriodo Then
                            mTRABAJADOR.CalcularNomina = IIf(mPERIODO.Incluye_Bajas = "SI", True, False)
                        Else
                            mTRABAJADOR.CalcularNomina = True
                        End If
                        Return mTRABAJADOR
                    End If
                Else
                    mTRABAJADOR.CalcularNomina = True
                    Return mTRABAJADOR
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.GetTrabajadorToCalculo (" & wLog.Trim & ") : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Refreshes an existing worker for a settlement. It reloads parameters, category, seniority
    ''' and pension data from gdtTRABAJADORES and the other shared tables, loads the *_anterior2
    ''' totals, recounts movements, absences and incapacities, and derives DiasTrabajados and
    ''' CalcularNomina. The object passed in is modified in place and also returned.
    ''' </summary>
    Public Shared Function GetTrabajadorToFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO) As CLS_TRABAJADORc

        Try
            Dim data_row As DataRow
            Dim filtro As String
            Dim Clave As String = mTRABAJADOR.Clave

            filtro = "CLAVE_TRABAJADOR='" & Clave & "'"
            Dim data_rows() As DataRow = gdtTRABAJADORES.Select(filtro)
            If data_rows.Length > 0 Then
                data_row = data_rows(0)


                'Params By Trabajador
                gPARAMS02.LoadParametrosByTrabajador(mTRABAJADOR.Clave.Trim, mTRABAJADOR.ClaveCompania)
                ' Per-worker parameters are loaded just before this, using ClaveCompania rather
                ' than a separate company argument. Only these three columns are re-read from the
                ' worker row; the other identity fields are assumed to be set on the object
                ' already.
                mTRABAJADOR.TipoTrabajador = IIf(IsDBNull(data_row("TIPO_FACTOR")), "", data_row("TIPO_FACTOR"))
                mTRABAJADOR.CuotaSindPuesto = IIf(IsDBNull(data_row("CuotaSindPuesto")), 0, data_row("CuotaSindPuesto"))
                mTRABAJADOR.FACTOR_SD = IIf(IsDBNull(data_row("FACTOR_SD")), 0, data_row("FACTOR_SD"))
                mTRABAJADOR.AntFactor = 0
                mTRABAJADOR.f_agui = 0
                mTRABAJADOR.f_vaca = 0
                mTRABAJADOR.f_pvaca = 0
                mTRABAJADOR.CategoriaFactor = LoadCategoriaPuesto(mTRABAJADOR.ClavePuesto.Trim, mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.ClaveDepartamento.Trim)
                ' EsPagadora is read straight from gdtDATOsEXTRAS here; the extras reader is not
                ' called.
                data_rows = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "'")
                If data_rows.Length > 0 Then
                    mTRABAJADOR.EsPagadora = data_rows(0)("espagadora")
                End If
                data_rows = LoadAntiguedadTrabajador(mTRABAJADOR.Clave.Trim).Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "'")
                If data_rows.Length > 0 Then
                    mTRABAJADOR.AntFactor = data_rows(0)("ANTIGUEDAD")
                    mTRABAJADOR.f_agui = data_rows(0)("D_AGUINALDO")
                    mTRABAJADOR.f_vaca = data_rows(0)("D_VACACIONES")
                    mTRABAJADOR.f_pvaca = data_rows(0)("D_PORVAC")
                End If

                'Datos para el credito de la pension
                mTRABAJADOR.FechaInicioPension = IIf(IsDBNull(data_row("fecha_inicio_pension")), Now, data_row("fecha_inicio_pension"))
                mTRABAJADOR.TipoPension = IIf(IsDBNull(data_row("tipo_pension")), 0, data_row("tipo_pension"))
                mTRABAJADOR.TratamientoPension = IIf(IsDBNull(data_row("tratamiento_pension")), 0, data_row("tratamiento_pension"))
                mTRABAJADOR.ValorPension = IIf(IsDBNull(data_row("valor_pension")), 0, data_row("valor_pension"))


                ' The settlement fills the *_anterior2 set from gdtDATOsANTERIORES; the plain
                ' *_anterior set is not loaded on this path.
                GetDatosAnterioresCalculo(mTRABAJADOR)

                ' Takes the newest 'A' or 'R' on or before the period end, as the calculation path
                ' does. With no match, the fields keep their earlier values.
                data_rows = gdtMOVIMIENTOS.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "' and fecha<='" & mPERIODO.FechaFinal & "' and (mov_tipo = 'R' OR mov_tipo = 'A')", "fecha DESC")
                If data_rows.Length > 0 Then
                    mTRABAJADOR.FechaUltimoMov = data_rows(0)("fecha")
                    mTRABAJADOR.UltimoMovimiento = IIf(IsDBNull(data_rows(0)("mov_tipo")), Nothing, data_rows(0)("mov_tipo").trim)
                End If

                ' Unlike the calculation path, any baja on or before the period end counts, with
                ' no lower bound at the period start.
                mTRABAJADOR.BajaEnPeriodo = False
                data_rows = gdtMOVIMIENTOS.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "' AND fecha<='" & mPERIODO.FechaFinal & "' and mov_tipo = 'B'", "fecha DESC")

                If data_rows.Length > 0 Then
                    mTRABAJADOR.FechaUltimoMovBaja = data_rows(0)("fecha")
                    mTRABAJADOR.BajaEnPeriodo = True
                End If

                ' These tables are read without the IsNothing checks the calculation path uses, so
                ' all of them must be loaded before a settlement.
                data_rows = gdtVACACIONES.Select("CLAVE_TRABAJADOR ='" & mTRABAJADOR.Clave & "'")
                mTRABAJADOR.DiasVacaciones = data_rows.Length
                data_rows = gdtDESCANSOS.Select("CLAVE_TRABAJADOR ='" & mTRABAJADOR.Clave & "'")
                mTRABAJADOR.DiasDescanso = data_rows.Length
                data_rows = gdtFALTAS.Select("cve146 = '" & Clave & "'")
                mTRABAJADOR.DiasAusentismo = data_rows.Length
                data_rows = gdtFALTAS.Select("cve146 = '" & Clave & "' AND (tipo='X')")
                mTRABAJADOR.DiasDescansoVacaciones = data_rows.Length
                mTRABAJADOR.DiasIncapacidad = GetIncapacidadesCalculo(mTRABAJADOR.Clave)
                mTRABAJADOR.TipoIncapacidad = TiposDeIncapacidades_(mTRABAJADOR.Clave)
                ' Settlement permission days are the gdtFALTAS rows with Tipo 'P'.
                data_rows = gdtFALTAS.Select("cve146 = '" & Clave & "' AND Tipo = 'P'")
                mTRABAJADOR.DiasPermiso = data_rows.Length


                'Obtener percepciones fiscales para el credito al salario del periodo anterior.
                If gdtPERcNOMINaANTERIOR.Rows.Count > 0 Then
                    ' With an empty previous-payroll table, both previous dates fall back to the
                    ' single day before the period end.
                    mTRABAJADOR.FechaInicialPeriodoAnt = gdtPERcNOMINaANTERIOR.Rows(0)("fecha_inicial")
                    mTRABAJADOR.FechaFinalPeriodoAnt = gdtPERcNOMINaANTERIOR.Rows(0)("fecha_final")
                Else
                    mTRABAJADOR.FechaInicialPeriodoAnt = mPERIODO.FechaFinal.AddDays(-1)
                    mTRABAJADOR.FechaFinalPeriodoAnt = mPERIODO.FechaFinal.AddDays(-1)
                End If


                data_rows = gdtPERcNOMINaANTERIOR.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "'")
                If data_rows.Length > 0 Then
                    mTRABAJADOR.PercPeriodoAnt = data_rows(0)("total")
                    mTRABAJADOR.ClavePeriodoAnt = data_rows(0)("CLAVE_PERIODO")
                Else
                    mTRABAJADOR.PercPeriodoAnt = 0
                End If

                ' A hire inside the period recounts reingreso absences from the last move. When a
                ' baja also lies in the period on or after the hire, counting stops at the baja;
                ' otherwise it stops at gPARAMS02.FechaFaltaFinal.
                If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                    If mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaUltimoMovBaja And mTRABAJADOR.FechaUltimoMovBaja >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMovBaja <= mPERIODO.FechaFinal Then
                        filtro = "cve146 = '" & Clave & "' and fha194 >='" & Format(mTRABAJADOR.FechaUltimoMov, "dd/MM/yyyy") & "' and fha194 <='" & Format(mTRABAJADOR.FechaUltimoMovBaja, "dd/MM/yyyy") & "'"
                    Else
                        filtro = "cve146 = '" & Clave & "' and fha194 >='" & Format(mTRABAJADOR.FechaUltimoMov, "dd/MM/yyyy") & "' and fha194 <='" & Format(gPARAMS02.FechaFaltaFinal, "dd/MM/yyyy") & "'"
                    End If

                    data_rows = gdtFALTAsREINGRESO.Select(filtro)
                    mTRABAJADOR.DiasAusentismo = data_rows.Length
                    If gPARAMS02.PagoVigencia = "SI" Then
                        ' For example, a hire on day 10 of a day 1 to day 15 period with one
                        ' absence and no incapacity gives 6 - 1 = 5 under PagoVigencia "SI". There
                        ' is no zero floor on this path.
                        mTRABAJADOR.DiasTrabajados = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1 - mTRABAJADOR.DiasAusentismo - mTRABAJADOR.DiasIncapacidad
                    Else
                        mTRABAJADOR.DiasTrabajados = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    End If
                    mTRABAJADOR.BajaEnPeriodo = False
                ElseIf mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Then
                    ' A move inside the period counts from that move to the period end, net of
                    ' absences and incapacities only under PagoVigencia "SI".
                    If gPARAMS02.PagoVigencia = "SI" Then
                        mTRABAJADOR.DiasTrabajados = DateDiff(DateInterval.Day, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaFinal) + 1 - mTRABAJADOR.DiasAusentismo - mTRABAJADOR.DiasIncapacidad
                    Else
                        mTRABAJADOR.DiasTrabajados = DateDiff(DateInterval.Day, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaFinal) + 1
                    End If
                    mTRABAJADOR.BajaEnPeriodo = False
                Else
                    ' Otherwise the full period goes through CalcDiasTrabajados with
                    ' gPARAMS02.DiasAplica, and negatives are floored at 0.
                    mTRABAJADOR.DiasTrabajados = CalcDiasTrabajados(mPERIODO.Dias, mPERIODO.IsMesFin, mTRABAJADOR.DiasAusentismo, mTRABAJADOR.DiasIncapacidad, mTRABAJADOR.CategoriaFactor, gPARAMS02.PagoConfianza, gPARAMS02.DiasAplica, gPARAMS02.TipoTrabajador, mTRABAJADOR.TipoTrabajador, gPARAMS02.PagoVigencia.Trim, mPERIODO.FechaInicial, gPARAMS02.PagoSindical, mPERIODO.Categoria)
                    If mTRABAJADOR.DiasTrabajados < 0 Then mTRABAJADOR.DiasTrabajados = 0
                End If

                ' A last movement of type "B" replaces the count with a span ending at the baja,
                ' and clears the baja flag, as in the calculation path but without the
                ' CalcDiasUltimoMovimiento adjustments.
                If Not mTRABAJADOR.UltimoMovimiento Is Nothing Then
                    If mTRABAJADOR.UltimoMovimiento.ToUpper = "B" Then
                        If mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial Then
                            If gPARAMS02.PagoVigencia = "SI" Then
                                mTRABAJADOR.DiasTrabajados = DateDiff(DateInterval.Day, mTRABAJADOR.FechaUltimoMov, mTRABAJADOR.FechaUltimoMovBaja) + 1 - mTRABAJADOR.DiasAusentismo - mTRABAJADOR.DiasIncapacidad
                            Else
                                mTRABAJADOR.DiasTrabajados = DateDiff(DateInterval.Day, mTRABAJADOR.FechaUltimoMov, mTRABAJADOR.FechaUltimoMovBaja) + 1
                            End If
                            mTRABAJADOR.BajaEnPeriodo = False
                        Else
                            If gPARAMS02.PagoVigencia = "SI" Then
                                mTRABAJADOR.DiasTrabajados = DateDiff(DateInterval.Day, mPERIODO.FechaInicial, mTRABAJADOR.FechaUltimoMovBaja) + 1 - mTRABAJADOR.DiasAusentismo - mTRABAJADOR.DiasIncapacidad
                            Else
                                mTRABAJADOR.DiasTrabajados = DateDiff(DateInterval.Day, mPERIODO.FechaInicial, mTRABAJADOR.FechaUltimoMovBaja) + 1
                            End If
                            mTRABAJADOR.BajaEnPeriodo = False
                        End If
                    End If
                End If

                ' The worker is left out of the settlement calculation when a baja flag survives
                ' the branches above or the day count is zero.
                If mTRABAJADOR.BajaEnPeriodo Or mTRABAJADOR.DiasTrabajados = 0 Then
                    mTRABAJADOR.CalcularNomina = False
                    Return mTRABAJADOR
                Else
                    mTRABAJADOR.CalcularNomina = True
                    Return mTRABAJADOR
                End If
            Else
                ' With no row for the worker, the method only shows this message and returns the
                ' object unchanged.
                MessageBox.Show("En ABC Trabajador, Falta Seleccionar Clave de Turno", "Presiona el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return mTRABAJADOR
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.GetTrabajadorToFiniquito : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The payroll, Infonavit and extra data of this worker alone (a settlement), loaded for the
    ''' worker and read by the same readers as the calculation.
    ''' </summary>
    Public Overrides Sub GetTrabajadorDatosNomina()
        ' Replaces the shared gdtDATOsNOMINA with this procedure's result. Any reader that runs
        ' afterwards, for any worker, searches this replaced table.
        gdtDATOsNOMINA = Consulta("sp_CLS_TRABAJADOR_GetDatosNomina_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim))
        GetDatosNominaCalculo(Me)
    End Sub

    ''' <summary>
    ''' Replaces the shared gdtDATOsINFONAVIT with this worker's procedure result, then copies the
    ''' credit fields from it into this object.
    ''' </summary>
    Public Sub GetTrabajadorDatosInfonavit()
        gdtDATOsINFONAVIT = Consulta("sp_CLS_TRABAJADOR_GetDatosInfonavit_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim))
        GetDatosInfonavitCalculo(Me)
    End Sub

    ''' <summary>
    ''' Replaces the shared gdtDATOsEXTRAS with this worker's procedure result, then copies
    ''' CalcularNomina, Referencia and EsPagadora from it.
    ''' </summary>
    Public Sub GetTrabajadorDatosExtras()
        gdtDATOsEXTRAS = Consulta("sp_CLS_CALCULO_GetTrabajadoresDatosExtrasByTrabajador_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim))
        GetDatosExtrasCalculo(Me)
    End Sub

    ''' <summary>
    ''' Copies the worker's row from gdtDATOsNOMINA by key. A missing table or row leaves the fields
    ''' untouched, and NULL columns become "" or 0.
    ''' </summary>
    Public Shared Sub GetDatosNominaCalculo(ByVal mTRABAJADOR As CLS_TRABAJADORc)
        Try
            If Not IsNothing(gdtDATOsNOMINA) Then
                Dim data_row() As DataRow
                data_row = gdtDATOsNOMINA.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "'")
                Dim Dr As DataRow
                If data_row.Length > 0 Then
                    Dr = data_row(0)
                    With mTRABAJADOR
                        .RFC = IIf(IsDBNull(Dr("rfc")), "", Dr("rfc"))
                        .ClaveTipoNomina = IIf(IsDBNull(Dr("CLAVE_TIPO_NOMINA")), 0, Dr("CLAVE_TIPO_NOMINA"))
                        .ClaveTurno = IIf(IsDBNull(Dr("CLAVE_TURNO")), 0, Dr("CLAVE_TURNO"))
                        .TipoPago = IIf(IsDBNull(Dr("tipo_pago")), "", Dr("tipo_pago"))
                        .PTU = IIf(IsDBNull(Dr("ptu")), "", Dr("ptu"))
                        ' A NULL comisiones value is stored as the text "0" rather than an empty
                        ' string.
                        .Comisiones = IIf(Not IsDBNull(Dr("comisiones")), Dr("comisiones"), "0")
                        .Descanso1 = IIf(IsDBNull(Dr("descanso1")), "", Dr("descanso1"))
                        .Descanso2 = IIf(IsDBNull(Dr("descanso2")), "", Dr("descanso2"))
                        If Not IsDBNull(Dr("cuota_sindical")) Then
                            ' Only a cuota_sindical of "1" (after trimming) sets CuotaSindical;
                            ' NULL and every other value clear it.
                            If Trim(UCase(Dr!cuota_sindical)) = "1" Then
                                .CuotaSindical = True
                            Else
                                .CuotaSindical = False
                            End If
                        Else
                            .CuotaSindical = False
                        End If
                    End With
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.GetDatosNominaCalculo : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the worker's credit data from gdtDATOsINFONAVIT. A missing table or row leaves the
    ''' fields as they were.
    ''' </summary>
    Public Shared Sub GetDatosInfonavitCalculo(ByVal mTRABAJADOR As CLS_TRABAJADORc)
        Try
            If Not IsNothing(gdtDATOsINFONAVIT) Then
                Dim data_row() As DataRow
                data_row = gdtDATOsINFONAVIT.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "'")
                Dim Dr As DataRow
                If data_row.Length > 0 Then
                    Dr = data_row(0)
                    mTRABAJADOR.FolioCredito = IIf(IsDBNull(Dr("num_cred_info")), "", Dr("num_cred_info"))
                    ' NULL dates become a far-future placeholder date. That keeps
                    ' FechaIniciaCredito outside realistic period ranges, so the proportional
                    ' Infonavit branch is not entered for it.
                    mTRABAJADOR.FechaOtorgamiento = IIf(IsDBNull(Dr("fechaotorgainfo")), "01/01/2900", Dr("fechaotorgainfo"))
                    mTRABAJADOR.FechaIniciaCredito = IIf(IsDBNull(Dr("fecha_i_cred")), "01/01/2900", Dr("fecha_i_cred"))
                    mTRABAJADOR.ValorCredito = IIf(IsDBNull(Dr("porc_cred_info")), 0, Dr("porc_cred_info"))
                    mTRABAJADOR.ValorBimestral = IIf(IsDBNull(Dr("porc_cred_bim")), 0, Dr("porc_cred_bim"))
                    mTRABAJADOR.TipoCredito = IIf(IsDBNull(Dr("tipocreditoinfo")), 0, Dr("tipocreditoinfo"))
                    mTRABAJADOR.Tipo_mov_infonavit = IIf(IsDBNull(Dr("tipo_mov_inf")), 0, Dr("tipo_mov_inf"))
                    mTRABAJADOR.Fecha_mov_infonavit = IIf(IsDBNull(Dr("fecha_mov_inf")), "01/01/2900", Dr("fecha_mov_inf"))
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADOR.GetDatosInfonavitCalculo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies CalcularNomina, Referencia and EsPagadora from gdtDATOsEXTRAS. Only a trimmed "SI"
    ''' turns calculation on; NULL or any other value turns it off.
    ''' </summary>
    Public Shared Sub GetDatosExtrasCalculo(ByVal mTRABAJADOR As CLS_TRABAJADORc)
        Try
            If Not IsNothing(gdtDATOsEXTRAS) Then
                Dim data_row() As DataRow
                data_row = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "'")
                Dim Dr As DataRow
                If data_row.Length > 0 Then
                    Dr = data_row(0)
                    With mTRABAJADOR
                        If Not IsDBNull(Dr("calcular_nomina")) Then
                            .CalcularNomina = IIf(Trim(Dr("calcular_nomina")) = "SI", True, False)
                        Else
                            .CalcularNomina = False
                        End If
                        .Referencia = IIf(IsDBNull(Dr("referencia")), "", Dr("referencia"))
                        .EsPagadora = IIf(IsDBNull(Dr("espagadora")), 0, Dr("espagadora"))
                    End With
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADOR.GetDatosExtrasCalculo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the *_anterior2 totals from gdtDATOsANTERIORES, one Select per concept code. Concept
    ''' '51' feeds ISR_anterior2 and 'AJUS' feeds AJUSTE_anterior2; the others feed fields named
    ''' after their code. A concept with no row keeps its current value, and only the first row per
    ''' concept is read.
    ''' </summary>
    Public Shared Sub GetDatosAnterioresCalculo(ByVal mTRABAJADOR As CLS_TRABAJADORc)
        Try
            If Not gdtDATOsANTERIORES Is Nothing Then
                'Recupera los calculos anteriores
                If gdtDATOsANTERIORES.Rows.Count > 0 Then
                    ' Each TOTAL goes through CDbl, so a NULL TOTAL throws, and the catch then
                    ' stops the remaining concepts from loading.
                    Dim data_row() As DataRow
                    data_row = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = '51'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.ISR_anterior2 = CDbl(data_row(0)("TOTAL"))
                    End If
                    data_row = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'PGR1'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.PGR1_anterior2 = CDbl(data_row(0)("TOTAL"))
                    End If
                    data_row = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'DVIG'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.DVIG_anterior2 = CDbl(data_row(0)("TOTAL"))
                    End If
                    data_row = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'DIAS'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.DIAS_anterior2 = CDbl(data_row(0)("TOTAL"))
                    End If
                    data_row = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'DVAC'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.DVAC_anterior2 = CDbl(data_row(0)("TOTAL"))
                    End If
                    data_row = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'DPEND'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.DPEND_anterior2 = CDbl(data_row(0)("TOTAL"))
                    End If
                    data_row = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'DAUS'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.DAUS_anterior2 = CDbl(data_row(0)("TOTAL"))
                    End If
                    data_row = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'DINC'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.DINC_anterior2 = CDbl(data_row(0)("TOTAL"))
                    End If
                    data_row = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'DICG'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.DICG_anterior2 = CDbl(data_row(0)("TOTAL"))
                    End If

                    data_row = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'IMP1'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.IMP1_anterior2 = CDbl(data_row(0)("TOTAL"))
                    End If
                    data_row = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'SUBS'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.SUBS_anterior2 = CDbl(data_row(0)("TOTAL"))
                    End If
                    data_row = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'SUBN'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.SUBN_anterior2 = CDbl(data_row(0)("TOTAL"))
                    End If
                    data_row = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'AJUS'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.AJUSTE_anterior2 = CDbl(data_row(0)("TOTAL"))
                    End If
                    data_row = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'CRED'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.CRED_anterior2 = CDbl(data_row(0)("TOTAL"))
                    End If
                    data_row = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'SUPE'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.SUPE_anterior2 = CDbl(data_row(0)("TOTAL"))
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.GetDatosAnterioresCalculo : " & ex.Message)
        End Try
    End Sub

    Public Shared Sub GetDatosAnterioresCalculo2(ByVal mTRABAJADOR As CLS_TRABAJADORc)
        Try
            If Not gdtDATOsANTERIORES2 Is Nothing Then
                'Recupera los calculos anteriores
                If gdtDATOsANTERIORES2.Rows.Count > 0 Then
                    ' Mirror of GetDatosAnterioresCalculo, reading gdtDATOsANTERIORES2 into the
                    ' plain *_anterior fields, with the same concept map: '51' feeds ISR_anterior
                    ' and 'AJUS' feeds AJUSTE_anterior. The constructor zeroes most of these
                    ' fields, so concepts with no row read as 0.
                    Dim data_row() As DataRow
                    data_row = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = '51'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.ISR_anterior = CDbl(data_row(0)("TOTAL"))
                    End If
                    data_row = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'PGR1'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.PGR1_anterior = CDbl(data_row(0)("TOTAL"))
                    End If
                    data_row = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'DVIG'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.DVIG_anterior = CDbl(data_row(0)("TOTAL"))
                    End If
                    data_row = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'DIAS'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.DIAS_anterior = CDbl(data_row(0)("TOTAL"))
                    End If
                    data_row = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'DVAC'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.DVAC_anterior = CDbl(data_row(0)("TOTAL"))
                    End If
                    data_row = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'DPEND'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.DPEND_anterior = CDbl(data_row(0)("TOTAL"))
                    End If
                    data_row = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'DAUS'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.DAUS_anterior = CDbl(data_row(0)("TOTAL"))
                    End If
                    data_row = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'DINC'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.DINC_anterior = CDbl(data_row(0)("TOTAL"))
                    End If
                    data_row = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'DICG'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.DICG_anterior = CDbl(data_row(0)("TOTAL"))
                    End If

                    data_row = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'IMP1'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.IMP1_anterior = CDbl(data_row(0)("TOTAL"))
                    End If
                    data_row = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'SUBS'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.SUBS_anterior = CDbl(data_row(0)("TOTAL"))
                    End If
                    data_row = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'SUBN'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.SUBN_anterior = CDbl(data_row(0)("TOTAL"))
                    End If
                    data_row = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'AJUS'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.AJUSTE_anterior = CDbl(data_row(0)("TOTAL"))
                    End If
                    data_row = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'CRED'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.CRED_anterior = CDbl(data_row(0)("TOTAL"))
                    End If
                    data_row = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'SUPE'")
                    If data_row.Length > 0 Then
                        mTRABAJADOR.SUPE_anterior = CDbl(data_row(0)("TOTAL"))
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.GetDatosAnterioresCalculo : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Incapacity days are the number of gdtINCAPACIDADES rows for the worker; each row counts as
    ''' one day. A table that is not loaded gives 0.
    ''' </summary>
    Public Shared Function GetIncapacidadesCalculo(ByVal ClaveTrabajador As String) As Integer
        Dim con As Integer = 0
        Try
            If Not IsNothing(gdtINCAPACIDADES) Then
                con = gdtINCAPACIDADES.Select("CLAVE_TRABAJADOR='" & ClaveTrabajador.Trim & "'").Length
            End If
            Return con

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.GetIncapacidadesCalculo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts only rows dated on or after FechaInicial. The date is written into the filter as
    ''' dd/MM/yyyy text, and this overload does not check the table for Nothing.
    ''' </summary>
    Public Shared Function GetIncapacidadesCalculo(ByVal ClaveTrabajador As String, ByVal FechaInicial As Date) As Integer
        Try
            Return gdtINCAPACIDADES.Select("CLAVE_TRABAJADOR='" & ClaveTrabajador & "' AND fecha >='" & Format(FechaInicial, "dd/MM/yyyy") & "'").Length
        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.GetIncapacidadesCalculo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Detects a salary-change ("M") move inside the period and records the salary that was in
    ''' force before it. The date, day count and earlier salaries are written into this instance's
    ''' fields, while the lookups run on mTRABAJADOR. The function returns True only when the
    ''' current daily or integrated salary differs from the earlier one.
    ''' </summary>
    Public Function MovimientoEnPeriodoActual(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal FechaInicial As Date, ByVal FechaFinal As Date) As Boolean
        Try
            With mTRABAJADOR

                Dim ultimoMov As DataRow
                Dim movimientoVigente As DataRow
                ultimoMov = .GetUltimoMovimiento(FechaFinal, "M")

                If Not ultimoMov Is Nothing Then
                    Dim ultimoMovA, ultimoMovR, ultimoMovM As DataRow
                    Dim fechaUltimoMov As Date
                    fechaUltimoMov = ultimoMov("fecha_movimiento")

                    ' The move must fall after FechaInicial, so a change dated on the first day of
                    ' the period does not count, and must be no later than FechaFinal.
                    If fechaUltimoMov > FechaInicial And fechaUltimoMov <= FechaFinal Then
                        _fecha_modificacion = fechaUltimoMov
                        ' The day count is inclusive: a move on day 10 of a period ending on day
                        ' 15 gives 15 - 10 + 1 = 6.
                        _dias_movimiento = DateDiff(DateInterval.DayOfYear, fechaUltimoMov, FechaFinal) + 1

                        ' The earlier "M" is looked up up to the day before the change, so the
                        ' change itself is excluded. The "R" and "A" lookups include the change
                        ' date.
                        ultimoMovM = .GetUltimoMovimiento(fechaUltimoMov.AddDays(-1), "M")
                        ultimoMovR = .GetUltimoMovimiento(fechaUltimoMov, "R")
                        ultimoMovA = .GetUltimoMovimiento(fechaUltimoMov, "A")

                        ' A missing alta is replaced by the reingreso, or failing that by the
                        ' earlier "M". Missing "M" or "R" rows are then replaced by that result,
                        ' so all three comparisons below have a row.
                        If ultimoMovA Is Nothing Then
                            If Not ultimoMovR Is Nothing Then
                                ultimoMovA = ultimoMovR
                            ElseIf Not ultimoMovM Is Nothing Then
                                ultimoMovA = ultimoMovM
                            End If
                        End If


                        If ultimoMovM Is Nothing Then
                            ultimoMovM = ultimoMovA
                        End If
                        If ultimoMovR Is Nothing Then
                            ultimoMovR = ultimoMovA
                        End If

                        If Not ultimoMovA Is Nothing And Not ultimoMovR Is Nothing And Not ultimoMovM Is Nothing Then
                            ' The newest of the three moves is taken as the one in force. Ties go
                            ' to "M" first, then "R", then "A".
                            If ultimoMovM("fecha_movimiento") >= ultimoMovR("fecha_movimiento") AndAlso ultimoMovM("fecha_movimiento") >= ultimoMovA("fecha_movimiento") Then
                                movimientoVigente = ultimoMovM
                            ElseIf ultimoMovR("fecha_movimiento") >= ultimoMovM("fecha_movimiento") AndAlso ultimoMovR("fecha_movimiento") >= ultimoMovA("fecha_movimiento") Then
                                movimientoVigente = ultimoMovR
                            ElseIf ultimoMovA("fecha_movimiento") >= ultimoMovM("fecha_movimiento") AndAlso ultimoMovA("fecha_movimiento") >= ultimoMovR("fecha_movimiento") Then
                                movimientoVigente = ultimoMovA
                            End If
                        End If

                        _salario_anterior = movimientoVigente("salario_diario")
                        _integrado_anterior = movimientoVigente("salario_integrado")
                        _variable_anterior = movimientoVigente("salario_variable")

                        ' A difference in either the integrated or the daily salary counts as a
                        ' change. The variable salary is not compared.
                        If .SueldoIntegrado <> _integrado_anterior Or .SueldoDiario <> _salario_anterior Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.MovimientoEnPeriodoActual: " & ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' Loads the worker's daily, integrated, seventh-day and average salaries from the row
    ''' GetVigenciasSueldoDiario returns for the company and payroll type. It returns True when a
    ''' row exists.
    ''' </summary>
    Public Function MovimientoEnPeriodoActualVigenciasSueldoDiario(ByVal mTRABAJADOR As CLS_TRABAJADORc, TipoNomina As String) As Boolean
        Try
            With mTRABAJADOR
                ' Only three of the values are reset before the lookup. The two average fields
                ' keep their old values when no row is found.
                _vig_sueldo_diario = 0
                _vig_sueldo_integrado = 0
                _vig_septimo_dia = 0
                Dim Row_svig As DataRow
                Row_svig = .GetVigenciasSueldoDiario(.ClaveCompania.Trim, TipoNomina.Trim)

                If Not Row_svig Is Nothing Then
                    _vig_sueldo_diario = CDbl(Row_svig("SUELDO_D"))
                    _vig_sueldo_integrado = CDbl(Row_svig("SUELDO_I"))
                    _vig_septimo_dia = CDbl(Row_svig("SEP_DIA"))
                    _vig_sueldo_diario_Prom = CDbl(Row_svig("SD_PROM"))
                    _vig_sueldo_integrado_Prom = CDbl(Row_svig("SI_PROM"))
                    Return True
                Else
                    Return False
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.MovimientoEnPeriodoActualVigenciasSueldoDiario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the 'categoria' of the first row from sp_GRL_GetTrabajadorPuestoCategoria_ for a
    ''' job, company and department. No rows give "", and a NULL category gives a single space;
    ''' neither equals "C" or "S", so no category adjustment applies in the day calculations.
    ''' </summary>
    Public Shared Function LoadCategoriaPuesto(Puesto As String, Empresa As String, Depto As String) As String
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            Dim Categoria As String = ""

            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetTrabajadorPuestoCategoria_"
            cmd.Parameters.Add("@CLAVE_PUESTO", Puesto.Trim)
            cmd.Parameters.Add("@CLAVE_EMPRESA", Empresa.Trim)
            cmd.Parameters.Add("@CLAVE_DEPTO", Depto.Trim)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                Dim dr As DataRow
                dr = dt.Rows(0)
                Categoria = IIf(Not IsDBNull(dr("categoria")), dr("categoria"), " ")
            End If

            Return Categoria

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORC LoadCategoriaPuesto : " & ex.Message)
        Finally
            cn.Close()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cmd IsNot Nothing Then cmd.Dispose()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the seniority rows for one worker. The callers filter them again by key and read
    ''' ANTIGUEDAD, D_AGUINALDO, D_VACACIONES and D_PORVAC from the first match.
    ''' </summary>
    Public Shared Function LoadAntiguedadTrabajador(Trabajador As String) As DataTable
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetTrabajadorPuestoAntiguedad_"
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", Trabajador.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORC LoadAntiguedadTrabajador : " & ex.Message)
        Finally
            cn.Close()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cmd IsNot Nothing Then cmd.Dispose()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Turns a period length into payable days. Callers pass: Dp as the period days, Fm as
    ''' IsMesFin, Da and Di as absences and incapacities, Cp as the category, Pc as PagoConfianza,
    ''' Ps as PagoSindical, and Cat as the period category. A worker whose type appears in
    ''' Tipostrabajador gets DAplica days instead of the category rules. Absences and incapacities
    ''' are subtracted only when PagoVigencia is "SI", and the result is floored at 0.
    ''' </summary>
    Public Shared Function CalcDiasTrabajados(ByVal Dp As Integer, ByVal Fm As Boolean, ByVal Da As Integer, ByVal Di As Integer, ByVal Cp As String, ByVal Pc As Boolean, ByVal DAplica As Integer, ByVal Tipostrabajador As String, ByVal TipoFactor As String, ByVal PagoVigencia As String, ByVal InicioPeriodo As Date, ByVal Ps As Boolean, ByVal Cat As String) As Integer
        Try
            Dim dias_trabajados As Integer = Dp
            ' InStr checks whether the trimmed TipoFactor appears anywhere inside the
            ' Tipostrabajador text, so Tipostrabajador can list several types in one string.
            If InStr(Tipostrabajador, TipoFactor.Trim) = 0 Then

                If Cp = "C" Then
                    ' Category "C": a 16-day IsMesFin period with PagoConfianza, in any category
                    ' starting with "Q", pays 15. For example, 16 days with 2 absences and 1
                    ' incapacity under "SI" gives 15 - 3 = 12.
                    If Fm And dias_trabajados = 16 And Pc And Mid(Cat.Trim, 1, 1) = "Q" Then
                        dias_trabajados = 15
                    End If
                    ' A February IsMesFin period of 13 or 14 days is raised to 15 under the same
                    ' conditions.
                    If Fm And InicioPeriodo.Month = 2 And (dias_trabajados = 13 Or dias_trabajados = 14) And Pc And Mid(Cat.Trim, 1, 1) = "Q" Then
                        dias_trabajados = 15
                    End If
                ElseIf Cp = "S" Then
                    '---Compañía no paga segunda quincena
                    If Fm And dias_trabajados = 16 And Not Ps And Mid(Cat.Trim, 1, 1) = "Q" Then
                        ' Category "S": without PagoSindical, a 16-day IsMesFin period starting
                        ' with "Q" pays 15. Otherwise the period days are kept.
                        dias_trabajados = dias_trabajados - 1
                    Else
                        dias_trabajados = Dp
                    End If
                End If
            Else
                dias_trabajados = DAplica
            End If

            ' Absences and incapacities reduce the count only when PagoVigencia is "SI"; with any
            ' other value they are ignored.
            If PagoVigencia = "SI" Then
                dias_trabajados = dias_trabajados - (Da + Di)
            End If

            If dias_trabajados < 0 Then
                dias_trabajados = 0
            End If

            Return dias_trabajados

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc CalcDiasTrabajados : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adjusts a partial-period day count (Dp) after a move. Status is "A" or "R" for alta or
    ''' reingreso, "S", or "" as the callers pass it, and DiasP is the period length. The If/ElseIf
    ''' chains apply only the first matching rule; the branches with empty bodies exist to stop the
    ''' chain and keep the count. A worker whose type is in Tipostrabajador gets DAplica for
    ''' quincenal periods only. PagoVigencia "SI" then subtracts absences and incapacities, and the
    ''' result is floored at 0.
    ''' </summary>
    Public Shared Function CalcDiasUltimoMovimiento(ByVal Dp As Integer, ByVal Fm As Boolean, ByVal Da As Integer, ByVal Di As Integer, ByVal Cp As String, ByVal Pc As Boolean, ByVal DAplica As Integer, ByVal Tipostrabajador As String, ByVal TipoFactor As String, ByVal PagoVigencia As String, ByVal Status As String, ByVal DiasP As Integer, ByVal Cat As String, ByVal InicioPeriodo As Date, ByVal Ps As Boolean, ByVal Bisiesto As Boolean) As Integer
        Try
            Dim dias_trabajados As Integer = Dp
            If InStr(Tipostrabajador, TipoFactor.Trim) = 0 Then

                If Cp.ToUpper.Trim = "C" Then
                    'y el mes de febrero tenga 13 o 14 dias trabajados, entonces se le pone 15 para que le page los dos dias de febrero.
                    If Fm And InicioPeriodo.Month = 2 And (dias_trabajados = 13 Or dias_trabajados = 14) And Pc And Cat = "QUINCENAL" Then
                        ' Category "C", February, IsMesFin, PagoConfianza and QUINCENAL: 13 or 14
                        ' days become 15. Without PagoConfianza in a Bisiesto year, a count under
                        ' 15 gains one day instead.
                        dias_trabajados = 15
                    ElseIf Fm And InicioPeriodo.Month = 2 And dias_trabajados < 15 And Not Pc And Cat = "QUINCENAL" And Bisiesto Then
                        'Aqui en los años bisiestos que febrero lleve el 29 de febrero
                        dias_trabajados += 1
                    ElseIf Fm And Pc And Status = "" And Cat = "QUINCENAL" Then
                        ' For status "" (a baja starting at the period start), a 16-day period
                        ' loses a day and any other length gains one. For example, 12 becomes 11
                        ' when DiasP is 16, and 13 when it is 15.
                        If DiasP = 16 Then
                            dias_trabajados = dias_trabajados - 1
                        Else
                            dias_trabajados = dias_trabajados + 1
                        End If
                    ElseIf Pc And dias_trabajados >= 30 And Cat = "MENSUAL" Then
                        ' Monthly periods with PagoConfianza are capped at 30 days, so 31 becomes
                        ' 30.
                        dias_trabajados = 30
                    ElseIf Not Fm And Pc And Status = "S" And Cat = "QUINCENAL" Then
                        ' For a period that is not IsMesFin, status "S" gains a day, and "A"/"R"
                        ' gain one only while below 15. For example, 10 becomes 11.
                        dias_trabajados += 1
                    ElseIf Not Fm And Pc And (Status = "A" Or Status = "R") And Cat = "QUINCENAL" And dias_trabajados < 15 Then
                        dias_trabajados += 1
                    ElseIf Not Fm And Not Pc And (Status = "A" Or Status = "R") And Cat = "QUINCENAL" And dias_trabajados < 15 Then
                    ElseIf Fm And Not Pc And (Status = "S" Or Status = "A" Or Status = "R") And Cat = "QUINCENAL" Then
                    ElseIf Fm And Pc And (Status = "S" Or Status = "A" Or Status = "R") And dias_trabajados < 15 And Cat = "QUINCENAL" Then
                    ElseIf Fm And Pc And (Status = "R" Or Status = "A") And dias_trabajados > 15 And Cat = "QUINCENAL" Then
                        ' The empty branches just above keep the count unchanged. This rule only
                        ' removes a day from an "A"/"R" count above 15 in an IsMesFin period with
                        ' PagoConfianza, so 16 becomes 15.
                        dias_trabajados -= 1
                    End If

                    ' A catorcenal "A"/"R" with a positive count gains one day. The two tests
                    ' cover PagoVigencia "SI" and "NO", so other values of PagoVigencia get no
                    ' extra day.
                    If dias_trabajados > 0 And (Status = "R" Or Status = "A") And Cat = "CATORCENAL" And PagoVigencia.Trim = "SI" Then
                        dias_trabajados += 1
                    End If
                    If dias_trabajados > 0 And (Status = "R" Or Status = "A") And Cat = "CATORCENAL" And PagoVigencia.Trim = "NO" Then
                        dias_trabajados += 1
                    End If

                ElseIf Cp.ToUpper = "S" Then
                    ' Category "S" restarts from Dp before its own rules.
                    dias_trabajados = Dp

                    If Fm And Not Ps And DiasP = 16 And Cat = "QUINCENAL" Then
                        ' For an IsMesFin 16-day quincena without PagoSindical, one day is dropped
                        ' whatever the status, so 16 becomes 15.
                        dias_trabajados = dias_trabajados - 1
                    ElseIf Fm And Not Ps And DiasP = 16 And (Status = "A" Or Status = "R") And dias_trabajados < DiasP And Cat = "QUINCENAL" Then
                        dias_trabajados = dias_trabajados + 0
                    ElseIf Fm And Not Ps And DiasP = 15 And (Status = "A" Or Status = "R") And dias_trabajados < DiasP And Cat = "QUINCENAL" Then
                        ' For a 15-day IsMesFin quincena, an "A"/"R" count below 15 gains a day,
                        ' whether or not PagoSindical applies. For example, 8 becomes 9.
                        dias_trabajados = dias_trabajados + 1
                    ElseIf Fm And Ps And DiasP = 16 And (Status = "A" Or Status = "R") And dias_trabajados < DiasP And Cat = "QUINCENAL" Then
                        'No hace nada
                    ElseIf Fm And Ps And DiasP = 15 And (Status = "A" Or Status = "R") And dias_trabajados < DiasP And Cat = "QUINCENAL" Then
                        dias_trabajados += 1
                    ElseIf Fm And DiasP = 16 And dias_trabajados < DiasP And Cat = "QUINCENAL" Then
                        ' In a 16-day IsMesFin period, a count below 16 gains one day when the
                        ' earlier 16-day rules did not match.
                        dias_trabajados = dias_trabajados + 1
                    ElseIf Not Fm And (Status = "" Or Status = "A" Or Status = "R") And Cat = "QUINCENAL" Then
                    ElseIf Not Fm And Status = "S" And Cat = "QUINCENAL" Then
                        ' Status "S" gains one day both inside and outside IsMesFin periods.
                        ' Outside IsMesFin, statuses "", "A" and "R" keep their count.
                        dias_trabajados = dias_trabajados + 1
                    ElseIf Fm And Status = "S" And Cat = "QUINCENAL" Then
                        dias_trabajados += 1
                    ElseIf Fm And Status = "R" And dias_trabajados < DiasP And Cat = "QUINCENAL" Then
                        ' An IsMesFin "R" below the period length gains a day. An "R" equal to the
                        ' period length loses one, so 15 of 15 becomes 14.
                        dias_trabajados += 1
                    ElseIf Fm And Status = "R" And dias_trabajados = DiasP And Cat = "QUINCENAL" Then
                        dias_trabajados = dias_trabajados - 1
                    End If

                End If
            Else
                ' For listed worker types, only quincenal periods switch to DAplica. Other
                ' categories keep Dp before the PagoVigencia step.
                If Cat = "QUINCENAL" Then
                    dias_trabajados = DAplica
                End If
            End If

            ' This is the only place absences and incapacities are subtracted, so callers that
            ' already netted them get them removed twice. For example, 10 - (1 + 2) = 7.
            If PagoVigencia = "SI" Then
                dias_trabajados = dias_trabajados - (Da + Di)
            End If

            If dias_trabajados < 0 Then
                dias_trabajados = 0
            End If

            Return dias_trabajados

        Catch ex As Exception
            MessageBox.Show("CalcDiasUltimoMovimiento : " & ex.Message)
        End Try
    End Function
#End Region

End Class
End Namespace
