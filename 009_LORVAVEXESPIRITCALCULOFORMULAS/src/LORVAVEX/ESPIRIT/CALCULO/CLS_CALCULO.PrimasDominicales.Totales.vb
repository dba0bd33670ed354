' Runs payroll calculation steps on SQL Server, nearly all through stored procedures, and computes
' one Infonavit bimonthly adjustment in memory. Each database method follows the same path: it
' opens its own connection from the gCONFIG BOOK or SIST connection string, builds a
' stored-procedure command with a 30000-second timeout, adds its parameters, then executes it or
' fills a DataTable, and finally closes and disposes everything. The methods share no state with
' each other. They do read globals: gCONFIG, gUSUARIO, MOD_GLOBAL.g_PERIODO_ACTUAL, gPARAMS02 and
' the MOD_TABLAS tables. Errors are shown in a message box and never rethrown, so callers receive
' default results instead of exceptions. Any required order of steps is left to the callers and
' the procedures; nothing here enforces one.
Option Strict Off
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.SqlClient
Imports System.data

Namespace Global.LORVAVEX.ESPIRIT.CALCULO

    Partial Public Class CLS_CALCULO

        Public Shared Function CalculoPrimasDominicales_(ByVal Periodo As CLS_PERIODO) As Integer

#Region "DECLARACION DE VARIABLES"

            ' These locals start as Nothing, which is why the Finally block uses ?. to skip them.
            ' If Open throws, cn_pg exists but Comm_Execute was never created.
            Dim cn_pg As SqlClient.SqlConnection
            Dim Comm_Execute As SqlClient.SqlCommand

#End Region

            Try

                ' Every call opens a fresh connection from the BOOK connection string and closes
                ' it before returning.
                cn_pg = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_BOOK)
                cn_pg.Open()

                Comm_Execute = New SqlClient.SqlCommand
                Comm_Execute.Connection = cn_pg
                ' CommandTimeout is in seconds, so 30000 lets the procedure run for about eight
                ' hours and twenty minutes before the client gives up.
                Comm_Execute.CommandTimeout = 30000
                Comm_Execute.CommandType = CommandType.StoredProcedure
                Comm_Execute.CommandText = "sp_CAL_CalculaPrimasDominicales_"


                Dim FechaIni As SqlClient.SqlParameter
                FechaIni = New SqlClient.SqlParameter("@fecha_i", Periodo.FechaCorteInicial)

                Dim FechaFin As SqlClient.SqlParameter
                FechaFin = New SqlClient.SqlParameter("@fecha_f", Periodo.FechaCorteFinal)

                Comm_Execute.Parameters.Add(FechaIni)
                Comm_Execute.Parameters.Add(FechaFin)

                ' ExecuteNonQuery discards any rows, so the procedure's only effect is what it
                ' writes in the database.
                Comm_Execute.ExecuteNonQuery()

            Catch ex As Exception
                ' The exception is shown and swallowed, so the caller cannot tell a failed run
                ' from a successful one.
                MessageBox.Show("CalculoPrimasDominicales_ : " & ex.Message)
            Finally
                ' The connection is closed first, then the command and connection are disposed;
                ' each ?. skips an object that was never created.
                cn_pg?.Close()
                Comm_Execute?.Dispose()
                cn_pg?.Dispose()
            End Try

        End Function

        ''' <summary>
        ''' Sends the payroll type instead of dates. With no As clause and Option Strict Off, the
        ''' function returns Object, and because it has no Return the result is Nothing.
        ''' </summary>
        Public Shared Function CalculoPrimasDominicales2_(ByVal Tiponomina As String)

#Region "DECLARACION DE VARIABLES"

            Dim cn_pg As SqlClient.SqlConnection
            Dim Comm_Execute As SqlClient.SqlCommand

