' Wraps SQL Server stored procedures for the catalogs (minimum wages, absence types, change
' reasons, termination types and classifications), the operations log, week numbers, a worker's
' time-clock settings and earlier terminations. Every method opens its own connection from
' gCONFIG.CONN_STRING_SIST, runs one procedure and closes the connection in Finally. Shared
' methods take their inputs as arguments and fill a DataTable from the procedure's first result
' set. On any error they show a message box and return Nothing, or 0 for the week number, instead
' of throwing. Instance methods read the record to save from the class's own fields, so those
' fields must be set before the call, and they rethrow after showing the message.
Imports System.Data.SqlClient
Namespace ESPIRIT.CAPTURAS
Partial Public Class CLS_GENERAL

    ''' <summary>
    ''' Runs the mass-movement procedure for one worker with the operation, type and classification
    ''' keys, all trimmed, and returns whatever rows the procedure produces. A Nothing argument
    ''' makes Trim throw before anything reaches the server; that lands in the Catch, so the caller
    ''' gets Nothing and only the message box reports it.
    ''' </summary>
    Public Shared Function ActualizaTrabajadoresMovsMasivos(ByVal Operacion As String, ByVal cTrab As String, ByVal Tipo As String, ByVal Clasi As String) As DataTable
        ' These locals start as Nothing, and the Finally uses ?. on them. A failure before they
        ' are assigned, such as in the SqlConnection constructor or Open, therefore doesn't raise
        ' a second exception from the cleanup.
        Dim __Conn As SqlConnection
        Dim __Command As SqlCommand
        Dim __Adp As SqlDataAdapter
        Dim Dtrow As DataTable = New DataTable
        Try
            __Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            __Conn.Open()
            __Command = New SqlCommand
            __Command.Connection = __Conn
            ' CommandTimeout is in seconds, so 30000 lets a procedure run for 500 minutes, over
            ' eight hours, before the client gives up. Every method in this class uses the same
            ' value.
            __Command.CommandTimeout = 30000
            __Command.CommandType = CommandType.StoredProcedure
            __Command.CommandText = "sp_ActualizaTrabajadoresMovsMasivos_"
            __Command.Parameters.Add("@OPERACION", Operacion.Trim)
            __Command.Parameters.Add("@CVE_TRAB", cTrab.Trim)
            __Command.Parameters.Add("@CVE_TIPO", Tipo.Trim)
            __Command.Parameters.Add("@CVE_CLAS", Clasi.Trim)
            __Adp = New SqlDataAdapter(__Command)
            ' The connection was opened explicitly above, so Fill leaves it open, and the Finally
            ' is what closes it.
            __Adp.Fill(Dtrow)
            Return Dtrow
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaTrabajadoresMovsMasivos : " & ex.Message)
        Finally
            __Conn?.Close()
            __Command?.Dispose()
            Dtrow.Dispose()
            __Adp?.Dispose()
            __Conn?.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Asks the time-clock procedure for the week number of a date and reads the SEMANA column of
    ''' the first row returned.
    ''' </summary>
    Public Shared Function GetNumeroDeSemana(ByVal Fecha As Date) As Integer
        Dim __Conn As SqlConnection
        Dim __Command As SqlCommand
        Dim __Adp As SqlDataAdapter
        Dim Dtrow As DataTable = New DataTable
        Try
            __Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            __Conn.Open()
            __Command = New SqlCommand
            __Command.Connection = __Conn
            __Command.CommandTimeout = 30000
            __Command.CommandType = CommandType.StoredProcedure
            __Command.CommandText = "sp_RELOJ_GetNumeroSemana_"
            ' Date.MinValue, which is what Nothing becomes for a Date, lies outside the SQL
            ' DateTime range that SqlClient infers for a Date value. Such a value makes the call
            ' fail, so the function returns 0.
            __Command.Parameters.Add("@FECHA", Fecha)
            __Adp = New SqlDataAdapter(__Command)
            __Adp.Fill(Dtrow)
            ' If the procedure returns no rows, Rows(0) throws, and a DBNull in SEMANA makes CInt
            ' throw. Both land in the Catch, which doesn't rethrow, so the function ends with the
            ' Integer default and a failure shows as 0.
            Return CInt(Dtrow.Rows(0).Item("SEMANA"))
        Catch ex As Exception
            MessageBox.Show("GetNumeroDeSemana : " & ex.Message)
        Finally
            __Conn?.Close()
            __Command?.Dispose()
            Dtrow.Dispose()
            __Adp?.Dispose()
            __Conn?.Dispose()
        End Try
    End Function

