' Wraps the stored procedures behind the payroll and academic screens. It deletes and checks a
' worker's payroll, reads and saves academic levels, grades, institutions and fideicomisos,
' deletes integration factors and payment frequencies, lists the periods of a payroll type, and
' reads, saves and deletes teacher hour captures. Every method follows one pattern: open a new
' connection from gCONFIG.CONN_STRING_SIST, run a single procedure with trimmed, name-bound
' parameters, fill a DataTable, then close and dispose everything in Finally. Shared methods take
' their keys as arguments, while ActualizaNivelAcademico, ActualizaGradoAcademico,
' ActualizaInstituciones and ActualizaFideicomisos read fields of the instance, so those fields
' must be set first. Every error shows a MessageBox. ABCBorraNomina and those four updates then
' rethrow, and every other method returns Nothing or False instead.
Imports System.Data.SqlClient


Namespace ESPIRIT.CAPTURAS

    Partial Public Class CLS_GENERAL

        ''' <summary>
        ''' Runs the payroll-delete procedure for one company, worker and payroll type. Every
        ''' argument is trimmed, so none may be Nothing.
        ''' </summary>
        Public Shared Function ABCBorraNomina(ByVal CveEmpresa As String, ByVal CveTrab As String, _
                                              ByVal TipoNomina As String) As Integer

            ' cn, da and cmd start as Nothing, and the Finally tests each one before closing or
            ' disposing it, so an exception thrown before they are assigned still reaches the
            ' cleanup. dt is created before the Try, so the Finally disposes it without a check.
            Dim cn As SqlConnection
            Dim da As SqlDataAdapter
            Dim dt As New DataTable
            Dim cmd As SqlCommand
            ' Any exception from Open, from building the parameters or from Fill lands in the
            ' Catch. That Catch shows the text with a class and method prefix, then uses a bare
            ' Throw, so the caller receives the original exception and stack trace.
            Try

                ' Each call opens its own connection from gCONFIG.CONN_STRING_SIST and runs a
                ' single procedure. No transaction spans two calls, so checking with
                ' ABCBuscaNomina and then deleting with ABCBorraNomina are separate round trips.
                cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                ' The connection is opened before Fill. A SqlDataAdapter leaves an already open
                ' connection open after filling, which is why the Finally closes it explicitly.
                cn.Open()
                cmd = New SqlCommand()
                cmd.Connection = cn
                ' CommandTimeout is in seconds, so 30000 lets one procedure call run about 8 hours
                ' 20 minutes (30000 / 3600 ≈ 8.33) before SqlClient stops waiting. Every method in
                ' this class uses the same value.
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CLS_TRABAJADORES_BorraNomina_"

                ' Parameters are bound by name under CommandType.StoredProcedure, so each name
                ' must match the procedure's parameter exactly, and their order here does not
                ' matter. The Add(name, value) overload infers the SQL type from the value, so
                ' trimmed strings are sent as NVarChar.
                cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
                cmd.Parameters.Add("@CVETRABAJADOR", CveTrab.Trim)
                cmd.Parameters.Add("@TIPONOMINA", TipoNomina.Trim)

                ' The command becomes the adapter's SelectCommand, and Fill runs it once on the
                ' open connection.
                da = New SqlDataAdapter(cmd)
                ' Fill is used even for this delete, so any result set from the procedure lands in
                ' dt. The returned 0 does not depend on it.
                da.Fill(dt)

                ' Returning from inside the Try still runs the Finally before the caller receives
                ' the 0, so the connection is released on success as well as on failure.
                Return 0

            Catch ex As Exception
                ' The message is shown before the exception leaves the method, so the user sees it
                ' even when a caller catches and handles the rethrown exception.
                MessageBox.Show("CLS_GENERAL.ABCBorraNomina : " & ex.Message)
                Throw
            Finally
                ' The Finally runs after the Throw too, so a failed delete never leaves its
                ' connection open.
                If cn IsNot Nothing Then cn.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If cn IsNot Nothing Then cn.Dispose()
            End Try

        End Function

        ''' <summary>
        ''' Asks the procedure whether a payroll exists for the same three keys as ABCBorraNomina,
        ''' and returns its EXISTE value as text.
        ''' </summary>
        Public Shared Function ABCBuscaNomina(ByVal CveEmpresa As String, ByVal CveTrab As String, _
                                              ByVal TipoNomina As String) As String

            Dim cn As SqlConnection
            Dim da As SqlDataAdapter
            Dim dt As New DataTable
            Dim cmd As SqlCommand
            ' Existe holds the procedure's text unchanged, and no comparison happens here. Callers
            ' decide which EXISTE values mean a payroll is present.
            Dim Existe As String
            Try

                cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()
                cmd = New SqlCommand()
                cmd.Connection = cn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CLS_TRABAJADORES_ExisteNomina_"

                cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
                cmd.Parameters.Add("@CVETRABAJADOR", CveTrab.Trim)
                cmd.Parameters.Add("@TIPONOMINA", TipoNomina.Trim)

                da = New SqlDataAdapter(cmd)
                da.Fill(dt)

                ' The procedure must return at least one row with an EXISTE column, whose value is
                ' converted to String implicitly. With no rows the indexer throws into the Catch,
                ' and the function ends returning Nothing.
                Existe = dt.Rows(0)("EXISTE")
                Return Existe
            Catch ex As Exception
                ' This Catch does not rethrow, unlike the one in ABCBorraNomina. A failure shows
                ' the message and the caller receives Nothing instead of an exception, so a result
                ' of Nothing must be treated as an error and not as an answer.
                MessageBox.Show("CLS_GENERAL.ABCBuscaNomina : " & ex.Message)
            Finally
                If cn IsNot Nothing Then cn.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If cn IsNot Nothing Then cn.Dispose()
            End Try

        End Function

        ''' <summary>
        ''' Returns the grades of an academic level. Nivel and Clave are trimmed before sending, so
        ''' neither may be Nothing.
        ''' </summary>
        Public Shared Function GetCatGradoAcademico(ByVal Nivel As String, ByVal Clave As String) As DataTable

            Dim cn As SqlConnection
            Dim da As SqlDataAdapter
            Dim dt As New DataTable
            Dim cmd As SqlCommand
            Try

                cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()
                cmd = New SqlCommand()
                cmd.Connection = cn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CAT_GetGradoAcademico_"

                cmd.Parameters.Add("@CVE_NIVEL", Nivel.Trim)
                cmd.Parameters.Add("@CVE_GRADO", Clave.Trim)

                da = New SqlDataAdapter(cmd)
                da.Fill(dt)

                ' The table is returned from inside the Try, and the Finally still runs before the
                ' caller gets it.
                Return dt

            Catch ex As Exception
                ' There is no Throw here. On any error the message is shown and the function
                ' returns Nothing, so a caller that binds the result to a grid must test for
                ' Nothing first.
                MessageBox.Show("CLS_GENERAL.GetCatGradoAcademico : " & ex.Message)
            Finally
                If cn IsNot Nothing Then cn.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If cn IsNot Nothing Then cn.Dispose()
            End Try

        End Function

        Public Shared Function GetCatNivelAcademico(ByVal Clave As String, ByVal Filtro As String) As DataTable

            Dim cn As SqlConnection
            Dim da As SqlDataAdapter
            Dim dt As New DataTable
            Dim cmd As SqlCommand
            Try

                cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()
                cmd = New SqlCommand()
                cmd.Connection = cn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CAT_GetNivelAcademico_"

                ' GetCatInstituciones sends the same two parameter names, @CVE_ESC and @FILTRO, so
                ' both catalog lookups are called with the same pair of values.
                cmd.Parameters.Add("@CVE_ESC", Clave.Trim)
                cmd.Parameters.Add("@FILTRO", Filtro.Trim)

                da = New SqlDataAdapter(cmd)
                da.Fill(dt)

                Return dt

            Catch ex As Exception
                MessageBox.Show("CLS_GENERAL.GetCatNivelAcademico : " & ex.Message)
            Finally
                If cn IsNot Nothing Then cn.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If cn IsNot Nothing Then cn.Dispose()
            End Try

        End Function

        ''' <summary>
        ''' Saves an academic level from this object's fields instead of from arguments, so the
        ''' caller must fill _CveNivelEsco and _Descripcion before calling. Errors are shown and
        ''' then rethrown.
        ''' </summary>
        Public Function ActualizaNivelAcademico() As Integer

            Dim cn As SqlConnection
            Dim da As SqlDataAdapter
            Dim dt As New DataTable
            Dim cmd As SqlCommand
            Try

                cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()
                cmd = New SqlCommand()
                cmd.Connection = cn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CAT_ActualizaNivelAcademico_"

                ' Reads _CveNivelEsco and _Descripcion from this instance. Both must hold a
                ' non-Nothing string before the call, because Trim is applied to them. The login
                ' of gUSUARIO is sent as @USUARIO.
                cmd.Parameters.Add("@CLAVE", _CveNivelEsco.Trim)
                cmd.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
                ' Each update here that sends @USUARIO trims gUSUARIO.Login. A session user with a
                ' Login must therefore be loaded before the call, because a Nothing Login throws
                ' on Trim and the Catch reports it.
                cmd.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)

                da = New SqlDataAdapter(cmd)
                ' Fill runs the update and keeps whatever rows come back in dt. The method returns
                ' 0 once Fill completes.
                da.Fill(dt)

                ' The 0 carries nothing from the database. A failed save is signalled only by the
                ' rethrown exception, so callers must rely on the exception and not on the return
                ' value.
                Return 0

            Catch ex As Exception
                MessageBox.Show("CLS_GENERAL.ActualizaNivelAcademico : " & ex.Message)
                Throw
            Finally
                If cn IsNot Nothing Then cn.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If cn IsNot Nothing Then cn.Dispose()
            End Try

        End Function

        ''' <summary>
        ''' Saves a grade within a level from this instance's _CveNivelEsco, _CveGradoEsco and
        ''' _Descripcion plus the session login. All three fields must be non-Nothing strings, and
        ''' errors are shown and then rethrown.
        ''' </summary>
        Public Function ActualizaGradoAcademico() As Integer

            Dim cn As SqlConnection
            Dim da As SqlDataAdapter
            Dim dt As New DataTable
            Dim cmd As SqlCommand
            Try

                cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()
                cmd = New SqlCommand()
                cmd.Connection = cn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CAT_ActualizaGradoAcademico_"

                ' This procedure takes @CVENIVEL and @CVEGRADO, while GetCatGradoAcademico uses
                ' @CVE_NIVEL and @CVE_GRADO. Keep each spelling matched to its own procedure.
                cmd.Parameters.Add("@CVENIVEL", _CveNivelEsco.Trim)
                cmd.Parameters.Add("@CVEGRADO", _CveGradoEsco.Trim)
                cmd.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
                cmd.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)

                da = New SqlDataAdapter(cmd)
                da.Fill(dt)

                Return 0

            Catch ex As Exception
                MessageBox.Show("CLS_GENERAL.ActualizaGradoAcademico : " & ex.Message)
                ' Rethrows like ActualizaNivelAcademico, so a screen that calls it can stop its
                ' save flow when the procedure fails.
                Throw
            Finally
                If cn IsNot Nothing Then cn.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If cn IsNot Nothing Then cn.Dispose()
            End Try

        End Function

        ''' <summary>
        ''' Lists institutions for a school key and filter through sp_CAT_GetInstituciones_. Both
        ''' arguments are trimmed and must not be Nothing, and on error the message is shown and the
        ''' result is Nothing.
        ''' </summary>
        Public Shared Function GetCatInstituciones(ByVal Clave As String, ByVal Filtro As String) As DataTable

            Dim cn As SqlConnection
            Dim da As SqlDataAdapter
            Dim dt As New DataTable
            Dim cmd As SqlCommand
            Try

                cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()
                cmd = New SqlCommand()
                cmd.Connection = cn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CAT_GetInstituciones_"

                cmd.Parameters.Add("@CVE_ESC", Clave.Trim)
                cmd.Parameters.Add("@FILTRO", Filtro.Trim)

                da = New SqlDataAdapter(cmd)
                da.Fill(dt)

                Return dt

            Catch ex As Exception
                MessageBox.Show("CLS_GENERAL.GetCatInstituciones : " & ex.Message)
            Finally
                If cn IsNot Nothing Then cn.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If cn IsNot Nothing Then cn.Dispose()
            End Try

        End Function

        ''' <summary>
        ''' Saves an institution from _CveInstituto, _Descripcion and the integer _CveTipo, together
        ''' with the session login. Errors are shown and then rethrown.
        ''' </summary>
        Public Function ActualizaInstituciones() As Integer

            Dim cn As SqlConnection
            Dim da As SqlDataAdapter
            Dim dt As New DataTable
            Dim cmd As SqlCommand
            Try

                cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()
                cmd = New SqlCommand()
                cmd.Connection = cn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CAT_ActualizaInstituciones_"

                ' The key and description are trimmed here, so a value with trailing spaces is
                ' saved without them.
                cmd.Parameters.Add("@CLAVE", _CveInstituto.Trim)
                cmd.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
                cmd.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
                ' _CveTipo is an Integer, so it is sent untrimmed as an Int parameter. If it was
                ' never assigned, it goes as 0.
                cmd.Parameters.Add("@CVE_TIPO", _CveTipo)

                da = New SqlDataAdapter(cmd)
                da.Fill(dt)

                ' As in the other instance updates, 0 only means Fill completed. Failure arrives
                ' as the rethrown exception.
                Return 0

            Catch ex As Exception
                MessageBox.Show("CLS_GENERAL.ActualizaInstituciones : " & ex.Message)
                Throw
            Finally
                If cn IsNot Nothing Then cn.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If cn IsNot Nothing Then cn.Dispose()
            End Try

        End Function

        ''' <summary>
        ''' Reads the fideicomiso catalog for a company, a key and a third optional value. All three
        ''' are trimmed, so each must be a string and not Nothing. The error message carries only
        ''' the method name, without the CLS_GENERAL prefix.
        ''' </summary>
        Public Shared Function GetCatFideicomisos(ByVal ClaveEmp As String, ByVal ClaveFideicomiso As String, _
                                                  ByVal Opcional As String) As DataTable

            Dim cn As SqlConnection
            Dim da As SqlDataAdapter
            Dim dt As New DataTable
            Dim cmd As SqlCommand
            Try

                cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()
                cmd = New SqlCommand()
                cmd.Connection = cn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CAT_GetFideicomisos_"

                ' The company key goes as @CLAVE_EMPRESA here, while ActualizaFideicomisos sends
                ' it as @CLAVE_COMPANIA. Each name has to match its own procedure.
                cmd.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim)
                cmd.Parameters.Add("@CLAVE", ClaveFideicomiso.Trim)
                cmd.Parameters.Add("@OPCIONAL", Opcional.Trim)

                da = New SqlDataAdapter(cmd)
                da.Fill(dt)

                ' On error the caller receives Nothing after the message, since this Catch does
                ' not rethrow.
                Return dt
            Catch ex As Exception
                MessageBox.Show("GetCatFideicomisos : " & ex.Message)
            Finally
                If cn IsNot Nothing Then cn.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If cn IsNot Nothing Then cn.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Saves this instance's _CveEmpresa, _CveFideicomiso and _Descripcion. All three must be
        ''' set before the call, since each is trimmed.
        ''' </summary>
        Public Function ActualizaFideicomisos() As Integer

            Dim cn As SqlConnection
            Dim da As SqlDataAdapter
            Dim dt As New DataTable
            Dim cmd As SqlCommand
            Try

                cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()
                cmd = New SqlCommand()
                cmd.Connection = cn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CAT_ActualizaFideicomisos_"

                ' Unlike the other catalog updates, no @USUARIO is sent here. The company key goes
                ' as @CLAVE_COMPANIA, not @CLAVE_EMPRESA as in GetCatFideicomisos.
                cmd.Parameters.Add("@CLAVE_COMPANIA", _CveEmpresa.Trim)
                cmd.Parameters.Add("@CLAVE", _CveFideicomiso.Trim)
                cmd.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)

                da = New SqlDataAdapter(cmd)
                da.Fill(dt)

                ' The 0 only means the procedure ran without raising an error.
                Return 0
            Catch ex As Exception
                MessageBox.Show("ActualizaFideicomisos : " & ex.Message)
                ' Rethrows, so a caller learns of a failed fideicomiso save through the exception.
                Throw
            Finally
                If cn IsNot Nothing Then cn.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If cn IsNot Nothing Then cn.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Runs the integration-factor delete procedure for a company and reports whether its
        ''' result says EXISTE_REGISTRO = "SI". No instance field is read; only the two arguments
        ''' are sent.
        ''' </summary>
        Public Function BorraFactorIntegracion(ByVal CveEmp As String, ByVal CveFactor As String) As Boolean
            Dim cn As SqlConnection
            Dim da As SqlDataAdapter
            Dim dt As New DataTable
            Dim cmd As SqlCommand
            ' Existe is a Boolean local, so it starts as False. That default is what the method
            ' returns when no row comes back.
            Dim Existe As Boolean
            Try

                cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()
                cmd = New SqlCommand()
                cmd.Connection = cn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CAT_BorraFactorIntegracion_"

                cmd.Parameters.Add("@CLAVE_COMPANIA", CveEmp.Trim)
                cmd.Parameters.Add("@CLAVE_FACTOR", CveFactor.Trim)

                da = New SqlDataAdapter(cmd)
                da.Fill(dt)

                ' Only the first row is examined, and any further rows the procedure returns are
                ' ignored.
                If Not dt Is Nothing Then
                    If dt.Rows.Count > 0 Then
                        ' Existe stays False unless the first row's EXISTE_REGISTRO equals "SI"
                        ' exactly. An empty result also leaves it False.
                        Existe = IIf(dt.Rows(0).Item("EXISTE_REGISTRO") = "SI", True, False)
                    End If
                End If

                ' On error the Catch shows a message without rethrowing. Execution then leaves the
                ' Try with no Return, so the function yields False, the Boolean default. A failure
                ' and a result other than "SI" both come back as False.
                Return Existe
            Catch ex As Exception
                MessageBox.Show("CLS_GENERAL.BorraFactorIntegracion : " & ex.Message)
            Finally
                If cn IsNot Nothing Then cn.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If cn IsNot Nothing Then cn.Dispose()
            End Try
        End Function
        Public Function BorraFrecuenciaPago(ByVal CveEmp As String, ByVal CveNom As String) As Boolean
            Dim cn As SqlConnection
            Dim da As SqlDataAdapter
            Dim dt As New DataTable
            Dim cmd As SqlCommand
            Dim Existe As Boolean
            Try

                cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()
                cmd = New SqlCommand()
                cmd.Connection = cn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CAT_BorraFrecuenciaPago_"

                cmd.Parameters.Add("@CLAVE_COMPANIA", CveEmp.Trim)
                cmd.Parameters.Add("@CLAVE_NOMINA", CveNom.Trim)

                da = New SqlDataAdapter(cmd)
                da.Fill(dt)

                If Not dt Is Nothing Then
                    If dt.Rows.Count > 0 Then
                        ' As in BorraFactorIntegracion, only an EXISTE_REGISTRO of "SI" in the
                        ' first row yields True. Zero rows gives False.
                        Existe = IIf(dt.Rows(0).Item("EXISTE_REGISTRO") = "SI", True, False)
                    End If
                End If

                ' As in BorraFactorIntegracion, an error is only shown, and the function then
                ' returns False.
                Return Existe
            Catch ex As Exception
                MessageBox.Show("CLS_GENERAL.BorraFactorIntegracion : " & ex.Message)
            Finally
                If cn IsNot Nothing Then cn.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If cn IsNot Nothing Then cn.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Periods for a payroll type within a company. TipoNomina comes before CveEmpresa here,
        ''' the reverse of ABCBorraNomina.
        ''' </summary>
        Public Shared Function GetPeriodosByTipoNominaEmpresa(ByVal TipoNomina As String, ByVal CveEmpresa As String) As DataTable

            Dim cn As SqlConnection
            Dim da As SqlDataAdapter
            Dim dt As New DataTable
            Dim cmd As SqlCommand
            Try

                cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()
                cmd = New SqlCommand()
                cmd.Connection = cn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_rpt_GetPeriodosByTipoNominaEmpresa_"

                ' The payroll type goes as @TIPO_NOMINA but the company as @CVEEMPRESA, without
                ' the underscore used by the sp_CPT procedures' @CLAVE_EMPRESA. Each spelling must
                ' match its own procedure.
                cmd.Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim)
                cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

                da = New SqlDataAdapter(cmd)
                da.Fill(dt)

                ' On error the message is shown without the class prefix, and the caller gets
                ' Nothing.
                Return dt
            Catch ex As Exception
                MessageBox.Show("GetPeriodosByTipoNominaEmpresa : " & ex.Message)
            Finally
                If cn IsNot Nothing Then cn.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If cn IsNot Nothing Then cn.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Argument order is company, period, teacher. GetClasesCapturasMaestros takes teacher
        ''' before period, and since both are strings a swapped call still compiles.
        ''' </summary>
        Public Shared Function GetCapturasMaestros(ByVal CveEmpresa As String, ByVal CvePeriodo As String, ByVal CveMaestro As String) As DataTable

            Dim cn As SqlConnection
            Dim da As SqlDataAdapter
            Dim dt As New DataTable
            Dim cmd As SqlCommand
            Try

                cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()
                cmd = New SqlCommand()
                cmd.Connection = cn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CPT_GetCapturasMaestros_"

                ' Binding is by name, so the order in which this method and
                ' GetClasesCapturasMaestros take their arguments has no effect on the procedures.
                ' Only the names sent here matter.
                cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
                cmd.Parameters.Add("@CLAVE_PERIODO", CvePeriodo.Trim)
                cmd.Parameters.Add("@CLAVE_MAESTRO", CveMaestro.Trim)

                da = New SqlDataAdapter(cmd)
                da.Fill(dt)

                Return dt
            Catch ex As Exception
                MessageBox.Show("GetCapturasMaestros : " & ex.Message)
            Finally
                If cn IsNot Nothing Then cn.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If cn IsNot Nothing Then cn.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Deletes one hour-capture row by IdReg and returns whatever result set the procedure
        ''' produces. The Integer key goes as an Int parameter.
        ''' </summary>
        Public Shared Function BorrarCapturasMaestros(ByVal IdReg As Integer) As DataTable

            Dim cn As SqlConnection
            Dim da As SqlDataAdapter
            Dim dt As New DataTable
            Dim cmd As SqlCommand
            Try

                cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()
                cmd = New SqlCommand()
                cmd.Connection = cn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CPT_BorrarCapturasMaestros_"

                ' An Integer value makes Add infer an Int parameter. No Trim applies, and any
                ' value, including 0 or a negative number, is sent as it is.
                cmd.Parameters.Add("@IDREG", IdReg)

                da = New SqlDataAdapter(cmd)
                da.Fill(dt)

                ' Whatever the delete procedure selects comes back to the caller. If the procedure
                ' returns no result set, the table is empty rather than Nothing, and Nothing means
                ' only that an error occurred.
                Return dt
            Catch ex As Exception
                MessageBox.Show("BorrarCapturasMaestros : " & ex.Message)
            Finally
                If cn IsNot Nothing Then cn.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If cn IsNot Nothing Then cn.Dispose()
            End Try
        End Function

        Public Shared Function GetClasesCapturasMaestros(ByVal CveEmpresa As String, ByVal CveMaestro As String, _
                                                          ByVal CvePeriodo As String, ByVal Operacion As String) As DataTable

            Dim cn As SqlConnection
            Dim da As SqlDataAdapter
            Dim dt As New DataTable
            Dim cmd As SqlCommand
            Try

                cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()
                cmd = New SqlCommand()
                cmd.Connection = cn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CPT_GetClasesCapturasMaestros_"

                cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
                cmd.Parameters.Add("@CLAVE_MAESTRO", CveMaestro.Trim)
                cmd.Parameters.Add("@CLAVE_PERIODO", CvePeriodo.Trim)
                ' Operacion is trimmed like the keys, so leading or trailing spaces in the value
                ' never reach the procedure.
                cmd.Parameters.Add("@OPERACION", Operacion.Trim)

                da = New SqlDataAdapter(cmd)
                da.Fill(dt)

                Return dt
            Catch ex As Exception
                MessageBox.Show("GetClasesCapturasMaestros : " & ex.Message)
            Finally
                If cn IsNot Nothing Then cn.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If cn IsNot Nothing Then cn.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Total is sent as received; this method does not compute it from NumHrs and Costo. The
        ''' three Double values go as SQL float parameters.
        ''' </summary>
        Public Shared Function ActualizaCapturasMaestros(ByVal CveEmpresa As String, ByVal CveMaestro As String, _
                                                         ByVal CvePeriodo As String, ByVal CveClase As String, _
                                                         ByVal NumHrs As Double, ByVal Costo As Double, ByVal Total As Double) As DataTable

            Dim cn As SqlConnection
            Dim da As SqlDataAdapter
            Dim dt As New DataTable
            Dim cmd As SqlCommand
            Try

                cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()
                cmd = New SqlCommand()
                cmd.Connection = cn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CPT_ActualizaCapturasMaestros_"

                cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
                cmd.Parameters.Add("@CLAVE_MAESTRO", CveMaestro.Trim)
                cmd.Parameters.Add("@CLAVE_PERIODO", CvePeriodo.Trim)
                cmd.Parameters.Add("@CLAVE_CLASE", CveClase.Trim)
                ' Double values are inferred as SQL float. With NumHrs 2.5, Costo 100 and Total
                ' 200, the value 200 is sent as it is, because nothing here compares it with 2.5 ×
                ' 100 = 250.
                cmd.Parameters.Add("@NUM_HORAS", NumHrs)
                cmd.Parameters.Add("@COSTO", Costo)
                cmd.Parameters.Add("@TOTAL", Total)


                da = New SqlDataAdapter(cmd)
                da.Fill(dt)

                ' The procedure's result set comes back as the table. On error the caller gets
                ' Nothing after the message.
                Return dt
            Catch ex As Exception
                MessageBox.Show("ActualizaCapturasMaestros : " & ex.Message)
            Finally
                If cn IsNot Nothing Then cn.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If cn IsNot Nothing Then cn.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Reads a capture by the same IdReg key that BorrarCapturasMaestros deletes by.
        ''' </summary>
        Public Shared Function GetMovimientosMaestrosID(ByVal IdReg As Integer) As DataTable

            Dim cn As SqlConnection
            Dim da As SqlDataAdapter
            Dim dt As New DataTable
            Dim cmd As SqlCommand
            Try

                cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()
                cmd = New SqlCommand()
                cmd.Connection = cn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CPT_GetMovimientosMaestrosID_"

                ' This uses the same Int parameter @IDREG as BorrarCapturasMaestros, so one id
                ' value reads the row here and deletes it there.
                cmd.Parameters.Add("@IDREG", IdReg)

                da = New SqlDataAdapter(cmd)
                da.Fill(dt)

                ' As in the other readers, an error shows the message and the caller receives
                ' Nothing.
                Return dt
            Catch ex As Exception
                MessageBox.Show("GetMovimientosMaestrosID : " & ex.Message)
            Finally
                If cn IsNot Nothing Then cn.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If cn IsNot Nothing Then cn.Dispose()
            End Try
        End Function

    End Class

End Namespace