#End Region

            Try

                cn_pg = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_BOOK)
                cn_pg.Open()

                Comm_Execute = New SqlClient.SqlCommand
                Comm_Execute.Connection = cn_pg
                Comm_Execute.CommandTimeout = 30000
                Comm_Execute.CommandType = CommandType.StoredProcedure
                Comm_Execute.CommandText = "sp_CAL_CalculaPrimasDominicales_"

                ' Add(name, value) infers the SQL type from the .NET value, so a String becomes an
                ' NVarChar parameter. Tiponomina is sent untrimmed here.
                Comm_Execute.Parameters.Add("@Tiponomina", Tiponomina)

                Comm_Execute.ExecuteNonQuery()

            Catch ex As Exception
                MessageBox.Show("CalculoPrimasDominicales2_ : " & ex.Message)
            Finally
                cn_pg?.Close()
                Comm_Execute?.Dispose()
                cn_pg?.Dispose()
            End Try

        End Function

        ''' <summary>
        ''' Same pattern, but it adds the user and company key alongside the payroll type, all three
        ''' trimmed. The result is Nothing.
        ''' </summary>
        Public Shared Function CalculoPrimasDominicales3_(ByVal Tiponomina As String, ByVal Usuario As String, ByVal CveEmpresa As String)

            Dim cn_pg As SqlClient.SqlConnection
            Dim Comm_Execute As SqlClient.SqlCommand

            Try
                cn_pg = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_BOOK)
                cn_pg.Open()


                Comm_Execute = New SqlClient.SqlCommand
                Comm_Execute.Connection = cn_pg
                Comm_Execute.CommandTimeout = 30000
                Comm_Execute.CommandType = CommandType.StoredProcedure
                Comm_Execute.CommandText = "sp_CAL_CalculaPrimasDominicales_Pfl_"

                ' Trim throws on Nothing, and the resulting NullReferenceException is caught and
                ' reported like a database error. Trimming also keeps leading and trailing spaces
                ' from reaching the procedure.
                Comm_Execute.Parameters.Add("@Tiponomina", Tiponomina.Trim)
                Comm_Execute.Parameters.Add("@USUARIO", Usuario.Trim)
                Comm_Execute.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

                Comm_Execute.ExecuteNonQuery()

            Catch ex As Exception
                MessageBox.Show("CalculoPrimasDominicales3_ : " & ex.Message)
            Finally
                cn_pg?.Close()
                Comm_Execute?.Dispose()
                cn_pg?.Dispose()
            End Try

        End Function

        ''' <summary>
        ''' Works for a single worker key, sent untrimmed. Like the period variant, it never returns
        ''' a value, so the result is 0.
        ''' </summary>
        Public Shared Function CalculoPrimasDominicalesIndividual_(ByVal ClaveTrabajador As String) As Integer

#Region "DECLARACION DE VARIABLES"

            Dim cn_pg As SqlClient.SqlConnection
            Dim Comm_Execute As SqlClient.SqlCommand

#End Region

            Try

                cn_pg = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_BOOK)
                cn_pg.Open()

                Comm_Execute = New SqlClient.SqlCommand
                Comm_Execute.Connection = cn_pg
                Comm_Execute.CommandTimeout = 30000
                Comm_Execute.CommandType = CommandType.StoredProcedure
                Comm_Execute.CommandText = "sp_CAL_CalculaPrimasDominicalesIndividual_"

                Comm_Execute.Parameters.Add("@CLAVE_TRAB", ClaveTrabajador)


                Comm_Execute.ExecuteNonQuery()

            Catch ex As Exception
                MessageBox.Show("CalculoPrimasDominicales_ : " & ex.Message)
            Finally
                cn_pg?.Close()
                Comm_Execute?.Dispose()
                cn_pg?.Dispose()
            End Try

        End Function

        ''' <summary>
        ''' Takes no arguments, so the procedure alone decides what it resets. It uses the SIST
        ''' connection string, unlike the calculation calls above, and returns Nothing.
        ''' </summary>
        Public Shared Function InicializaPrimasDominicalesNomina_()

#Region "DECLARACION DE VARIABLES"

            Dim cn_pg As SqlClient.SqlConnection
            Dim Comm_Execute As SqlClient.SqlCommand