#Region "Valid Trabajadores"
    ''' <summary>
    ''' Writes the time-clock settings of one worker from the instance fields. It returns 0 on
    ''' success; a failure is shown in the message box and rethrown.
    ''' </summary>
    Public Function UpdateRelojKardexTrabajadorABC() As Integer
        ' No adapter or table is used here. ExecuteNonQuery runs the procedure and its row count
        ' is discarded, so the 0 returned below says only that no exception occurred, not that a
        ' row changed.
        Dim __Conn As SqlConnection
        Dim __Command As SqlCommand
        Try
            __Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            __Conn.Open()
            __Command = New SqlCommand
            __Command.Connection = __Conn
            __Command.CommandTimeout = 30000
            __Command.CommandType = CommandType.StoredProcedure
            __Command.CommandText = "sp_REL_UpdateRelojKardexTrabajadorABC_"
            ' The key fields are trimmed, so each must be non-Nothing or Trim throws. The fields
            ' from _PermitirChecar to _FestivosTrabajados are passed without Trim, and SqlClient
            ' infers each parameter's SQL type from the value the field holds.
            __Command.Parameters.Add("@CLAVE_TRABAJADOR", Me._CveTrabajador.Trim)
            __Command.Parameters.Add("@CLAVE_TURNO", Me._ClaveTurno.Trim)
            __Command.Parameters.Add("@CLAVE_JEFE", Me._ClaveJefe.Trim)
            __Command.Parameters.Add("@descanso1", Me._Descanso1.Trim)
            __Command.Parameters.Add("@descanso2", Me._Descanso2.Trim)
            __Command.Parameters.Add("@permitir_checar", Me._PermitirChecar)
            __Command.Parameters.Add("@requiere_checar", Me._RequiereChecar)
            __Command.Parameters.Add("@horas_extras", Me._HorasExtras)
            __Command.Parameters.Add("@horario_flexible", Me._HorarioFlexible)
            __Command.Parameters.Add("@prima_dominical", Me._PrimaDominical)
            __Command.Parameters.Add("@festivos_trabajados", Me._FestivosTrabajados)
            __Command.Parameters.Add("@CLAVE_EMPRESA", Me._CveEmpresa.Trim)
            __Command.Parameters.Add("@CLAVE_DEPTO", Me._CveDepartamento.Trim)
            __Command.Parameters.Add("@TURNO_ACTUAL", Me._TurnoActual.Trim)
            __Command.ExecuteNonQuery()
            Return 0
        Catch ex As Exception
            MessageBox.Show("UpdateRelojKardexTrabajadorABC : " & ex.Message)
            ' Throw with no argument rethrows the same exception with its stack trace after the
            ' user has seen the message, so the caller has to handle it too. Finally still runs
            ' and closes the connection.
            Throw
        Finally
            __Conn?.Close()
            __Command?.Dispose()
            __Conn?.Dispose()
        End Try
    End Function
#End Region