#End Region

            Try

                cn_pg = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn_pg.Open()

                Comm_Execute = New SqlClient.SqlCommand
                Comm_Execute.Connection = cn_pg
                Comm_Execute.CommandTimeout = 30000
                Comm_Execute.CommandType = CommandType.StoredProcedure
                Comm_Execute.CommandText = "sp_CLS_CALCULO_InicializaPrimaDominicalNominaGeneral_"

                Comm_Execute.ExecuteNonQuery()

            Catch ex As Exception
                MessageBox.Show("CLS_CALCULO.InicializaPrimasDominicalesNomina_ : " & ex.Message)
            Finally
                cn_pg?.Close()
                Comm_Execute?.Dispose()
                cn_pg?.Dispose()
            End Try


        End Function

        ''' <summary>
        ''' The three filters and TipoNomina go untrimmed, while user, company and the change-only
        ''' flag are trimmed. As a Sub, it reports failure only through the message box.
        ''' </summary>
        Public Shared Sub InicializaTotalesNominaGeneral(ByVal FiltroEmpresa As String, ByVal FiltroSucursal As String, ByVal FiltroNomina As String, ByVal TipoNomina As String, ByVal Usuario As String, ByVal CveEmpresa As String, ByVal SoloCambios As String)

            Dim cn_pg As SqlClient.SqlConnection
            Dim Comm_Execute As SqlClient.SqlCommand

            Try
                cn_pg = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn_pg.Open()


                Comm_Execute = New SqlClient.SqlCommand
                Comm_Execute.Connection = cn_pg
                Comm_Execute.CommandTimeout = 30000
                Comm_Execute.CommandType = CommandType.StoredProcedure
                Comm_Execute.CommandText = "sp_CLS_CALCULO_InicializaTotalesNominaGeneral_Pfl_"

                Comm_Execute.Parameters.Add("@FiltroEmpresa", FiltroEmpresa)
                Comm_Execute.Parameters.Add("@FiltroSucursal", FiltroSucursal)
                Comm_Execute.Parameters.Add("@FiltroNomina", FiltroNomina)
                Comm_Execute.Parameters.Add("@TipoNomina", TipoNomina)
                Comm_Execute.Parameters.Add("@USUARIO", Usuario.Trim)
                Comm_Execute.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
                Comm_Execute.Parameters.Add("@SOLOCAMBIOS", SoloCambios.Trim)

                Comm_Execute.ExecuteNonQuery()

            Catch ex As Exception
                MessageBox.Show("CLS_CALCULO.InicializaTotalesNominaGeneral : " & ex.Message)
            Finally
                cn_pg?.Close()
                Comm_Execute?.Dispose()
                cn_pg?.Dispose()
            End Try

        End Sub

        Public Shared Sub InicializaTotalesNominaIndividual(ByVal ClaveTrabajador As String, ByVal ClaveEmpresa As String)

            Dim cn_pg As SqlClient.SqlConnection
            Dim Comm_Execute As SqlClient.SqlCommand

            Try
                cn_pg = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn_pg.Open()


                Comm_Execute = New SqlClient.SqlCommand
                Comm_Execute.Connection = cn_pg
                Comm_Execute.CommandTimeout = 30000
                Comm_Execute.CommandType = CommandType.StoredProcedure
                Comm_Execute.CommandText = "sp_CLS_CALCULO_InicializaTotalesNominaIndividual_"

                Comm_Execute.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
                ' The period key comes from the global current period, not from an argument, so
                ' MOD_GLOBAL.g_PERIODO_ACTUAL must be set before this call. If it is Nothing, Trim
                ' fails and the error appears in the message box.
                Comm_Execute.Parameters.Add("@CLAVE_PERIODO", MOD_GLOBAL.g_PERIODO_ACTUAL.Trim)
                Comm_Execute.Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)


                Comm_Execute.ExecuteNonQuery()

            Catch ex As Exception
                MessageBox.Show("CLS_CALCULO.InicializaTotalesNominaIndividual : " & ex.Message)
            Finally
                cn_pg?.Close()
                Comm_Execute?.Dispose()
                cn_pg?.Dispose()
            End Try

        End Sub

        ''' <summary>
        ''' This is the only method in the file that reports an outcome. It returns True after the
        ''' procedure runs and False after an error has been shown, so callers chaining closing
        ''' steps can stop on False.
        ''' </summary>
        Public Shared Function ExecutaRespaldoTablasNomina_(ByVal TipoNomina As String, ByVal CveEmpresa As String) As Boolean

#Region "DECLARACION DE VARIABLES"

            Dim cn_pg As SqlClient.SqlConnection
            Dim Comm_Execute As SqlClient.SqlCommand

#End Region

            Try

                cn_pg = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_BOOK)
                cn_pg.Open()

                Comm_Execute = New SqlClient.SqlCommand
                Comm_Execute.Connection = cn_pg
                Comm_Execute.CommandTimeout = 30000
                Comm_Execute.CommandType = CommandType.StoredProcedure
                Comm_Execute.CommandText = "sp_PRO_CierrePaso1RespaldosPeriodo_"

                Comm_Execute.Parameters.Add("@CLAVE_NOMINA", TipoNomina.Trim)
                ' The user sent to the procedure is the global user's initials, not an argument of
                ' this method.
                Comm_Execute.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
                Comm_Execute.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

                Comm_Execute.ExecuteNonQuery()
                ' A Return inside Try still runs Finally before control leaves, so the connection
                ' is closed on both the True and the False path.
                Return True

            Catch ex As Exception
                MessageBox.Show("ExecutaRespaldoTablasNomina_ : " & ex.Message)
                Return False
            Finally

                cn_pg?.Close()
                Comm_Execute?.Dispose()
                cn_pg?.Dispose()
            End Try

        End Function

        ''' <summary>
        ''' Returns 0 on both success and failure, so the result carries no status; only the message
        ''' box reveals an error.
        ''' </summary>
        Public Shared Function CreaResumenGeneralByPeriodo(ByVal CveEmpresa As String, ByVal TipoNomina As String) As Integer

#Region "DECLARACION DE VARIABLES"

            Dim cn_pg As SqlClient.SqlConnection
            Dim Comm_Execute As SqlClient.SqlCommand

#End Region

            Try

                cn_pg = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_BOOK)
                cn_pg.Open()

                Comm_Execute = New SqlClient.SqlCommand
                Comm_Execute.Connection = cn_pg
                Comm_Execute.CommandTimeout = 30000
                Comm_Execute.CommandType = CommandType.StoredProcedure
                Comm_Execute.CommandText = "sp_CAL_CreaResumenGeneralByPeriodo_"

                Comm_Execute.Parameters.Add("@cveemp", CveEmpresa.Trim)
                Comm_Execute.Parameters.Add("@cvenom", TipoNomina.Trim)

                Comm_Execute.ExecuteNonQuery()
                Return 0


            Catch ex As Exception
                MessageBox.Show("CreaResumenGeneralByPeriodo : " & ex.Message)
                Return 0
            Finally

                cn_pg?.Close()
                Comm_Execute?.Dispose()
                cn_pg?.Dispose()
            End Try

        End Function

        ''' <summary>
        ''' Fills a DataTable with the procedure's result set. On error the Catch has no Return, so
        ''' the function yields Nothing, and callers must check for that before reading rows.
        ''' </summary>
        Public Shared Function CalculoCuartosExtras(ByVal CveEmpresa As String, ByVal CveTrabajador As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal Costo As Double, ByVal Formulario As String) As DataTable
            Dim dtResultado As New DataTable

#Region "DECLARACION DE VARIABLES"

            Dim cn_pg As SqlClient.SqlConnection
            Dim Comm_Execute As SqlClient.SqlCommand

#End Region

            Try

                cn_pg = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_BOOK)
                cn_pg.Open()

                Comm_Execute = New SqlClient.SqlCommand
                Comm_Execute.Connection = cn_pg
                Comm_Execute.CommandTimeout = 30000
                Comm_Execute.CommandType = CommandType.StoredProcedure
                Comm_Execute.CommandText = "sp_CAL_CalculaCuartosExtras_"

                Comm_Execute.Parameters.Add("@CVEEMP", CveEmpresa.Trim)
                Comm_Execute.Parameters.Add("@CVETRA", CveTrabajador.Trim)
                ' The dates and the Double cost are added as typed values, so they reach the
                ' procedure as date and float parameters without any text conversion.
                Comm_Execute.Parameters.Add("@FECINI", FechaInicio)
                Comm_Execute.Parameters.Add("@FECFIN", FechaFin)
                Comm_Execute.Parameters.Add("@COSTO", Costo)
                Comm_Execute.Parameters.Add("@FORMULARIO", Formulario.Trim)

                ' Fill uses the connection that is already open and leaves it open; the Finally
                ' block closes it.
                Dim da As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(Comm_Execute)
                da.Fill(dtResultado)

                Return dtResultado

            Catch ex As Exception
                MessageBox.Show("CalculoCuartosExtras : " & ex.Message)
            Finally
                cn_pg?.Close()
                Comm_Execute?.Dispose()
                cn_pg?.Dispose()
            End Try

        End Function

        ''' <summary>
        ''' Follows the same pattern as CalculoCuartosExtras: the amount and operation code go in,
        ''' the procedure's result set comes back, and Nothing is returned on error. Operacion is
        ''' sent untrimmed.
        ''' </summary>
        Public Shared Function AfectaRemanenteExtras(ByVal CveEmpresa As String, ByVal CveTrabajador As String, ByVal Importe As Double, ByVal Operacion As String) As DataTable
            Dim dtResultado As New DataTable