#Region "Catalogos y Efemerides"
    ''' <summary>
    ''' Returns the procedure's rows for RegID, an empty table when nothing matches, or Nothing
    ''' after a message if the call fails.
    ''' </summary>
    Public Shared Function GetCatSalarioMinimo(ByVal RegID As Integer) As DataTable
        Dim __Conn As SqlConnection
        Dim __Command As SqlCommand
        Dim __Adp As SqlDataAdapter
        Dim Dtrow As DataTable = New DataTable
        Try
            __Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            __Conn.Open()
            __Command = New SqlCommand
            __Command.Connection = __Conn
            __Command.CommandTimeout = 30000
            __Command.CommandType = CommandType.StoredProcedure
            __Command.CommandText = "sp_CAP_GetCatSalarioMinimo_"
            __Command.Parameters.Add("@REGID", RegID)
            __Adp = New SqlDataAdapter(__Command)
            __Adp.Fill(Dtrow)
            Return Dtrow
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatSalarioMinimo : " & ex.Message)
        Finally
            __Conn?.Close()
            __Command?.Dispose()
            Dtrow.Dispose()
            __Adp?.Dispose()
            __Conn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs sp_CAP_BorraCatSalarioMinimo_ for RegID through Fill, so any result set the procedure
    ''' emits is returned. If it emits none, the table comes back with no rows and no columns rather
    ''' than Nothing.
    ''' </summary>
    Public Shared Function BorraCatSalarioMinimo(ByVal RegID As Integer) As DataTable
        Dim __Conn As SqlConnection
        Dim __Command As SqlCommand
        Dim __Adp As SqlDataAdapter
        Dim Dtrow As DataTable = New DataTable
        Try
            __Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            __Conn.Open()
            __Command = New SqlCommand
            __Command.Connection = __Conn
            __Command.CommandTimeout = 30000
            __Command.CommandType = CommandType.StoredProcedure
            __Command.CommandText = "sp_CAP_BorraCatSalarioMinimo_"
            __Command.Parameters.Add("@REGID", RegID)
            __Adp = New SqlDataAdapter(__Command)
            __Adp.Fill(Dtrow)
            Return Dtrow
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.BorraCatSalarioMinimo : " & ex.Message)
        Finally
            __Conn?.Close()
            __Command?.Dispose()
            Dtrow.Dispose()
            __Adp?.Dispose()
            __Conn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends one minimum-wage record keyed by RegID: three salary amounts, the cap, the affected
    ''' flag and zonaf. The user is not a parameter; it is taken from gUSUARIO.Login, so a user must
    ''' be logged in before this is called.
    ''' </summary>
    Public Shared Function ActualizaCatSalarioMinimo(ByVal RegID As Integer, ByVal Fecha As Date, ByVal _SALARIOA As Double, ByVal _SALARIOB As Double, ByVal _SALARIOC As Double, ByVal _TOPE As Double, ByVal _Afecta As String, ByVal zonaf As Double) As DataTable
        Dim __Conn As SqlConnection
        Dim __Command As SqlCommand
        Dim __Adp As SqlDataAdapter
        Dim Dtrow As DataTable = New DataTable
        Try
            __Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            __Conn.Open()
            __Command = New SqlCommand
            __Command.Connection = __Conn
            __Command.CommandTimeout = 30000
            __Command.CommandType = CommandType.StoredProcedure
            __Command.CommandText = "sp_CAP_ActualizaCatSalarioMinimo_"
            __Command.Parameters.Add("@REGID", RegID)
            ' Only the date part is sent. A Fecha carrying 14:30 reaches the procedure as midnight
            ' of the same day, so the time the caller happened to hold never reaches the server.
            __Command.Parameters.Add("@FECHA", Fecha.Date)
            ' The Double amounts go out as SQL float values inferred from their type. No rounding
            ' is applied on this side.
            __Command.Parameters.Add("@SALARIOA", _SALARIOA)
            __Command.Parameters.Add("@SALARIOB", _SALARIOB)
            __Command.Parameters.Add("@SALARIOC", _SALARIOC)
            __Command.Parameters.Add("@TOPE", _TOPE)
            __Command.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            ' _Afecta is trimmed, so Nothing there throws and the method returns Nothing. zonaf is
            ' numeric and sent as it is.
            __Command.Parameters.Add("@AFECTA", _Afecta.Trim)
            __Command.Parameters.Add("@ZONAF", zonaf)
            __Adp = New SqlDataAdapter(__Command)
            __Adp.Fill(Dtrow)
            Return Dtrow
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaCatSalarioMinimo : " & ex.Message)
        Finally
            __Conn?.Close()
            __Command?.Dispose()
            Dtrow.Dispose()
            __Adp?.Dispose()
            __Conn?.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Looks up absence types for a company. Both keys are trimmed, so " A1 " and "A1" are sent
    ''' identically and match the same rows.
    ''' </summary>
    Public Shared Function GetCatTiposAusen(ByVal Empresa As String, ByVal Clave As String) As DataTable
        Dim __Conn As SqlConnection
        Dim __Command As SqlCommand
        Dim __Adp As SqlDataAdapter
        Dim Dtrow As DataTable = New DataTable
        Try
            __Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            __Conn.Open()
            __Command = New SqlCommand
            __Command.Connection = __Conn
            __Command.CommandTimeout = 30000
            __Command.CommandType = CommandType.StoredProcedure
            __Command.CommandText = "sp_CAT_GetTiposAusentismos_"
            __Command.Parameters.Add("@CLAVE_COMPANIA", Empresa.Trim)
            ' The key parameter is @CLAVE_AUSE here but @CLAVE_AUSEN in ActualizaTiposAusen.
            ' Stored-procedure parameters bind by name, so each name must match its own
            ' procedure's declaration.
            __Command.Parameters.Add("@CLAVE_AUSE", Clave.Trim)
            __Adp = New SqlDataAdapter(__Command)
            __Adp.Fill(Dtrow)
            Return Dtrow
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatTiposAusen : " & ex.Message)
        Finally
            __Conn?.Close()
            __Command?.Dispose()
            Dtrow.Dispose()
            __Adp?.Dispose()
            __Conn?.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Saves one absence type from the instance fields. The rows that Fill collects are dropped and
    ''' the method reports 0; a failure is shown and rethrown.
    ''' </summary>
    Public Function ActualizaTiposAusen() As Integer
        Dim __Conn As SqlConnection
        Dim __Command As SqlCommand
        Dim __Adp As SqlDataAdapter
        Dim Dtrow As DataTable = New DataTable
        Try
            __Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            __Conn.Open()
            __Command = New SqlCommand
            __Command.Connection = __Conn
            __Command.CommandTimeout = 30000
            __Command.CommandType = CommandType.StoredProcedure
            __Command.CommandText = "sp_CAT_ActualizaTiposAusen_"
            ' The company comes from _CveEmpresa and the user from _Usuario, not from gUSUARIO as
            ' in ActualizaCatSalarioMinimo, so the caller decides which login is recorded.
            __Command.Parameters.Add("@CLAVE_COMPANIA", Me._CveEmpresa.Trim)
            __Command.Parameters.Add("@CLAVE_AUSEN", Me._CveAusentismo.Trim)
            __Command.Parameters.Add("@DESCRIPCION", Me._Descripcion.Trim)
            __Command.Parameters.Add("@GOCESUELDO", Me._GoceSueldo.Trim)
            __Command.Parameters.Add("@MODIFICASUP", Me._ModSupervisor.Trim)
            __Command.Parameters.Add("@USUARIO", Me._Usuario.Trim)
            ' _Rubro is the only field in this call passed without Trim; every other field must be
            ' non-Nothing.
            __Command.Parameters.Add("@RUBRO", Me._Rubro)
            __Command.Parameters.Add("@APLICA_VAR", Me._AplicaVar.Trim)
            __Command.Parameters.Add("@APLICA_PTU", Me._AplicaPtu.Trim)
            __Adp = New SqlDataAdapter(__Command)
            __Adp.Fill(Dtrow)
            Return 0
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaTiposAusen : " & ex.Message)
            ' Unlike the Shared lookups, a failure here reaches the caller as an exception as well
            ' as a message.
            Throw
        Finally
            __Conn?.Close()
            __Command?.Dispose()
            Dtrow.Dispose()
            __Adp?.Dispose()
            __Conn?.Dispose()
        End Try
    End Function
    Public Shared Function GetCatMotivosCambio(ByVal ClaveEmp As String, ByVal ClaveMot As String) As DataTable
        Dim __Conn As SqlConnection
        Dim __Command As SqlCommand
        Dim __Adp As SqlDataAdapter
        Dim Dtrow As DataTable = New DataTable
        Try
            __Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            __Conn.Open()
            __Command = New SqlCommand
            __Command.Connection = __Conn
            __Command.CommandTimeout = 30000
            __Command.CommandType = CommandType.StoredProcedure
            __Command.CommandText = "sp_CAT_GetMotivosCambio_"
            __Command.Parameters.Add("@CLAVE_COMPANIA", ClaveEmp.Trim)
            __Command.Parameters.Add("@CLAVE_MOTIVO", ClaveMot.Trim)
            __Adp = New SqlDataAdapter(__Command)
            __Adp.Fill(Dtrow)
            Return Dtrow
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatMotivosCambio : " & ex.Message)
        Finally
            __Conn?.Close()
            __Command?.Dispose()
            Dtrow.Dispose()
            __Adp?.Dispose()
            __Conn?.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Saves one change reason using _CveEmpresa, _CveMotivo, _Descripcion and _Usuario, all of
    ''' which must be set. It returns 0 on success; a failure is shown and rethrown.
    ''' </summary>
    Public Function ActualizaMotivosCambio() As Integer
        Dim __Conn As SqlConnection
        Dim __Command As SqlCommand
        Dim __Adp As SqlDataAdapter
        Dim Dtrow As DataTable = New DataTable
        Try
            __Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            __Conn.Open()
            __Command = New SqlCommand
            __Command.Connection = __Conn
            __Command.CommandTimeout = 30000
            __Command.CommandType = CommandType.StoredProcedure
            __Command.CommandText = "sp_CAT_ActualizaMotivosCambio_"
            __Command.Parameters.Add("@CLAVE_COMPANIA", Me._CveEmpresa.Trim)
            __Command.Parameters.Add("@CLAVE_MOTIVO", Me._CveMotivo.Trim)
            __Command.Parameters.Add("@DESCRIPCION", Me._Descripcion.Trim)
            __Command.Parameters.Add("@USUARIO", Me._Usuario.Trim)
            __Adp = New SqlDataAdapter(__Command)
            ' Fill only runs the procedure here. The table is never read and is disposed in
            ' Finally, so any rows the procedure returns are lost to the caller.
            __Adp.Fill(Dtrow)

            Return 0
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaMotivosCambio : " & ex.Message)
            Throw
        Finally
            __Conn?.Close()
            __Command?.Dispose()
            Dtrow.Dispose()
            __Adp?.Dispose()
            __Conn?.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Returns termination types for a company and type key. An empty result comes back as an empty
    ''' table, while a failure comes back as Nothing, so callers can tell the two apart.
    ''' </summary>
    Public Shared Function GetCatTiposBaja(ByVal ClaveEmp As String, ByVal ClaveTip As String) As DataTable
        Dim __Conn As SqlConnection
        Dim __Command As SqlCommand
        Dim __Adp As SqlDataAdapter
        Dim Dtrow As DataTable = New DataTable
        Try
            __Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            __Conn.Open()
            __Command = New SqlCommand
            __Command.Connection = __Conn
            __Command.CommandTimeout = 30000
            __Command.CommandType = CommandType.StoredProcedure
            __Command.CommandText = "sp_CAT_GetTiposBaja_"
            __Command.Parameters.Add("@CLAVE_COMPANIA", ClaveEmp.Trim)
            __Command.Parameters.Add("@CLAVE_TIPO", ClaveTip.Trim)
            __Adp = New SqlDataAdapter(__Command)
            __Adp.Fill(Dtrow)
            Return Dtrow
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatTiposBaja : " & ex.Message)
        Finally
            __Conn?.Close()
            __Command?.Dispose()
            Dtrow.Dispose()
            __Adp?.Dispose()
            __Conn?.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Saves one termination type. Besides the usual key, description and user, _CausaIMSS must
    ''' also be set, because it is trimmed. It returns 0 on success; a failure is shown and rethrown.
    ''' </summary>
    Public Function ActualizaTiposBaja() As Integer
        Dim __Conn As SqlConnection
        Dim __Command As SqlCommand
        Dim __Adp As SqlDataAdapter
        Dim Dtrow As DataTable = New DataTable
        Try
            __Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            __Conn.Open()
            __Command = New SqlCommand
            __Command.Connection = __Conn
            __Command.CommandTimeout = 30000
            __Command.CommandType = CommandType.StoredProcedure
            ' The save procedure's name ends in Bajas while the lookup's ends in Baja. The text
            ' must match the name in the database exactly, or the call fails and is rethrown.
            __Command.CommandText = "sp_CAT_ActualizaTiposBajas_"
            __Command.Parameters.Add("@CLAVE_COMPANIA", Me._CveEmpresa.Trim)
            __Command.Parameters.Add("@CLAVE_TIPO", Me._CveTipoBaja.Trim)
            __Command.Parameters.Add("@DESCRIPCION", Me._Descripcion.Trim)
            __Command.Parameters.Add("@USUARIO", Me._Usuario.Trim)
            ' @CAUSAIMSS is the one parameter this save sends beyond the fields shared with the
            ' other catalog saves.
            __Command.Parameters.Add("@CAUSAIMSS", Me._CausaIMSS.Trim)
            __Adp = New SqlDataAdapter(__Command)
            __Adp.Fill(Dtrow)
            Return 0
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaTiposBaja : " & ex.Message)
            Throw
        Finally
            __Conn?.Close()
            __Command?.Dispose()
            Dtrow.Dispose()
            __Adp?.Dispose()
            __Conn?.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' CveEmpresa is the first argument but is added last below. Stored-procedure parameters bind
    ''' by name, so their order in the collection doesn't matter; only the names do.
    ''' </summary>
    Public Shared Function GetCatClasificacionBaja(ByVal CveEmpresa As String, ByVal ClaveTip As String, ByVal ClaveClasi As String) As DataTable
        Dim __Conn As SqlConnection
        Dim __Command As SqlCommand
        Dim __Adp As SqlDataAdapter
        Dim Dtrow As DataTable = New DataTable
        Try
            __Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            __Conn.Open()
            __Command = New SqlCommand
            __Command.Connection = __Conn
            __Command.CommandTimeout = 30000
            __Command.CommandType = CommandType.StoredProcedure
            __Command.CommandText = "sp_CAT_GetClasificacionBajas_"
            __Command.Parameters.Add("@CLAVE_TIPO", ClaveTip.Trim)
            __Command.Parameters.Add("@CLAVE_CLASIFICACION", ClaveClasi.Trim)
            __Command.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            __Adp = New SqlDataAdapter(__Command)
            __Adp.Fill(Dtrow)
            Return Dtrow
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatClasificacionBaja : " & ex.Message)
        Finally
            __Conn?.Close()
            __Command?.Dispose()
            Dtrow.Dispose()
            __Adp?.Dispose()
            __Conn?.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Saves one termination classification under its type and company. It returns 0 on success; a
    ''' failure is shown and rethrown.
    ''' </summary>
    Public Function ActualizaClasificacionBaja() As Integer
        Dim __Conn As SqlConnection
        Dim __Command As SqlCommand
        Dim __Adp As SqlDataAdapter
        Dim Dtrow As DataTable = New DataTable
        Try
            __Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            __Conn.Open()
            __Command = New SqlCommand
            __Command.Connection = __Conn
            __Command.CommandTimeout = 30000
            __Command.CommandType = CommandType.StoredProcedure
            __Command.CommandText = "sp_CAT_ActualizaClasificacionBajas_"
            ' A classification is keyed by type, classification and company together, the same
            ' three keys the lookup takes. The key parameter is named @CLAVE_CLASI here, against
            ' @CLAVE_CLASIFICACION in GetCatClasificacionBaja.
            __Command.Parameters.Add("@CLAVE_TIPO", Me._CveTipoBaja.Trim)
            __Command.Parameters.Add("@CLAVE_CLASI", Me._CveClasificacionBaja.Trim)
            __Command.Parameters.Add("@DESCRIPCION", Me._Descripcion.Trim)
            __Command.Parameters.Add("@USUARIO", Me._Usuario.Trim)
            ' _CveEmpresa without Me is the same instance field as Me._CveEmpresa used elsewhere.
            __Command.Parameters.Add("@CVEEMPRESA", _CveEmpresa.Trim)
            __Adp = New SqlDataAdapter(__Command)
            __Adp.Fill(Dtrow)
            Return 0
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaClasificacionBaja : " & ex.Message)
            Throw
        Finally
            __Conn?.Close()
            __Command?.Dispose()
            Dtrow.Dispose()
            __Adp?.Dispose()
            __Conn?.Dispose()
        End Try
    End Function

#End Region
#Region "Bitacora Operacion"
    ''' <summary>
    ''' Searches the operations log by free text with a date window and six criteria strings. Every
    ''' string is trimmed, so none may be Nothing, and an empty string is sent as an empty value
    ''' rather than as NULL.
    ''' </summary>
    Public Shared Function GetBitacoraOperacionByBuscarTexto(ByVal BuscarTexto As String, ByVal AplicaFecha As String, ByVal FechaDel As Date, ByVal FechaAl As Date, ByVal Criterio1 As String, ByVal Criterio2 As String, ByVal Criterio3 As String, ByVal Criterio4 As String, ByVal Criterio5 As String, ByVal Criterio6 As String) As DataTable
        Dim __Conn As SqlConnection
        Dim __Command As SqlCommand
        Dim __Adp As SqlDataAdapter
        Dim Dtrow As DataTable = New DataTable
        Try
            __Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            __Conn.Open()
            __Command = New SqlCommand
            __Command.Connection = __Conn
            __Command.CommandTimeout = 30000
            __Command.CommandType = CommandType.StoredProcedure
            __Command.CommandText = "sp_GRL_GetBitacoraOperacionByBuscarTexto_"
            __Command.Parameters.Add("@BUSCARTEXTO", BuscarTexto.Trim)
            __Command.Parameters.Add("@APLICA_FECHA", AplicaFecha.Trim)
            ' Both dates are sent on every call, whatever AplicaFecha holds. The caller must
            ' therefore supply dates within the SQL DateTime range even when no window is wanted;
            ' Date.MinValue makes the call fail and return Nothing.
            __Command.Parameters.Add("@FECHADEL", FechaDel)
            __Command.Parameters.Add("@FECHAAL", FechaAl)
            __Command.Parameters.Add("@CRITERIO1", Criterio1.Trim)
            __Command.Parameters.Add("@CRITERIO2", Criterio2.Trim)
            __Command.Parameters.Add("@CRITERIO3", Criterio3.Trim)
            __Command.Parameters.Add("@CRITERIO4", Criterio4.Trim)
            __Command.Parameters.Add("@CRITERIO5", Criterio5.Trim)
            __Command.Parameters.Add("@CRITERIO6", Criterio6.Trim)
            __Adp = New SqlDataAdapter(__Command)
            __Adp.Fill(Dtrow)
            Return Dtrow
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetBitacoraOperacionByBuscarTexto : " & ex.Message)
        Finally
            __Conn?.Close()
            __Command?.Dispose()
            Dtrow.Dispose()
            __Adp?.Dispose()
            __Conn?.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Has the same shape as GetBitacoraOperacionByBuscarTexto, with the trimmed worker key in
    ''' place of the search text. A change to the criteria list keeps the two searches consistent
    ''' only if it is made in both methods.
    ''' </summary>
    Public Shared Function GetBitacoraOperacionByTrabajador(ByVal CveTrab As String, ByVal AplicaFecha As String, ByVal FechaDel As Date, ByVal FechaAl As Date, ByVal Criterio1 As String, ByVal Criterio2 As String, ByVal Criterio3 As String, ByVal Criterio4 As String, ByVal Criterio5 As String, ByVal Criterio6 As String) As DataTable
        Dim __Conn As SqlConnection
        Dim __Command As SqlCommand
        Dim __Adp As SqlDataAdapter
        Dim Dtrow As DataTable = New DataTable
        Try
            __Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            __Conn.Open()
            __Command = New SqlCommand
            __Command.Connection = __Conn
            __Command.CommandTimeout = 30000
            __Command.CommandType = CommandType.StoredProcedure
            __Command.CommandText = "sp_GRL_GetBitacoraOperacionByTrabajador_"
            __Command.Parameters.Add("@CLAVE_TRABAJADOR", CveTrab.Trim)
            __Command.Parameters.Add("@APLICA_FECHA", AplicaFecha.Trim)
            __Command.Parameters.Add("@FECHADEL", FechaDel)
            __Command.Parameters.Add("@FECHAAL", FechaAl)
            __Command.Parameters.Add("@CRITERIO1", Criterio1.Trim)
            __Command.Parameters.Add("@CRITERIO2", Criterio2.Trim)
            __Command.Parameters.Add("@CRITERIO3", Criterio3.Trim)
            __Command.Parameters.Add("@CRITERIO4", Criterio4.Trim)
            __Command.Parameters.Add("@CRITERIO5", Criterio5.Trim)
            __Command.Parameters.Add("@CRITERIO6", Criterio6.Trim)
            __Adp = New SqlDataAdapter(__Command)
            __Adp.Fill(Dtrow)
            Return Dtrow
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetBitacoraOperacionByTrabajador : " & ex.Message)
        Finally
            __Conn?.Close()
            __Command?.Dispose()
            Dtrow.Dispose()
            __Adp?.Dispose()
            __Conn?.Dispose()
        End Try
    End Function