#Region "DECLARACION DE VARIABLES"

            Dim cn_pg As SqlClient.SqlConnection
            Dim Comm_Execute As SqlClient.SqlCommand

#End Region

            Try

                cn_pg = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_BOOK)
                cn_pg.Open()

                Comm_Execute = New SqlClient.SqlCommand
                Comm_Execute.Connection = cn_pg
                Comm_Execute.CommandTimeout = 30000
                Comm_Execute.CommandType = CommandType.StoredProcedure
                Comm_Execute.CommandText = "sp_CAL_AfectaRemanenteExtras_"

                Comm_Execute.Parameters.Add("@CVEEMP", CveEmpresa.Trim)
                Comm_Execute.Parameters.Add("@CVETRA", CveTrabajador.Trim)
                Comm_Execute.Parameters.Add("@IMPORTE", Importe)
                Comm_Execute.Parameters.Add("@OPERACION", Operacion)

                Dim da As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(Comm_Execute)
                da.Fill(dtResultado)

                Return dtResultado

            Catch ex As Exception
                MessageBox.Show("AfectaRemanenteExtras : " & ex.Message)
            Finally
                cn_pg?.Close()
                Comm_Execute?.Dispose()
                cn_pg?.Dispose()
            End Try

        End Function

        ''' <summary>
        ''' Computes what to withhold this period so that the bimester's total matches a bimonthly
        ''' amount derived from the worker's credit. The result equals fValor minus the bimonthly
        ''' accumulation of concept "56". Example: RetensionPeriodo 300, accumulated 5000 and fValor
        ''' 6100 give Acumulado 5300 and a result of 300 + (6100 - 5300) = 1100.
        ''' </summary>
        Public Shared Function CalculaAjusteInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal RetensionPeriodo As Double, ByVal AplicaUma As String) As Double

            Dim lvTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim lvPeriodo As CLS_PERIODO = mPERIODO
            Dim lvAnuales As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim drInfonavitAjuste() As DataRow
            Dim Valor As Double
            ' The value "SI" selects the daily UMA from gPARAMS02; any other value selects the
            ' minimum wage. IIf evaluates both arguments, which only reads two properties here.
            Dim ValSalMinAumentado As Double = IIf(AplicaUma.Trim = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' fValor stays 0 unless one of the credit-type branches below assigns it.
            Dim fValor As Double
            Dim Acumulado As Double

            ' The annual concepts collection must contain item "56". The current period's
            ' retention is added so it counts as already applied.
            Acumulado = lvAnuales.Item("56").AcumuladoBimestral + RetensionPeriodo

            ' The literal date strings below are written day first and converted with CDate.
            Dim FecIniBim As Date
            Dim FecFinBim As Date
            If lvPeriodo.Bimestre = 1 Then
                FecIniBim = CDate("01/01/" + lvPeriodo.Ejercicio.ToString)
                ' Building 1 March and subtracting one day gives the last day of February in any
                ' year: 29/02/2024 for 2024 and 28/02/2023 for 2023.
                FecFinBim = CDate("01/03/" + lvPeriodo.Ejercicio.ToString).AddDays(-1)
            ElseIf lvPeriodo.Bimestre = 2 Then
                FecIniBim = CDate("01/03/" + lvPeriodo.Ejercicio.ToString)
                FecFinBim = CDate("30/04/" + lvPeriodo.Ejercicio.ToString)
            ElseIf lvPeriodo.Bimestre = 3 Then
                FecIniBim = CDate("01/05/" + lvPeriodo.Ejercicio.ToString)
                FecFinBim = CDate("30/06/" + lvPeriodo.Ejercicio.ToString)
            ElseIf lvPeriodo.Bimestre = 4 Then
                FecIniBim = CDate("01/07/" + lvPeriodo.Ejercicio.ToString)
                FecFinBim = CDate("31/08/" + lvPeriodo.Ejercicio.ToString)
            ElseIf lvPeriodo.Bimestre = 5 Then
                FecIniBim = CDate("01/09/" + lvPeriodo.Ejercicio.ToString)
                FecFinBim = CDate("31/10/" + lvPeriodo.Ejercicio.ToString)
            ElseIf lvPeriodo.Bimestre = 6 Then
                FecIniBim = CDate("01/11/" + lvPeriodo.Ejercicio.ToString)
                FecFinBim = CDate("31/12/" + lvPeriodo.Ejercicio.ToString)
            End If

            ' For a Bimestre outside 1 to 6, both dates keep the default Date value. Absences are
            ' then fetched for this worker between the two dates.
            Dim dtAuse As DataTable = MOD_TABLAS.GetAusentismosByTrabajador(lvTrabajador.Clave.Trim, FecIniBim, FecFinBim)
            ' Each returned absence row counts as one lost day. With Dias_Bim 61 and 3 rows,
            ' DiasBimestralActivos is 58.
            Dim DiasIncapacidad As Integer = dtAuse.Rows.Count
            Dim DiasBimestralActivos As Integer = lvPeriodo.Dias_Bim - DiasIncapacidad

            ' Types 1 and 4 scale salary by a percentage, type 2 prorates a monthly amount, and
            ' type 3 multiplies the wage base. Any other type leaves fValor at 0, so the result is
            ' minus the bimonthly accumulation.
            If lvTrabajador.TipoCredito = 1 Or lvTrabajador.TipoCredito = 2 Or lvTrabajador.TipoCredito = 3 Or lvTrabajador.TipoCredito = 4 Then
                If lvTrabajador.TipoCredito = 1 Or lvTrabajador.TipoCredito = 4 Then

                    ' Only credits granted on or before 30 January 1998 consult the discount
                    ' table; later ones use ValorCredito as the percentage directly.
                    If lvTrabajador.FechaOtorgamiento <= CDate("30/1/1998") Then
                        ' Expresses salary as a multiple of the wage base. An integrated salary of
                        ' 500 over a base of 100 gives 5, which selects the row where
                        ' Rango_inferior < 5 and Rango_superior >= 5.
                        Dim CalculoAjuste As Double = lvTrabajador.SueldoIntegrado / ValSalMinAumentado
                        drInfonavitAjuste = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & CStr(CalculoAjuste) & " AND Rango_superior >= " & CStr(CalculoAjuste))
                        ' When no row matches, Valor keeps its initial 0, so fValor becomes 0.
                        If drInfonavitAjuste.Length > 0 Then
                            ' Credit values 20, 25 and 30 read the same-named percentage column of
                            ' the first matched row; any other value is used as the percentage
                            ' itself.
                            If lvTrabajador.ValorCredito = 20 Then
                                Valor = CType(drInfonavitAjuste(0)("20%"), Double)
                            ElseIf lvTrabajador.ValorCredito = 25 Then
                                Valor = CType(drInfonavitAjuste(0)("25%"), Double)
                            ElseIf lvTrabajador.ValorCredito = 30 Then
                                Valor = CType(drInfonavitAjuste(0)("30%"), Double)
                            Else
                                Valor = lvTrabajador.ValorCredito
                            End If
                        End If
                    Else
                        Valor = lvTrabajador.ValorCredito
                    End If

                    ' Example: salary 500, 58 active days and Valor 20 give 500 * 58 * 0.20 =
                    ' 5800.
                    fValor = lvTrabajador.SueldoIntegrado * DiasBimestralActivos * (Valor / 100)

                ElseIf lvTrabajador.TipoCredito = 2 Then

                    Valor = lvTrabajador.ValorCredito
                    ' ValorCredito is prorated per 30 days: 900 / 30 * 58 = 1740.
                    fValor = Valor / 30 * DiasBimestralActivos

                ElseIf mTRABAJADOR.TipoCredito = 3 Then

                    ' The wage base times ValorCredito, prorated per 30 days: 100 * 15 / 30 * 58 =
                    ' 2900.
                    fValor = ValSalMinAumentado * lvTrabajador.ValorCredito / 30 * DiasBimestralActivos

                End If
            End If

            ' Acumulado already includes RetensionPeriodo, so the two cancel and the result is
            ' fValor minus AcumuladoBimestral. A negative result means more was accumulated than
            ' the computed amount.
            Return RetensionPeriodo + (fValor - Acumulado)

        End Function

        ''' <summary>
        ''' Shows a wait cursor while the procedure runs on the SIST connection, then returns its
        ''' result set. After the message box on error, the function yields Nothing.
        ''' </summary>
        Public Shared Function RespaldaAcumulados(ByVal Periodo As String, ByVal Anio As Integer) As DataTable
            Dim dtResultado As New DataTable
            Dim cn As SqlConnection
            Dim cmd As SqlCommand
            Dim da As SqlDataAdapter
            Try
                ' The cursor is set back to Default just before the successful Return.
                Cursor.Current = Cursors.WaitCursor

                cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()

                cmd = New SqlCommand
                cmd.Connection = cn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CAL_RespaldaAcumulados_"

                cmd.Parameters.Add("@p_Periodo", Periodo)
                cmd.Parameters.Add("@p_Anio", Anio)

                da = New SqlDataAdapter(cmd)
                da.Fill(dtResultado)

                Cursor.Current = Cursors.Default
                Return dtResultado

            Catch ex As Exception
                MessageBox.Show("RespaldaAcumulados : " & ex.Message)
            Finally
                cn?.Close()
                cmd?.Dispose()
                dtResultado.Dispose()
                da?.Dispose()
                cn?.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Restore counterpart that takes only the period key, with the same cursor, connection and
        ''' error handling as RespaldaAcumulados.
        ''' </summary>
        Public Shared Function RestauraAcumulados(ByVal Periodo As String) As DataTable
            Dim dtResultado As New DataTable
            Dim cn As SqlConnection
            Dim cmd As SqlCommand
            Dim da As SqlDataAdapter
            Try
                Cursor.Current = Cursors.WaitCursor

                cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()

                cmd = New SqlCommand
                cmd.Connection = cn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CAL_RestauraAcumulados_"

                cmd.Parameters.Add("@p_Periodo", Periodo)

                da = New SqlDataAdapter(cmd)
                da.Fill(dtResultado)

                Cursor.Current = Cursors.Default
                Return dtResultado

            Catch ex As Exception
                MessageBox.Show("RestauraAcumulados : " & ex.Message)
            Finally
                cn?.Close()
                cmd?.Dispose()
                dtResultado.Dispose()
                da?.Dispose()
                cn?.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' The monthly, bimonthly and annual flag strings are passed unchanged, together with the
        ''' period and year, for the procedure to interpret. On error the function yields Nothing.
        ''' </summary>
        Public Shared Function DesacumulaTotalesNomina(ByVal Tipo_Desacumule As String, ByVal Des_Mensual As String, ByVal Des_Bimestral As String, ByVal Des_Anual As String, ByVal Periodo As String, ByVal Anio As Integer) As DataTable
            Dim dtResultado As New DataTable
            Dim cn As SqlConnection
            Dim cmd As SqlCommand
            Dim da As SqlDataAdapter
            Try
                Cursor.Current = Cursors.WaitCursor

                cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()

                cmd = New SqlCommand
                cmd.Connection = cn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CAL_DesacumulaNominaGral_"

                cmd.Parameters.Add("@p_Des_Mensual", Des_Mensual)
                cmd.Parameters.Add("@p_Des_Bimestral", Des_Bimestral)
                cmd.Parameters.Add("@p_Des_Anual", Des_Anual)
                cmd.Parameters.Add("@p_Periodo", Periodo)
                cmd.Parameters.Add("@p_Anio", Anio)

                da = New SqlDataAdapter(cmd)
                da.Fill(dtResultado)

                Cursor.Current = Cursors.Default
                Return dtResultado

            Catch ex As Exception
                MessageBox.Show("DesacumulaTotalesNomina : " & ex.Message)
            Finally
                cn?.Close()
                cmd?.Dispose()
                dtResultado.Dispose()
                da?.Dispose()
                cn?.Dispose()
            End Try
        End Function

        Public Shared Function DesacumulaTotalesNominaIndiv(ByVal Tipo_Desacumule As String, ByVal Des_Mensual As String, ByVal Des_Bimestral As String, ByVal Des_Anual As String, ByVal Periodo As String, ByVal Anio As Integer, ByVal Clave As String) As DataTable
            Dim dtResultado As New DataTable
            Dim cn As SqlConnection
            Dim cmd As SqlCommand
            Dim da As SqlDataAdapter
            Try
                Cursor.Current = Cursors.WaitCursor

                cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()

                cmd = New SqlCommand
                cmd.Connection = cn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CAL_DesacumulaNominaIndividual_"

                cmd.Parameters.Add("@p_Des_Mensual", Des_Mensual)
                cmd.Parameters.Add("@p_Des_Bimestral", Des_Bimestral)
                cmd.Parameters.Add("@p_Des_Anual", Des_Anual)
                cmd.Parameters.Add("@p_Periodo", Periodo)
                cmd.Parameters.Add("@p_Anio", Anio)
                cmd.Parameters.Add("@p_Clave_Trabajador", Clave)

                da = New SqlDataAdapter(cmd)
                da.Fill(dtResultado)

                Cursor.Current = Cursors.Default
                Return dtResultado

            Catch ex As Exception
                MessageBox.Show("DesacumulaTotalesNominaIndiv : " & ex.Message)
            Finally
                cn?.Close()
                cmd?.Dispose()
                dtResultado.Dispose()
                da?.Dispose()
                cn?.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Sends the period, year and worker key to the procedure and returns its result set, or
        ''' Nothing after an error has been shown.
        ''' </summary>
        Public Shared Function CalculaDesacumNominaIndividual(ByVal Periodo As String, ByVal Anio As Integer, ByVal Clave As String) As DataTable
            Dim dtResultado As New DataTable
            Dim cn As SqlConnection
            Dim cmd As SqlCommand
            Dim da As SqlDataAdapter
            Try
                Cursor.Current = Cursors.WaitCursor

                cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()

                cmd = New SqlCommand
                cmd.Connection = cn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CAL_CalculaDesacumNominaIndividual_"

                cmd.Parameters.Add("@p_Periodo", Periodo)
                cmd.Parameters.Add("@p_Anio", Anio)
                cmd.Parameters.Add("@p_Clave_Trabajador", Clave)

                da = New SqlDataAdapter(cmd)
                da.Fill(dtResultado)

                Cursor.Current = Cursors.Default
                Return dtResultado

            Catch ex As Exception
                MessageBox.Show("CalculaDesacumNominaGral : " & ex.Message)
            Finally
                cn?.Close()
                cmd?.Dispose()
                dtResultado.Dispose()
                da?.Dispose()
                cn?.Dispose()
            End Try
        End Function

    End Class

End Namespace