#End Region
#Region "ReporteMovimientos"
    ''' <summary>
    ''' Fetches the earlier termination of one worker in one company relative to the given date.
    ''' Both keys are trimmed, and a failure returns Nothing after the message.
    ''' </summary>
    Public Shared Function GetBajaAnt(ByVal CveTrab As String, ByVal CveEmpresa As String, ByVal FechaBaja As Date) As DataTable
        Dim __Conn As SqlConnection
        Dim __Command As SqlCommand
        Dim __Adp As SqlDataAdapter
        Dim Dtrow As DataTable = New DataTable
        Try
            __Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            __Conn.Open()
            __Command = New SqlCommand
            __Command.Connection = __Conn
            __Command.CommandTimeout = 30000
            __Command.CommandType = CommandType.StoredProcedure
            __Command.CommandText = "sp_GRL_GetTrabajadorMovimientoBajaAnt_"
            __Command.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
            __Command.Parameters.Add("@CLAVE_TRABAJADOR", CveTrab.Trim)
            ' The FechaBaja argument is sent under the name @fecha_reingreso, and the procedure
            ' sees it only under that name.
            __Command.Parameters.Add("@fecha_reingreso", FechaBaja)
            __Adp = New SqlDataAdapter(__Command)
            __Adp.Fill(Dtrow)
            Return Dtrow
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetBajaAnt : " & ex.Message)
        Finally
            __Conn?.Close()
            __Command?.Dispose()
            Dtrow.Dispose()
            __Adp?.Dispose()
            __Conn?.Dispose()
        End Try
    End Function
#End Region
End Class
End Namespace
