' Reads and writes the time-clock data in SQL Server. It covers the clock history, catalogs, clock
' configuration in dbRECONFIG, check records in dbTBCHECA and dbTBCHECADAS and their _CAP twins,
' worker lookups, personal messages, holidays and transfers. Stored-procedure methods open their
' own SqlConnection from CONFIG.SystemConnectionString, fill a new DataTable and return it.
' Inline-SQL methods pass ExecuteDatatable or ExecuteNonQuery the query text plus two arrays,
' where each parameter name sits at the same index as its value. The GetLastCheckInCkeckOut*
' lookups return an earlier check as a CLS_ChecadaInfo with the same Tipo, Secuencia and fecha
' fields the insert methods write, and InsertRegistroChecada's paired-exit branch uses
' IdUltEntrada to rewrite that earlier entry row. No member keeps state between calls, and each
' catch rethrows, most with the method name added to the message.
Imports LORVAVEX.PROCNASA.GLOBAL
Imports System.Data.SqlClient

''' <summary>
''' Every member reaches the database either through a connection it opens and closes inside a Using
''' block, or through ExecuteDatatable and ExecuteNonQuery. For those helpers the name at each index
''' of the first array pairs with the value at the same index of the second, so both arrays must
''' always grow and shrink together.
''' </summary>
Public Class CLS_RelojDataObject
    Inherits CLS_BaseDataLayer

#Region "Funciones para el reloj historico"

    ''' <summary>
    ''' Runs sp_REL_GetFechasRelojHistorico_ with no parameters and returns its result set as a new
    ''' DataTable; when the procedure returns no rows the caller gets a table with no rows rather
    ''' than Nothing.
    ''' </summary>
    Public Function GetFechasRelojHistorico() As DataTable
        Dim DtResultado As New DataTable

        Try

            ' The Using block closes the connection on every exit path, including when Open, Fill
            ' or the procedure throws, so the explicit Dispose calls further down are not what
            ' guarantees cleanup.
            Using ConnectionDB As New SqlConnection(CONFIG.SystemConnectionString.Trim)
            ConnectionDB.Open()

            Dim CommandDB As New SqlCommand
            With CommandDB
                .Connection = ConnectionDB
                ' CommandTimeout is measured in seconds, so 30000 lets the procedure run for more
                ' than eight hours before the client gives up; every stored-procedure method in
                ' this class uses the same value.
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_REL_GetFechasRelojHistorico_"
            End With

            Dim daDB As New SqlDataAdapter(CommandDB)
            ' Fill runs the command on the connection that is already open and leaves it open
            ' afterwards; the end of the Using block is what finally closes it.
            daDB.Fill(DtResultado)

            ConnectionDB.Dispose()
            CommandDB.Dispose()

            Return DtResultado
            End Using

        Catch ex As Exception
            ' Only the message is carried into the new exception, with the method name in front,
            ' so callers see text like the method name, a colon and the server message, but not
            ' the original exception type or stack.
            Throw New Exception("GetFechasRelojHistorico : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sends the date range, the worker key and the operation code to
    ''' sp_REL_GetRegistrosRelojHistorico_ and returns whatever rows it produces; the meaning of
    ''' Operacion is decided entirely by the procedure.
    ''' </summary>
    Public Function GetRegistrosRelojHistorico(ByVal fi As Date, ByVal ff As Date, ByVal CveTrab As String, ByVal Operacion As String) As DataTable
        Dim DtResultado As New DataTable

        Try

            Using ConnectionDB As New SqlConnection(CONFIG.SystemConnectionString.Trim)
            ConnectionDB.Open()

            Dim CommandDB As New SqlCommand
            With CommandDB
                .Connection = ConnectionDB
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_REL_GetRegistrosRelojHistorico_"

                ' The two dates travel as typed Date parameters, not formatted strings, so no
                ' client-side date format affects this call.
                .Parameters.AddWithValue("@FECHAI", fi)
                .Parameters.AddWithValue("@FECHAF", ff)
                ' Trim is called on both strings before the call, so a Nothing worker key or
                ' operation raises an exception here, which the catch below rethrows with the
                ' method name.
                .Parameters.AddWithValue("@CVETRAB", CveTrab.Trim)
                .Parameters.AddWithValue("@OPERACION", Operacion.Trim)

            End With

            Dim daDB As New SqlDataAdapter(CommandDB)
            daDB.Fill(DtResultado)

            ConnectionDB.Dispose()
            CommandDB.Dispose()

            Return DtResultado
            End Using

        Catch ex As Exception
            Throw New Exception("GetRegistrosRelojHistorico : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs sp_REL_CreaRegistrosRelojHistorico_ with the trimmed RegeneraID. Any rows the procedure
    ''' returns are filled into a local table and then dropped.
    ''' </summary>
    Public Function CreaRegistrosRelojHistorico(ByVal RegeneraID As String) As Integer
        Dim DtResultado As New DataTable

        Try

            Using ConnectionDB As New SqlConnection(CONFIG.SystemConnectionString.Trim)
            ConnectionDB.Open()

            Dim CommandDB As New SqlCommand
            With CommandDB
                .Connection = ConnectionDB
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_REL_CreaRegistrosRelojHistorico_"

                .Parameters.AddWithValue("@REGENERAID", RegeneraID.Trim)

            End With

            Dim daDB As New SqlDataAdapter(CommandDB)
            daDB.Fill(DtResultado)

            ConnectionDB.Dispose()
            CommandDB.Dispose()

            ' The 0 is not a row count. It only means the procedure completed, because any failure
            ' leaves through the catch as an exception instead of returning.
            Return 0
            End Using

        Catch ex As Exception
            Throw New Exception("CreaRegistrosRelojHistorico : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same shape as CreaRegistrosRelojHistorico but with no parameters, calling
    ''' sp_REL_RegresaRegistrosRelojHistorico_; it returns 0 on completion and throws on any
    ''' failure.
    ''' </summary>
    Public Function RegresarRegistrosRelojHistorico() As Integer
        Dim DtResultado As New DataTable

        Try

            Using ConnectionDB As New SqlConnection(CONFIG.SystemConnectionString.Trim)
            ConnectionDB.Open()

            Dim CommandDB As New SqlCommand
            With CommandDB
                .Connection = ConnectionDB
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_REL_RegresaRegistrosRelojHistorico_"

            End With

            Dim daDB As New SqlDataAdapter(CommandDB)
            daDB.Fill(DtResultado)

            ConnectionDB.Dispose()
            CommandDB.Dispose()

            Return 0
            End Using

        Catch ex As Exception
            Throw New Exception("RegresarRegistrosRelojHistorico : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Calls sp_REL_DepurarRegistrosRelojHistorico_ with no parameters; like the other historic
    ''' maintenance calls, any result set is discarded and only success or an exception reaches the
    ''' caller.
    ''' </summary>
    Public Function DepurarRegistrosRelojHistorico() As Integer
        Dim DtResultado As New DataTable

        Try

            Using ConnectionDB As New SqlConnection(CONFIG.SystemConnectionString.Trim)
            ConnectionDB.Open()

            Dim CommandDB As New SqlCommand
            With CommandDB
                .Connection = ConnectionDB
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_REL_DepurarRegistrosRelojHistorico_"

            End With

            Dim daDB As New SqlDataAdapter(CommandDB)
            daDB.Fill(DtResultado)

            ConnectionDB.Dispose()
            CommandDB.Dispose()

            Return 0
            End Using

        Catch ex As Exception
            Throw New Exception("DepurarRegistrosRelojHistorico : " & ex.Message)
        End Try

    End Function

#End Region

#Region "Funciones para los catalogos"
    ''' <summary>
    ''' Returns the reader catalog produced by sp_REL_GetCatalogoLectores_; no filter is sent, so
    ''' the whole list comes back in whatever order the procedure chooses.
    ''' </summary>
    Public Function GetCatalogoLectores() As DataTable
        Dim DtResultado As New DataTable

        Try

            Using ConnectionDB As New SqlConnection(CONFIG.SystemConnectionString.Trim)
            ConnectionDB.Open()

            Dim CommandDB As New SqlCommand
            With CommandDB
                .Connection = ConnectionDB
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_REL_GetCatalogoLectores_"

            End With

            Dim daDB As New SqlDataAdapter(CommandDB)
            daDB.Fill(DtResultado)

            ConnectionDB.Dispose()
            CommandDB.Dispose()

            Return DtResultado
            End Using

        Catch ex As Exception
            Throw New Exception("GetCatalogoLectores : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills the company catalog from sp_CLS_CATALOGOS_GetCatalogoCompanias_Pfl_ with a fixed user
    ''' value instead of the caller's identity, so the result is the same no matter who calls it.
    ''' </summary>
    Public Function GetCatalogoCompaniasPfl() As DataTable
        Dim DtResultado As New DataTable

        Try

            Using ConnectionDB As New SqlConnection(CONFIG.SystemConnectionString.Trim)
            ConnectionDB.Open()

            Dim CommandDB As New SqlCommand
            With CommandDB
                .Connection = ConnectionDB
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_CATALOGOS_GetCatalogoCompanias_Pfl_"
                'SE FORZA CON EL USUARIO LORVAVEX PARA QUE LLENE BIEN EL CATALOGO. 
                .Parameters.AddWithValue("@USUARIO", "LORVAVEX")
            End With

            Dim daDB As New SqlDataAdapter(CommandDB)
            daDB.Fill(DtResultado)

            ConnectionDB.Dispose()
            CommandDB.Dispose()

            Return DtResultado
            End Using

        Catch ex As Exception
            Throw New Exception("GetCatalogoCompaniasPfl : " & ex.Message)
        End Try

    End Function
#End Region

#Region "Funciones Configuracion de Relojes"

    ''' <summary>
    ''' Returns True when dbRECONFIG holds at least one row with this company and clock key. Because
    ''' the query groups by clave_reloj, no match produces zero rows rather than a count of 0, which
    ''' is why the row check below falls back to IntSuma = 0.
    ''' </summary>
    Public Function GetExisteClave(empresa As String, claveREL As String) As Boolean

        Dim IntSuma As Integer
        Dim StrSql As String
        Dim DtContador As New DataTable

        Try

            StrSql = "select count(clave_reloj) as suma from dbRECONFIG where (clave_empresa = @EMPRESA) and (clave_reloj = @clave) group by clave_reloj"
            Dim args() As String = {"@EMPRESA", "@CLAVE"}
            Dim arg2() As Object = {empresa, claveREL}
            DtContador = ExecuteDatatable(StrSql, args, arg2)

            ' For example, two configuration rows for the same company and key give one row with
            ' suma = 2, so the method returns True; no matching rows give an empty table, IntSuma
            ' = 0, and False.
            If Not IsNothing(DtContador) AndAlso DtContador.Rows.Count > 0 Then IntSuma = CType(DtContador.Rows(0).Item("suma"), Integer) Else IntSuma = 0
            If IntSuma > 0 Then

                Return True

            Else

                Return False

            End If

        Catch ex As Exception

            ' Appending an empty string only turns the message into text; the original exception
            ' object, its type and its stack are not passed on.
            Throw New Exception(ex.Message & "")

        Finally

            ' Finally runs before the Return above actually leaves the method, so the table is
            ' disposed on the success path as well as after an error.
            If Not IsNothing(DtContador) Then
                DtContador.Dispose()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Counts dbTBCHECA rows for the clock whose dbRECONFIG row has this id. The join matches on
    ''' clave_reloj alone, so check rows with that clock key are counted whatever their
    ''' clave_empresa is.
    ''' </summary>
    Public Function GetSumaRegistros(ByVal id As Integer) As Integer

        Dim IntSuma As Integer
        Dim StrSql As String
        Dim DtContador As New DataTable

        Try

            StrSql = "select count(tb.clave_reloj) as suma from dbTBCHECA tb inner join dbRECONFIG c on tb.clave_reloj = c.clave_reloj where (" & _
                        "c.id = @ID) group by tb.clave_reloj"
            Dim args() As String = {"@ID"}
            Dim arg2() As Object = {id}
            DtContador = ExecuteDatatable(StrSql, args, arg2)

            ' Same grouped-count fallback as GetExisteClave: an id with no checks, or with no
            ' configuration row at all, gives an empty table and the method returns 0 instead of
            ' failing.
            If Not IsNothing(DtContador) AndAlso DtContador.Rows.Count > 0 Then IntSuma = CType(DtContador.Rows(0).Item("suma"), Integer) Else IntSuma = 0

            Return IntSuma


        Catch ex As Exception

            Throw New Exception(ex.Message & "")

        Finally

            If Not IsNothing(DtContador) Then
                DtContador.Dispose()
            End If

        End Try

    End Function


    ''' <summary>
    ''' Counts dbTBCHECA rows for one company and clock key. This query has no GROUP BY, so COUNT
    ''' returns a single row, with suma = 0 when nothing matches.
    ''' </summary>
    Public Function GetSumaRegistrosByEmpresa(empresa As String, CveReloj As String) As Integer

        Dim IntSuma As Integer
        Dim StrSql As String
        Dim DtContador As New DataTable

        Try

            StrSql = "select count(clave_reloj) as suma from dbTBCHECA where (clave_empresa = @EMPRESA) and (clave_reloj = @CveReloj)"
            ' The names are listed in a different order from the SQL text. Each still sits at the
            ' same index as its value: @CveReloj with CveReloj, and @EMPRESA with the trimmed
            ' company.
            Dim args() As String = {"@CveReloj", "@EMPRESA"}
            Dim arg2() As Object = {CveReloj, empresa.Trim}
            DtContador = ExecuteDatatable(StrSql, args, arg2)

            If Not IsNothing(DtContador) AndAlso DtContador.Rows.Count > 0 Then IntSuma = CType(DtContador.Rows(0).Item("suma"), Integer) Else IntSuma = 0

            Return IntSuma


        Catch ex As Exception

            Throw New Exception(ex.Message & "")

        Finally

            If Not IsNothing(DtContador) Then
                DtContador.Dispose()
            End If

        End Try

    End Function


    ''' <summary>
    ''' Inserts one dbRECONFIG row built from a CLS_RelojInfo and returns what ExecuteNonQuery
    ''' returns. The column list, the VALUES placeholders, the args names and the arg2 values are
    ''' four parallel lists of 48 entries, so adding or moving a column means editing all four at
    ''' the same position, or values land in the wrong columns.
    ''' </summary>
    Function InsertConfiguracion(ByVal RelojInfo As CLS_RelojInfo) As Integer
        Try

            Dim StrSql As String
            StrSql = "insert into dbRECONFIG(CLAVE_RELOJ,mensaje,tolerancia_entrada,tolerancia_retardo,ret_para_falta,tiempo_entre_chk,CLAVE_AUSENTISMO,CLAVE_RETARDOS,CLAVE_HRS_EXTRA,CLAVE_PRIMA_DOM,CLAVE_DIAS_FEST,CLAVE_OMISION,ID_LECTOR,ip,puerto,msj_personal,msj_vencimiento,msj_cumpleanios,msj_aniversario,dias_anticipa,HORAS_CORTEDIA,driver_lector,desc_reloj,mostrar_registros,modelo_lector,tomar_fecha,enter_automatico,digitos_clave,HABILITAR_CONEC,PC_RELOJ,PC_IP,NOMBRE_SQL,USUARIO_SQL,PASS_SQL,BASE_DATOS,clave_empresa,reloj_activado,nombre_pc,ORIGEN_SALIDA,VERIFICA_CONEXION,VERIFICA_TIEMPO,TIEMPO_MENSAJES,MENSAJE_SALIDA,msj_festividades,origen_operacion,TRANSFER_AUTO,TRANSFER_HORAS,HORARIO_NOCTURNO) "
            ' Some placeholders differ from their column names, such as @horascortedias for
            ' HORAS_CORTEDIA, @driverlector for driver_lector and @reloj_activo for
            ' reloj_activado. They only need to match the spelling in args.
            StrSql = StrSql & "values (@CLAVE_RELOJ,@mensaje,@tolerancia_entrada,@tolerancia_retardo,@ret_para_falta,@tiempo_entre_chk,@CLAVE_AUSENTISMO,@CLAVE_RETARDOS,@CLAVE_HRS_EXTRA,@CLAVE_PRIMA_DOM,@CLAVE_DIAS_FEST,@CLAVE_OMISION,@ID_LECTOR,@ip,@puerto,@msj_personal,@msj_vencimiento,@msj_cumpleanios,@msj_aniversario,@dias_anticipa,@horascortedias,@driverlector,@desc_reloj,@mostrar_registros,@modelo_lector,@tomar_fecha,@enter_automatico,@digitos_clave,@HABILITAR_CONEC,@PC_RELOJ,@PC_IP,@NOMBRE_SQL,@USUARIO_SQL,@PASS_SQL,@BASE_DATOS,@clave_empresa,@reloj_activo,@nombre_pc,@origen_salida,@VERIFICA_CONEXION,@VERIFICA_TIEMPO,@TIEMPO_MENSAJES,@MENSAJE_SALIDA, @msj_festividades, @origen_operacion, @transfer_auto, @transfer_horas, @horario_nocturno)"
            Dim args() As String = {"@CLAVE_RELOJ", "@mensaje", "@tolerancia_entrada", "@tolerancia_retardo", "@ret_para_falta", "@tiempo_entre_chk", "@CLAVE_AUSENTISMO", "@CLAVE_RETARDOS", "@CLAVE_HRS_EXTRA", "@CLAVE_PRIMA_DOM", "@CLAVE_DIAS_FEST", "@CLAVE_OMISION", "@ID_LECTOR", "@ip", "@puerto", "@msj_personal", "@msj_vencimiento", "@msj_cumpleanios", "@msj_aniversario", "@dias_anticipa", "@horascortedias", "@driverlector", "@desc_reloj", "@mostrar_registros", "@modelo_lector", "@tomar_fecha", "@enter_automatico", "@digitos_clave", "@HABILITAR_CONEC", "@PC_RELOJ", "@PC_IP", "@NOMBRE_SQL", "@USUARIO_SQL", "@PASS_SQL", "@BASE_DATOS", "@clave_empresa", "@reloj_activo", "@nombre_pc", "@origen_salida", "@VERIFICA_CONEXION", "@VERIFICA_TIEMPO", "@TIEMPO_MENSAJES", "@MENSAJE_SALIDA", "@msj_festividades", "@origen_operacion", "@transfer_auto", "@transfer_horas", "@horario_nocturno"}
            Dim arg2() As Object
            With RelojInfo
                ' DescripcionReloj is the only value trimmed on the way in, so the other strings
                ' are stored with whatever spaces the object carries, and a Nothing
                ' DescripcionReloj stops the insert with an exception.
                arg2 = _
                            {.Clave, .Mensaje, .ToleranciaEntrada, .ToleranciaRetardo, .RetardosFalta, .TiempoEntreChecada, _
                             .ClaveAusentismos, .ClaveRetardos, .ClaveHorasExtras, .ClavePrimaDominical, .ClaveFestivo, .ClaveOmision, _
                             .IdLector, .Ip, .Puerto, .ShowMensajePersonal, .ShowMensajeVencimiento, .ShowMensajeCumpleanios, _
                             .ShowMensajeAniversario, .VencimientoDiasAnticipo, .HorasCorteDia, .DriverLector, .DescripcionReloj.Trim, .MostrarRegistros, .ModeloLector, .TomarFecha, .EnterAuto, _
                             .DigitosClave, .HabilitaConec, .PcReloj, .PcIP, .NombreSQL, .UsuarioSQL, .PassSQL, .BaseDatos, _
                             .ClaveEmpresa, .Reloj_Activo, .Nombre_Pc, .OrigenSalida, .Verifica_Conexcion, .Verifica_Tiempo, .Tiempo_Mensajes, .Mensaje_Salida, .ShowMensajeFestividades, .Origen_Operacion, .Transfer_auto, .Transfer_Horas, .Horario_Nocturno}
            End With

            Return ExecuteNonQuery(StrSql, args, arg2)

        Catch ex As Exception
            Throw New Exception("InsertConfiguracion: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rewrites every configurable column of one dbRECONFIG row from a CLS_RelojInfo. The row is
    ''' found by the trimmed Clave and ClaveEmpresa of the same object.
    ''' </summary>
    Function UpdateConfiguracion(ByVal RelojInfo As CLS_RelojInfo) As Integer
        Try
            Dim StrSql As String
            ' clave_empresa is not in the SET list, so this method never changes a clock's
            ' company. CLAVE_RELOJ is set to the same Clave that, trimmed, locates the row.
            StrSql = "update dbRECONFIG set CLAVE_RELOJ=@CLAVE_RELOJ,mensaje=@mensaje,tolerancia_entrada = @tolerancia_entrada,tolerancia_retardo = @tolerancia_retardo,ret_para_falta = @ret_para_falta,tiempo_entre_chk = @tiempo_entre_chk,CLAVE_AUSENTISMO = @CLAVE_AUSENTISMO,CLAVE_RETARDOS = @CLAVE_RETARDOS,CLAVE_HRS_EXTRA = @CLAVE_HRS_EXTRA,CLAVE_PRIMA_DOM = @CLAVE_PRIMA_DOM,CLAVE_DIAS_FEST = @CLAVE_DIAS_FEST,CLAVE_OMISION = @CLAVE_OMISION,ID_LECTOR = @ID_LECTOR,ip = @ip,puerto = @puerto,msj_personal = @msj_personal,msj_vencimiento = @msj_vencimiento,msj_cumpleanios = @msj_cumpleanios,msj_aniversario = @msj_aniversario,dias_anticipa=@dias_anticipa, HORAS_CORTEDIA = @horascortedia, driver_lector = @driverlector, desc_reloj = @desc_reloj, mostrar_registros = @mostrar_registros, modelo_lector = @modelo_lector, tomar_fecha = @tomar_fecha, enter_automatico = @enter_automatico, digitos_clave = @digitos_clave, HABILITAR_CONEC = @HABILITAR_CONEC, PC_RELOJ = @PC_RELOJ, PC_IP = @PC_IP, NOMBRE_SQL = @NOMBRE_SQL, USUARIO_SQL = @USUARIO_SQL, PASS_SQL = @PASS_SQL, BASE_DATOS = @BASE_DATOS, reloj_activado = @reloj_activo, nombre_pc = @nombre_pc, origen_salida = @origen_salida, VERIFICA_CONEXION = @VERIFICA_CONEXION, VERIFICA_TIEMPO = @VERIFICA_TIEMPO, TIEMPO_MENSAJES = @TIEMPO_MENSAJES, MENSAJE_SALIDA = @MENSAJE_SALIDA, msj_festividades = @msj_festividades, origen_operacion = @origen_operacion, TRANSFER_AUTO = @transfer_auto, TRANSFER_HORAS = @transfer_horas, HORARIO_NOCTURNO = @horario_nocturno where (CLAVE_RELOJ=@WHERE_CLAVE_RELOJ) and (clave_empresa =@WHERE_CLAVE_EMPRESA)"
            ' Here the placeholder for HORAS_CORTEDIA is spelled @horascortedia, without the final
            ' s used by the insert, and each statement must stay consistent with its own list. The
            ' two WHERE names come last, so their values are the last two entries of arg2.
            Dim args() As String = {"@CLAVE_RELOJ", "@mensaje", "@tolerancia_entrada", "@tolerancia_retardo", "@ret_para_falta", "@tiempo_entre_chk", "@CLAVE_AUSENTISMO", "@CLAVE_RETARDOS", "@CLAVE_HRS_EXTRA", "@CLAVE_PRIMA_DOM", "@CLAVE_DIAS_FEST", "@CLAVE_OMISION", "@ID_LECTOR", "@ip", "@puerto", "@msj_personal", "@msj_vencimiento", "@msj_cumpleanios", "@msj_aniversario", "@dias_anticipa", "@horascortedia", "@driverlector", "@desc_reloj", "@mostrar_registros", "@modelo_lector", "@tomar_fecha", "@enter_automatico", "@digitos_clave", "@HABILITAR_CONEC", "@PC_RELOJ", "@PC_IP", "@NOMBRE_SQL", "@USUARIO_SQL", "@PASS_SQL", "@BASE_DATOS", "@reloj_activo", "@nombre_pc", "@origen_salida", "@VERIFICA_CONEXION", "@VERIFICA_TIEMPO", "@TIEMPO_MENSAJES", "@MENSAJE_SALIDA", "@msj_festividades", "@origen_operacion", "@transfer_auto", "@transfer_horas", "@horario_nocturno", "@WHERE_CLAVE_RELOJ", "@WHERE_CLAVE_EMPRESA"}
            Dim arg2() As Object
            With RelojInfo
                arg2 = _
                            {.Clave, .Mensaje, .ToleranciaEntrada, .ToleranciaRetardo, .RetardosFalta, .TiempoEntreChecada, _
                             .ClaveAusentismos, .ClaveRetardos, .ClaveHorasExtras, .ClavePrimaDominical, .ClaveFestivo, .ClaveOmision, _
                             .IdLector, .Ip, .Puerto, .ShowMensajePersonal, .ShowMensajeVencimiento, .ShowMensajeCumpleanios, _
                             .ShowMensajeAniversario, .VencimientoDiasAnticipo, .HorasCorteDia, .DriverLector, .DescripcionReloj.Trim, .MostrarRegistros, .ModeloLector, .TomarFecha, .EnterAuto, _
                             .DigitosClave, .HabilitaConec, .PcReloj, .PcIP, .NombreSQL, .UsuarioSQL, .PassSQL, .BaseDatos, _
                             .Reloj_Activo, .Nombre_Pc, .OrigenSalida, .Verifica_Conexcion, .Verifica_Tiempo, .Tiempo_Mensajes, .Mensaje_Salida, .ShowMensajeFestividades, .Origen_Operacion, .Transfer_auto, .Transfer_Horas, .Horario_Nocturno, _
                             .Clave.Trim, .ClaveEmpresa.Trim}
            End With

            ' When the key pair matches no row, nothing is written; this method never inserts, so
            ' a new clock has to go through InsertConfiguracion.
            Return ExecuteNonQuery(StrSql, args, arg2)

        Catch ex As Exception
            Throw New Exception("UpdateConfiguracion: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deletes the configuration row by its numeric ID alone, whatever company it belongs to. Check
    ''' rows in dbTBCHECA that use the same clock key are not touched by this statement.
    ''' </summary>
    Function DeleteConfiguracion(ByVal RelojId As Integer) As Integer
        Try

            Dim StrSql As String
            StrSql = "delete from dbRECONFIG where (ID=@ID)"
            Dim args() As String = {"@ID"}
            Dim arg2() As Object = {RelojId}
            Return ExecuteNonQuery(StrSql, args, arg2)

        Catch ex As Exception
            Throw New Exception(ex.Message & "")
        End Try
    End Function


    ''' <summary>
    ''' Deletes by ID only when the row also belongs to the trimmed company, so an ID from another
    ''' company deletes nothing and the helper's result reflects that.
    ''' </summary>
    Function DeleteConfiguracionByEmpresa(empresa As String, RelojId As Integer) As Integer

        Try

            Dim StrSql As String
            StrSql = "delete from dbRECONFIG where (clave_empresa = @EMPRESA) and (ID=@ID)"
            Dim args() As String = {"@ID", "@EMPRESA"}
            Dim arg2() As Object = {RelojId, empresa.Trim}
            Return ExecuteNonQuery(StrSql, args, arg2)

        Catch ex As Exception

            Throw New Exception(ex.Message & "")

        End Try

    End Function

    ''' <summary>
    ''' Loads the first dbRECONFIG row with this clock key into a new CLS_RelojInfo. When no row
    ''' matches, the function ends without a Return and so gives back Nothing. The query ignores
    ''' company, so if several companies share the key only the first row the server returns is
    ''' used.
    ''' </summary>
    Function GetConfiguracionReloj(ByVal ClaveReloj As String) As CLS_RelojInfo
        Try
            Dim StrSql As String
            StrSql = "select * from dbRECONFIG where (CLAVE_RELOJ=@CLAVE_RELOJ);"
            Dim args() As String = {"@CLAVE_RELOJ"}
            Dim argv2() As Object = {ClaveReloj}
            Dim dt As New DataTable
            dt = ExecuteDatatable(StrSql, args, argv2)
            If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then

                Dim row As DataRow = dt.Rows(0)
                Dim RelojInfo As New CLS_RelojInfo
                RelojInfo.Id = CType(row.Item("ID"), Integer)
                ' Clave is copied from the argument, not from the row, so it keeps the caller's
                ' spelling and spacing.
                RelojInfo.Clave = ClaveReloj
                RelojInfo.Mensaje = row.Item("mensaje").ToString
                RelojInfo.ToleranciaEntrada = CType(row.Item("tolerancia_entrada"), Integer)
                RelojInfo.ToleranciaRetardo = CType(row.Item("tolerancia_retardo"), Integer)
                RelojInfo.RetardosFalta = CType(row.Item("ret_para_falta"), Integer)
                RelojInfo.TiempoEntreChecada = CType(row.Item("tiempo_entre_chk"), Integer)
                RelojInfo.ClaveEmpresa = row.Item("CLAVE_EMPRESA").ToString
                RelojInfo.ClaveAusentismos = row.Item("CLAVE_AUSENTISMO").ToString
                RelojInfo.ClaveRetardos = row.Item("CLAVE_RETARDOS").ToString
                RelojInfo.ClaveHorasExtras = row.Item("CLAVE_HRS_EXTRA").ToString
                RelojInfo.ClavePrimaDominical = row.Item("CLAVE_PRIMA_DOM").ToString
                RelojInfo.ClaveFestivo = row.Item("CLAVE_DIAS_FEST").ToString
                RelojInfo.ClaveOmision = row.Item("CLAVE_OMISION").ToString
                RelojInfo.IdLector = CType(row.Item("ID_LECTOR"), Integer)
                RelojInfo.Ip = row.Item("ip").ToString
                RelojInfo.Puerto = row.Item("puerto").ToString
                ' The ToString reads above turn NULL into an empty string, and these flags turn
                ' NULL into 0. The plain CType conversions further down have no NULL guard, so a
                ' NULL in any of those columns raises an exception, which the catch rethrows as
                ' its message.
                RelojInfo.ShowMensajePersonal = IIf(Not IsDBNull(row.Item("msj_personal")), row.Item("msj_personal"), 0)
                RelojInfo.ShowMensajeVencimiento = IIf(Not IsDBNull(row.Item("msj_vencimiento")), row.Item("msj_vencimiento"), 0)
                RelojInfo.ShowMensajeCumpleanios = IIf(Not IsDBNull(row.Item("msj_cumpleanios")), row.Item("msj_cumpleanios"), 0)
                RelojInfo.ShowMensajeAniversario = IIf(Not IsDBNull(row.Item("msj_aniversario")), row.Item("msj_aniversario"), 0)
                RelojInfo.ShowMensajeFestividades = IIf(Not IsDBNull(row.Item("msj_festividades")), row.Item("msj_festividades"), 0)
                ' A NULL advance-days value loads as 3, and a NULL HORAS_CORTEDIA loads as 12.
                RelojInfo.VencimientoDiasAnticipo = IIf(Not IsDBNull(row.Item("dias_anticipa")), row.Item("dias_anticipa"), 3)
                RelojInfo.HorasCorteDia = IIf(Not IsDBNull(row.Item("HORAS_CORTEDIA")), row.Item("HORAS_CORTEDIA"), 12)
                RelojInfo.DriverLector = CType(row.Item("driver_lector"), Integer)
                RelojInfo.DescripcionReloj = CType(row.Item("desc_reloj"), String)
                RelojInfo.MostrarRegistros = CType(row.Item("mostrar_registros"), Integer)
                RelojInfo.ModeloLector = CType(row.Item("modelo_lector"), Integer)
                RelojInfo.TomarFecha = CType(row.Item("tomar_fecha"), Integer)
                RelojInfo.EnterAuto = CType(row.Item("enter_automatico"), Integer)
                RelojInfo.DigitosClave = CType(row.Item("DIGITOS_CLAVE"), Integer)
                RelojInfo.HabilitaConec = CType(row.Item("HABILITAR_CONEC"), Boolean)
                RelojInfo.PcReloj = CType(row.Item("PC_RELOJ"), String)
                RelojInfo.PcIP = CType(row.Item("PC_IP"), String)
                RelojInfo.NombreSQL = CType(row.Item("NOMBRE_SQL"), String)
                RelojInfo.UsuarioSQL = CType(row.Item("USUARIO_SQL"), String)
                RelojInfo.PassSQL = CType(row.Item("PASS_SQL"), String)
                RelojInfo.BaseDatos = CType(row.Item("BASE_DATOS"), String)
                RelojInfo.OrigenSalida = CType(row.Item("ORIGEN_SALIDA"), Integer)
                RelojInfo.Verifica_Conexcion = CType(row.Item("VERIFICA_CONEXION"), String)
                RelojInfo.Verifica_Tiempo = CType(row.Item("VERIFICA_TIEMPO"), String)
                RelojInfo.Tiempo_Mensajes = CType(row.Item("TIEMPO_MENSAJES"), Integer)
                RelojInfo.Mensaje_Salida = CType(row.Item("MENSAJE_SALIDA"), String)
                RelojInfo.Origen_Operacion = CType(row.Item("ORIGEN_OPERACION"), Integer)
                RelojInfo.Transfer_auto = CType(row.Item("TRANSFER_AUTO"), String)
                RelojInfo.Transfer_Horas = CType(row.Item("TRANSFER_HORAS"), Integer)
                ' HORARIO_NOCTURNO is converted directly to Date, so the column must hold a
                ' date/time value for the load to succeed.
                RelojInfo.Horario_Nocturno = CType(row.Item("HORARIO_NOCTURNO"), Date)

                Return RelojInfo
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message & "")
        End Try
    End Function


    ''' <summary>
    ''' Uses the same row-to-object mapping as GetConfiguracionReloj, but filters on both the
    ''' trimmed company and the trimmed clock key. Clave still gets the untrimmed argument, and the
    ''' function returns Nothing when the pair is not found.
    ''' </summary>
    Function GetConfiguracionRelojByEmpresa(empresa As String, ClaveReloj As String) As CLS_RelojInfo
        Try
            Dim StrSql As String
            StrSql = "select * from dbRECONFIG where (clave_empresa = @EMPRESA) and (CLAVE_RELOJ = @CLAVE_RELOJ);"
            Dim args() As String = {"@EMPRESA", "@CLAVE_RELOJ"}
            Dim argv2() As Object = {empresa.Trim, ClaveReloj.Trim}
            Dim dt As New DataTable
            dt = ExecuteDatatable(StrSql, args, argv2)
            If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then

                Dim row As DataRow = dt.Rows(0)
                Dim RelojInfo As New CLS_RelojInfo
                RelojInfo.Id = CType(row.Item("ID"), Integer)
                RelojInfo.Clave = ClaveReloj
                RelojInfo.Mensaje = row.Item("mensaje").ToString
                RelojInfo.ToleranciaEntrada = CType(row.Item("tolerancia_entrada"), Integer)
                RelojInfo.ToleranciaRetardo = CType(row.Item("tolerancia_retardo"), Integer)
                RelojInfo.RetardosFalta = CType(row.Item("ret_para_falta"), Integer)
                RelojInfo.TiempoEntreChecada = CType(row.Item("tiempo_entre_chk"), Integer)
                RelojInfo.ClaveEmpresa = row.Item("CLAVE_EMPRESA").ToString
                RelojInfo.ClaveAusentismos = row.Item("CLAVE_AUSENTISMO").ToString
                RelojInfo.ClaveRetardos = row.Item("CLAVE_RETARDOS").ToString
                RelojInfo.ClaveHorasExtras = row.Item("CLAVE_HRS_EXTRA").ToString
                RelojInfo.ClavePrimaDominical = row.Item("CLAVE_PRIMA_DOM").ToString
                RelojInfo.ClaveFestivo = row.Item("CLAVE_DIAS_FEST").ToString
                RelojInfo.ClaveOmision = row.Item("CLAVE_OMISION").ToString
                RelojInfo.IdLector = CType(row.Item("ID_LECTOR"), Integer)
                RelojInfo.Ip = row.Item("ip").ToString
                RelojInfo.Puerto = row.Item("puerto").ToString
                RelojInfo.ShowMensajePersonal = IIf(Not IsDBNull(row.Item("msj_personal")), row.Item("msj_personal"), 0)
                RelojInfo.ShowMensajeVencimiento = IIf(Not IsDBNull(row.Item("msj_vencimiento")), row.Item("msj_vencimiento"), 0)
                RelojInfo.ShowMensajeCumpleanios = IIf(Not IsDBNull(row.Item("msj_cumpleanios")), row.Item("msj_cumpleanios"), 0)
                RelojInfo.ShowMensajeAniversario = IIf(Not IsDBNull(row.Item("msj_aniversario")), row.Item("msj_aniversario"), 0)
                RelojInfo.ShowMensajeFestividades = IIf(Not IsDBNull(row.Item("msj_festividades")), row.Item("msj_festividades"), 0)
                RelojInfo.VencimientoDiasAnticipo = IIf(Not IsDBNull(row.Item("dias_anticipa")), row.Item("dias_anticipa"), 3)
                RelojInfo.HorasCorteDia = IIf(Not IsDBNull(row.Item("HORAS_CORTEDIA")), row.Item("HORAS_CORTEDIA"), 12)
                RelojInfo.DriverLector = CType(row.Item("driver_lector"), Integer)
                RelojInfo.DescripcionReloj = CType(row.Item("desc_reloj"), String)
                RelojInfo.MostrarRegistros = CType(row.Item("mostrar_registros"), Integer)
                RelojInfo.ModeloLector = CType(row.Item("modelo_lector"), Integer)
                RelojInfo.TomarFecha = CType(row.Item("tomar_fecha"), Integer)
                RelojInfo.EnterAuto = CType(row.Item("enter_automatico"), Integer)
                RelojInfo.DigitosClave = CType(row.Item("DIGITOS_CLAVE"), Integer)
                RelojInfo.HabilitaConec = CType(row.Item("HABILITAR_CONEC"), Boolean)
                RelojInfo.PcReloj = CType(row.Item("PC_RELOJ"), String)
                RelojInfo.PcIP = CType(row.Item("PC_IP"), String)
                RelojInfo.NombreSQL = CType(row.Item("NOMBRE_SQL"), String)
                RelojInfo.UsuarioSQL = CType(row.Item("USUARIO_SQL"), String)
                RelojInfo.PassSQL = CType(row.Item("PASS_SQL"), String)
                RelojInfo.BaseDatos = CType(row.Item("BASE_DATOS"), String)
                RelojInfo.OrigenSalida = CType(row.Item("ORIGEN_SALIDA"), Integer)
                RelojInfo.Verifica_Conexcion = CType(row.Item("VERIFICA_CONEXION"), String)
                RelojInfo.Verifica_Tiempo = CType(row.Item("VERIFICA_TIEMPO"), String)
                RelojInfo.Tiempo_Mensajes = CType(row.Item("TIEMPO_MENSAJES"), Integer)
                RelojInfo.Mensaje_Salida = CType(row.Item("MENSAJE_SALIDA"), String)
                RelojInfo.Origen_Operacion = CType(row.Item("ORIGEN_OPERACION"), Integer)
                RelojInfo.Transfer_auto = CType(row.Item("TRANSFER_AUTO"), String)
                RelojInfo.Transfer_Horas = CType(row.Item("TRANSFER_HORAS"), Integer)
                RelojInfo.Horario_Nocturno = CType(row.Item("HORARIO_NOCTURNO"), Date)

                Return RelojInfo
            End If
        Catch ex As Exception
            ' Failures here carry a DAL. prefix with the method name, unlike
            ' GetConfiguracionReloj, which passes the bare message.
            Throw New Exception("DAL.GetConfiguracionRelojByEmpresa: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the activation value and PC name on every dbRECONFIG row with this clock key, across
    ''' all companies. NombrePc &amp; "" and CveRel &amp; "" turn Nothing into an empty string,
    ''' while Valor.Trim needs a value that is not Nothing.
    ''' </summary>
    Function GrabaRelojSelActivo(ByVal CveRel As String, ByVal Valor As String, ByVal NombrePc As String) As DataTable
        Try

            Dim StrSql As String
            StrSql = "update dbRECONFIG set RELOJ_ACTIVADO = @VALOR, NOMBRE_PC = @NOMBRE_PC where (clave_reloj = @CLAVE_RELOJ)"
            Dim args() As String = {"@VALOR", "@NOMBRE_PC", "@CLAVE_RELOJ"}
            Dim arg2() As Object = {Valor.Trim, NombrePc & "", CveRel & ""}

            ' The UPDATE is sent through ExecuteDatatable, so the caller receives a DataTable
            ' rather than an affected-row count.
            Return ExecuteDatatable(StrSql, args, arg2)

        Catch ex As Exception
            Throw New Exception("GrabaRelojSelActivo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Stores the selected clock key in dtRELOJSEL. The UPDATE has no WHERE clause, so it rewrites
    ''' CLAVE in every row of that table, and if the table has no rows nothing is stored.
    ''' </summary>
    Public Function GrabaRelojSeleccionado(ByVal CveRel As String) As DataTable
        Try

            Dim StrSql As String
            StrSql = "UPDATE dtRELOJSEL SET CLAVE = @CLAVE"
            Dim args() As String = {"@CLAVE"}
            Dim arg2() As Object = {CveRel.Trim}

            Return ExecuteDatatable(StrSql, args, arg2)

        Catch ex As Exception
            Throw New Exception("GrabaRelojSeleccionado : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Reads back the CLAVE column written by GrabaRelojSeleccionado, with no filter, so every row
    ''' of dtRELOJSEL comes back and an empty table means nothing was ever stored.
    ''' </summary>
    Public Function GetRelojSeleccionado() As DataTable
        Try

            Dim StrSql As String
            StrSql = "SELECT CLAVE FROM dtRELOJSEL"

            Return ExecuteDatatable(StrSql, Nothing, Nothing)

        Catch ex As Exception
            Throw New Exception("GetRelojSeleccionado : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns every configuration of every company, sorted by clock key, with all columns as the
    ''' table defines them.
    ''' </summary>
    Function GetConfiguracionesReloj() As DataTable
        Try
            Dim StrSql As String
            StrSql = "select * from dbRECONFIG order by clave_reloj"
            Return ExecuteDatatable(StrSql, Nothing, Nothing)
        Catch ex As Exception
            Throw New Exception(ex.Message & "")
        End Try
    End Function

    Function GetConfiguracionesRelojByEmpresa(CveEmp As String) As DataTable
        Try
            Dim StrSql As String
            StrSql = "SELECT * FROM dbRECONFIG WHERE ((CLAVE_EMPRESA = @CVEEMP) OR (@CVEEMP = '*')) ORDER BY clave_reloj"
            Dim args() As String = {"@CVEEMP"}
            Dim arg2() As Object = {CveEmp.Trim}
            Return ExecuteDatatable(StrSql, args, arg2)
        Catch ex As Exception
            Throw New Exception(ex.Message & "")
        End Try
    End Function

    ''' <summary>
    ''' Lists the companies in dbENC102 with the columns renamed to CLAVE and DESCRIPCION, unsorted
    ''' and unfiltered.
    ''' </summary>
    Function GetEmpresasReloj() As DataTable
        Try
            Dim StrSql As String


            StrSql = "SELECT cve153 AS CLAVE, txt204 AS DESCRIPCION FROM dbENC102 "
            Return ExecuteDatatable(StrSql, Nothing, Nothing)
        Catch ex As Exception
            Throw New Exception(ex.Message & "")
        End Try
    End Function

    ''' <summary>
    ''' Estado = "*" returns all configurations and leaves both arrays as Nothing; any other value
    ''' is trimmed and compared with reloj_activado. The "*" test runs before Trim, so " *" is
    ''' treated as a literal state rather than as all.
    ''' </summary>
    Function GetConfiguracionesRelojActivos(ByVal Estado As String) As DataTable
        Try
            Dim StrSql As String
            Dim args() As String = Nothing
            Dim arg2() As Object = Nothing
            If Estado = "*" Then
                StrSql = "select * from dbRECONFIG order by clave_reloj"
            Else
                StrSql = "select * from dbRECONFIG where (reloj_activado = @ESTADO) order by clave_reloj"
                args = {"@ESTADO"}
                arg2 = {Estado.Trim}
            End If

            Return ExecuteDatatable(StrSql, args, arg2)
        Catch ex As Exception
            Throw New Exception(ex.Message & "")
        End Try
    End Function

#End Region

#Region "Funciones para los referente al reloj"
    ''' <summary>
    ''' Writes one check to dbTBCHECA. When OrigenSal is 1, Tipo is 2 and IdUltEntrada is not 0, the
    ''' new row gets its own Fecha as fecha_origen, and the earlier entry row's fecha_origen is then
    ''' overwritten with that same Fecha. In every other case a single insert uses FechaOrigen. VB's
    ''' And evaluates all three tests, and all must hold for the paired path.
    ''' </summary>
    Public Function InsertRegistroChecada(ByVal ChecadaInfo As CLS_ChecadaInfo) As Integer
        Try

            Dim StrSql As String
            Dim args() As String
            Dim arg2() As Object

            If ChecadaInfo.OrigenSal = 1 And ChecadaInfo.Tipo = 2 And ChecadaInfo.IdUltEntrada <> 0 Then
                StrSql = "insert into dbTBCHECA(CLAVE_TRABAJADOR,FECHA,fecha_origen,hora,tipo,descripcion,CLAVE_RELOJ,CLAVE_TURNO,CLAVE_TURNO_ORIGEN,autoriza,secuencia,clave_empresa) "
                StrSql = StrSql & "values (@CLAVE_TRABAJADOR,@FECHA,@fecha_origen,@hora,@tipo,@descripcion,@CLAVE_RELOJ,@CLAVE_TURNO,@CLAVE_TURNO_ORIGEN,@autoriza,@secuencia,@cveempresa)"
                args = {"@CLAVE_TRABAJADOR", "@FECHA", "@fecha_origen", "@hora", "@tipo", "@descripcion", "@CLAVE_RELOJ", "@CLAVE_TURNO", "@CLAVE_TURNO_ORIGEN", "@autoriza", "@secuencia", "cveempresa"}
                With ChecadaInfo
                    ' Dates are sent as "MM/dd/yyyy HH:mm:ss" strings, so the server turns them
                    ' back into dates using its own date-format setting. CLAVE_RELOJ takes
                    ' ClaveLector, and CLAVE_TURNO_ORIGEN is always written as an empty string.
                    arg2 = {.ClaveTrabajador, .Fecha.ToString("MM/dd/yyyy HH:mm:ss"), .Fecha.ToString("MM/dd/yyyy HH:mm:ss"), .Hora, .Tipo, .Descripcion, .ClaveLector, .ClaveTurno, "", .Autoriza, .Secuencia, .ClaveEmpresa}
                End With

                Dim nRegistros As Integer

                ' This count is overwritten by the update below, so the paired path returns the
                ' result of the entry-row update, not of the insert.
                nRegistros = ExecuteNonQuery(StrSql, args, arg2)

                'Actualizamos la fecha de origen en el registro de la Entrada
                StrSql = "update dbTBCHECA set fecha_origen=@fecha where (id=" & ChecadaInfo.IdUltEntrada & ")"
                ' Only the new date travels as a parameter here; the entry row's id is already
                ' part of the SQL text built on the line above.
                args = {"@fecha"}
                With ChecadaInfo
                    arg2 = {.Fecha.ToString("MM/dd/yyyy HH:mm:ss")}
                End With
                nRegistros = ExecuteNonQuery(StrSql, args, arg2)
                ' The insert and the update are separate calls, so if the update fails the new
                ' exit row stays inserted and the entry row keeps its old fecha_origen.
                Return nRegistros
            Else
                StrSql = "insert into dbTBCHECA(CLAVE_TRABAJADOR,FECHA,fecha_origen,hora,tipo,descripcion,CLAVE_RELOJ,CLAVE_TURNO,CLAVE_TURNO_ORIGEN,autoriza,secuencia,clave_empresa) "
                StrSql = StrSql & "values (@CLAVE_TRABAJADOR,@FECHA,@fecha_origen,@hora,@tipo,@descripcion,@CLAVE_RELOJ,@CLAVE_TURNO,@CLAVE_TURNO_ORIGEN,@autoriza,@secuencia,@cveempresa)"
                args = {"@CLAVE_TRABAJADOR", "@FECHA", "@fecha_origen", "@hora", "@tipo", "@descripcion", "@CLAVE_RELOJ", "@CLAVE_TURNO", "@CLAVE_TURNO_ORIGEN", "@autoriza", "@secuencia", "cveempresa"}
                With ChecadaInfo
                    ' In the single-insert path fecha_origen comes from FechaOrigen rather than
                    ' Fecha, so the caller decides which date the check is filed under.
                    arg2 = {.ClaveTrabajador, .Fecha.ToString("MM/dd/yyyy HH:mm:ss"), .FechaOrigen.ToString("MM/dd/yyyy HH:mm:ss"), .Hora, .Tipo, .Descripcion, .ClaveLector, .ClaveTurno, "", .Autoriza, .Secuencia, .ClaveEmpresa}
                End With
                Return ExecuteNonQuery(StrSql, args, arg2)
            End If

        Catch ex As Exception
            Throw New Exception("InsertRegistroChecada: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors InsertRegistroChecada against dbTBCHECA_CAP, including the paired-exit branch that
    ''' rewrites the entry row's fecha_origen. Each row it inserts gets TRANSFER_REGISTRO set to
    ''' "NO", the last value in arg2.
    ''' </summary>
    Public Function InsertRegistroChecada_Cap(ByVal ChecadaInfo As CLS_ChecadaInfo) As Integer
        Try

            Dim StrSql As String
            Dim args() As String
            Dim arg2() As Object

            If ChecadaInfo.OrigenSal = 1 And ChecadaInfo.Tipo = 2 And ChecadaInfo.IdUltEntrada <> 0 Then
                StrSql = "insert into dbTBCHECA_CAP(CLAVE_TRABAJADOR,FECHA,fecha_origen,hora,tipo,descripcion,CLAVE_RELOJ,CLAVE_TURNO,CLAVE_TURNO_ORIGEN,autoriza,secuencia,clave_empresa,TRANSFER_REGISTRO) "
                StrSql = StrSql & "values (@CLAVE_TRABAJADOR,@FECHA,@fecha_origen,@hora,@tipo,@descripcion,@CLAVE_RELOJ,@CLAVE_TURNO,@CLAVE_TURNO_ORIGEN,@autoriza,@secuencia,@cveempresa,@transfer)"
                args = {"@CLAVE_TRABAJADOR", "@FECHA", "@fecha_origen", "@hora", "@tipo", "@descripcion", "@CLAVE_RELOJ", "@CLAVE_TURNO", "@CLAVE_TURNO_ORIGEN", "@autoriza", "@secuencia", "@cveempresa", "@transfer"}
                With ChecadaInfo
                    arg2 = {.ClaveTrabajador, .Fecha.ToString("MM/dd/yyyy HH:mm:ss"), .Fecha.ToString("MM/dd/yyyy HH:mm:ss"), .Hora, .Tipo, .Descripcion, .ClaveLector, .ClaveTurno, "", .Autoriza, .Secuencia, .ClaveEmpresa, "NO"}
                End With

                Dim nRegistros As Integer

                nRegistros = ExecuteNonQuery(StrSql, args, arg2)

                'Actualizamos la fecha de origen en el registro de la Entrada
                StrSql = "update dbTBCHECA_CAP set fecha_origen=@fecha where (id=" & ChecadaInfo.IdUltEntrada & ")"
                args = {"@fecha"}
                With ChecadaInfo
                    arg2 = {.Fecha.ToString("MM/dd/yyyy HH:mm:ss")}
                End With
                ' As in the main table, the returned value is the result of this fecha_origen
                ' update, and a failure here leaves the new _CAP exit row in place.
                nRegistros = ExecuteNonQuery(StrSql, args, arg2)
                Return nRegistros
            Else
                StrSql = "insert into dbTBCHECA_CAP(CLAVE_TRABAJADOR,FECHA,fecha_origen,hora,tipo,descripcion,CLAVE_RELOJ,CLAVE_TURNO,CLAVE_TURNO_ORIGEN,autoriza,secuencia,clave_empresa,TRANSFER_REGISTRO) "
                StrSql = StrSql & "values (@CLAVE_TRABAJADOR,@FECHA,@fecha_origen,@hora,@tipo,@descripcion,@CLAVE_RELOJ,@CLAVE_TURNO,@CLAVE_TURNO_ORIGEN,@autoriza,@secuencia,@cveempresa,@transfer)"
                args = {"@CLAVE_TRABAJADOR", "@FECHA", "@fecha_origen", "@hora", "@tipo", "@descripcion", "@CLAVE_RELOJ", "@CLAVE_TURNO", "@CLAVE_TURNO_ORIGEN", "@autoriza", "@secuencia", "cveempresa", "@transfer"}
                With ChecadaInfo
                    arg2 = {.ClaveTrabajador, .Fecha.ToString("MM/dd/yyyy HH:mm:ss"), .FechaOrigen.ToString("MM/dd/yyyy HH:mm:ss"), .Hora, .Tipo, .Descripcion, .ClaveLector, .ClaveTurno, "", .Autoriza, .Secuencia, .ClaveEmpresa, "NO"}
                End With
                Return ExecuteNonQuery(StrSql, args, arg2)
            End If

        Catch ex As Exception
            Throw New Exception("InsertRegistroChecada_Cap: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Opens an entry record in dbTBCHECADAS. Fecha goes to FECHA, FechaOrigen to fecha_entrada and
    ''' Hora to hora_entrada, and the row is keyed by worker and Secuencia, the pair
    ''' InsertRegistroSalida later uses to find it.
    ''' </summary>
    Public Function InsertRegistroEntrada(ByVal ChecadaInfo As CLS_ChecadaInfo) As Integer
        Try

            Dim StrSql As String
            StrSql = "insert into dbTBCHECADAS(CLAVE_TRABAJADOR,FECHA,fecha_entrada,hora_entrada,secuencia) "
            StrSql = StrSql & "values (@CLAVE_TRABAJADOR,@FECHA,@fecha_entrada,@hora_entrada,@secuencia)"
            Dim args() As String = {"@CLAVE_TRABAJADOR", "@FECHA", "@fecha_entrada", "@hora_entrada", "@secuencia"}
            Dim arg2() As Object
            With ChecadaInfo
                ' Unlike InsertRegistroChecada, these dates are passed as typed values rather than
                ' formatted strings.
                arg2 = {.ClaveTrabajador, .Fecha, .FechaOrigen, .Hora, .Secuencia}
            End With

            Return ExecuteNonQuery(StrSql, args, arg2)

        Catch ex As Exception
            Throw New Exception("InsertRegistroEntrada: " & ex.Message)
        End Try
    End Function
    Public Function InsertRegistroEntrada_Cap(ByVal ChecadaInfo As CLS_ChecadaInfo) As Integer
        Try

            Dim StrSql As String
            StrSql = "insert into dbTBCHECADAS_CAP(CLAVE_TRABAJADOR,FECHA,fecha_entrada,hora_entrada,secuencia,TRANSFER_REGISTRO) "
            StrSql = StrSql & "values (@CLAVE_TRABAJADOR,@FECHA,@fecha_entrada,@hora_entrada,@secuencia,@transferencia)"
            Dim args() As String = {"@CLAVE_TRABAJADOR", "@FECHA", "@fecha_entrada", "@hora_entrada", "@secuencia", "@transferencia"}
            Dim arg2() As Object
            With ChecadaInfo
                arg2 = {.ClaveTrabajador, .Fecha, .FechaOrigen, .Hora, .Secuencia, "NO"}
            End With

            Return ExecuteNonQuery(StrSql, args, arg2)

        Catch ex As Exception
            Throw New Exception("InsertRegistroEntrada_Cap: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Updates rather than inserts: it sets fecha_salida and hora_salida on every dbTBCHECADAS row
    ''' matching the worker and Secuencia, and changes nothing if no such entry row exists.
    ''' </summary>
    Public Function InsertRegistroSalida(ByVal ChecadaInfo As CLS_ChecadaInfo) As Integer
        Try

            Dim StrSql As String
            StrSql = "update dbTBCHECADAS set fecha_salida=@fecha_salida, hora_salida=@hora_salida where (CLAVE_TRABAJADOR=@CLAVE_TRABAJADOR)and(secuencia=@secuencia);"
            Dim args() As String = {"@CLAVE_TRABAJADOR", "@fecha_salida", "@hora_salida", "@secuencia"}
            Dim arg2() As Object
            With ChecadaInfo
                ' Fecha is written as fecha_salida. The names are listed in a different order from
                ' the SQL, but each stays at the same index as its value.
                arg2 = {.ClaveTrabajador, .Fecha, .Hora, .Secuencia}
            End With
            Return ExecuteNonQuery(StrSql, args, arg2)

        Catch ex As Exception
            Throw New Exception("InsertRegistroSalida: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same exit update against dbTBCHECADAS_CAP. TRANSFER_REGISTRO is not touched, so it keeps the
    ''' value written when the entry was inserted.
    ''' </summary>
    Public Function InsertRegistroSalida_Cap(ByVal ChecadaInfo As CLS_ChecadaInfo) As Integer
        Try

            Dim StrSql As String
            StrSql = "update dbTBCHECADAS_CAP set fecha_salida=@fecha_salida, hora_salida=@hora_salida where (CLAVE_TRABAJADOR=@CLAVE_TRABAJADOR)and(secuencia=@secuencia);"
            Dim args() As String = {"@CLAVE_TRABAJADOR", "@fecha_salida", "@hora_salida", "@secuencia"}
            Dim arg2() As Object
            With ChecadaInfo
                arg2 = {.ClaveTrabajador, .Fecha, .Hora, .Secuencia}
            End With
            Return ExecuteNonQuery(StrSql, args, arg2)

        Catch ex As Exception
            Throw New Exception("InsertRegistroSalida_Cap: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Looks up one worker by key in dbENC77, with data from the left-joined dbENC76, dbENC70 and
    ''' dbENC73, and maps each row through the SELECT aliases into a CLS_TrabajadorInfo. The list
    ''' comes back empty, not Nothing, when no worker qualifies.
    ''' </summary>
    Public Function GetTrabajadoresActivos(ByVal ClaveTrabajador As String) As List(Of CLS_TrabajadorInfo)

        Dim StrSql As String
        Dim dt As DataTable
        Dim TrabajadorInfo As CLS_TrabajadorInfo
        Dim ListaTrabajadores As List(Of CLS_TrabajadorInfo)

        Try
            ' The last condition strips the time from both dates, so a worker whose fha90 (aliased
            ' fecha_ingreso) falls after today is left out while one starting today is included.
            ' The left joins keep the worker even when the related rows are absent, which leaves
            ' those columns NULL.
            StrSql = "SELECT kdx.cve107 as CLAVE_TRABAJADOR" & _
" ,kdx.txt91 as paterno" & _
" ,kdx.txt92 as materno" & _
" ,kdx.txt93 as nombre" & _
" ,kdx.fha90 as fecha_ingreso" & _
" ,kdx.foto" & _
 " ,kdx.cve340 as compania" & _
 " , kdx.cve111 as sucursal" & _
 " , kdx.cve109 as depto" & _
 " , kdx.cve110 as puesto" & _
 " , nomina.cve117 as TURNO" & _
" ,rh.fha146 as fecha_nacimiento" & _
" ,imss.txt110 as tipo_contrato" & _
" FROM dbENC77 kdx" & _
" left join dbENC76 rh on (kdx.num76 = rh.num_doc)" & _
"                  left join dbENC70 imss on (kdx.num74 = imss.num_doc)" & _
"                  left join dbENC73 nomina on (kdx.num75 = nomina.num_doc)" & _
" WHERE (kdx.num_doc > 0)" & _
"      and (kdx.cve107 = @CVETRAB)" & _
"      and ((DateAdd(dd, DateDiff(dd, 0, kdx.fha90), 0)) <= (DateAdd(dd, DateDiff(dd, 0, GetDate()), 0)))"
            Dim args() As String = {"@CVETRAB"}
            Dim arg2() As Object = {ClaveTrabajador.Trim}

            dt = ExecuteDatatable(StrSql, args, arg2)

            ' Each returned row becomes one list entry, so a key matched by several dbENC77 rows
            ' yields several entries.
            ListaTrabajadores = New List(Of CLS_TrabajadorInfo)
            If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then
                For Each row As DataRow In dt.Rows
                    TrabajadorInfo = New CLS_TrabajadorInfo
                    TrabajadorInfo.Clave = row.Item("CLAVE_TRABAJADOR").ToString.Trim
                    TrabajadorInfo.Nombre = IIf(Not IsDBNull(row.Item("nombre")), row.Item("nombre"), "")
                    TrabajadorInfo.Paterno = IIf(Not IsDBNull(row.Item("paterno")), row.Item("paterno"), "")
                    TrabajadorInfo.Materno = IIf(Not IsDBNull(row.Item("materno")), row.Item("materno"), "")
                    TrabajadorInfo.FechaIngreso = IIf(Not IsDBNull(row.Item("fecha_ingreso")), row.Item("fecha_ingreso"), Nothing)
                    TrabajadorInfo.FechaNacimiento = IIf(Not IsDBNull(row.Item("fecha_nacimiento")), row.Item("fecha_nacimiento"), Nothing)
                    ' A NULL contract type becomes "PERMANENTE", other NULL text columns become
                    ' empty strings, and NULL dates become Nothing.
                    TrabajadorInfo.TipoContratacion = IIf(Not IsDBNull(row.Item("tipo_contrato")), row.Item("tipo_contrato"), "PERMANENTE")
                    TrabajadorInfo.ClaveCompania = IIf(Not IsDBNull(row.Item("compania")), row.Item("compania"), "")
                    TrabajadorInfo.ClaveSucursal = IIf(Not IsDBNull(row.Item("sucursal")), row.Item("sucursal"), "")
                    TrabajadorInfo.ClaveDepartamento = IIf(Not IsDBNull(row.Item("depto")), row.Item("depto"), "")
                    TrabajadorInfo.ClavePuesto = IIf(Not IsDBNull(row.Item("puesto")), row.Item("puesto"), "")
                    TrabajadorInfo.ClaveTurno = IIf(Not IsDBNull(row.Item("TURNO")), row.Item("TURNO"), "")
                    ' The photo column is assigned as the raw column object, with Nothing when the
                    ' column is NULL.
                    If Not IsDBNull(row.Item("foto")) Then
                        TrabajadorInfo.Imagen = row.Item("foto")
                    Else
                        TrabajadorInfo.Imagen = Nothing
                    End If
                    ListaTrabajadores.Add(TrabajadorInfo)
                Next
            End If

            Return ListaTrabajadores
        Catch ex As Exception
            Throw New Exception("GetTrabajadoresActivos" & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Returns, for every worker, each dbTBCHECA row whose fecha equals that worker's latest fecha,
    ''' so two rows sharing that exact value both come back. The result is ordered by worker key
    ''' only.
    ''' </summary>
    Public Function GetLastCheckInCkeckOut() As DataTable
        Try
            Dim StrSql As String

            StrSql = "SELECT t1.* FROM dbTBCHECA t1 WHERE t1.fecha=(SELECT MAX(t2.fecha) FROM dbTBCHECA t2 WHERE (t2.CLAVE_TRABAJADOR=t1.CLAVE_TRABAJADOR)) /*and (t1.fecha<@fecha)*/ ORDER BY t1.CLAVE_TRABAJADOR"
            Return ExecuteDatatable(StrSql, Nothing, Nothing)
        Catch ex As Exception
            Throw New Exception("GetLastCheckInCkeckOut" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the dbTRAHISCO rows for one worker whose fecha_final equals that worker's latest
    ''' fecha_final; CveTrab &amp; "" turns a Nothing key into an empty string instead of failing.
    ''' </summary>
    Public Function GetLastContratosTable(ByVal CveTrab As String) As DataTable
        Try
            Dim StrSql As String

            StrSql = "SELECT t1.* FROM dbTRAHISCO t1 WHERE t1.fecha_final=(SELECT MAX(t2.fecha_final) FROM dbTRAHISCO t2 WHERE (t2.CLAVE_TRABAJADOR=t1.CLAVE_TRABAJADOR))" & _
                     "       and (t1.clave_trabajador = @CVETRAB)" & _
                     "ORDER BY t1.CLAVE_TRABAJADOR"
            Dim args() As String = {"@CVETRAB"}
            Dim arg2() As Object = {CveTrab & ""}
            Return ExecuteDatatable(StrSql, args, arg2)
        Catch ex As Exception
            Throw New Exception("GetLastContratos" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the movement list for one clock from dbTBCHECA joined to dbENC77 on worker and
    ''' company, keeping only rows whose cve343 is 'SI', newest id first. MostrarRegistros picks the
    ''' period: 0 the current year, 1 the current two-month block, 2 the first month of that block,
    ''' and 3 the day of the clock's latest check.
    ''' </summary>
    Public Function GetMovimientosDia(ByVal ClaveReloj As String, ByVal MostrarRegistros As Integer) As DataTable
        Try
            Dim StrSql As String
            Dim MesActual, AnioActual, MesAnt As Integer

            AnioActual = Now.Year
            MesActual = Now.Month

            ' The month is mapped to a two-month block: MesActual becomes the block's odd first
            ' month and MesAnt its even second month. For example, in April MesActual = 3 and
            ' MesAnt = 4, so mode 1 shows March and April while mode 2 shows March only.
            If MesActual = 1 Or MesActual = 2 Then
                MesActual = 1
                MesAnt = 2
            ElseIf MesActual = 3 Or MesActual = 4 Then
                MesActual = 3
                MesAnt = 4
            ElseIf MesActual = 5 Or MesActual = 6 Then
                MesActual = 5
                MesAnt = 6
            ElseIf MesActual = 7 Or MesActual = 8 Then
                MesActual = 7
                MesAnt = 8
            ElseIf MesActual = 9 Or MesActual = 10 Then
                MesActual = 9
                MesAnt = 10
            ElseIf MesActual = 11 Or MesActual = 12 Then
                MesActual = 11
                MesAnt = 12
            End If

            If MostrarRegistros = 0 Then
                ' COLLATE forces both join comparisons into one case-insensitive collation so the
                ' keys can be compared even when the two tables differ. The year is embedded as a
                ' number, while the clock key stays a parameter.
                StrSql = "select r.id, r.clave_trabajador, " &
                            " rtrim(t.txt91)+' '+rtrim(t.txt92)+' '+rtrim(t.txt93) as nombre_completo, " &
                            " r.tipo, r.fecha as fecha, r.hora " &
                            "from dbTBCHECA r inner join dbENC77 t " &
                            "   ON t.cve107 COLLATE SQL_Latin1_General_CP1_CI_AS = r.clave_trabajador and " &
                                                  "t.cve340 COLLATE SQL_Latin1_General_CP1_CI_AS = r.clave_empresa " &
                            " where (year(r.fecha) = " & AnioActual & ") and" &
                            "       (r.clave_reloj = @CLAVE_RELOJ) and" &
                            "       (t.cve343 = 'SI') " &
                            " order by r.id DESC "

            ElseIf MostrarRegistros = 1 Then
                StrSql = "select r.id, r.clave_trabajador, " &
                            " rtrim(t.txt91)+' '+rtrim(t.txt92)+' '+rtrim(t.txt93) as nombre_completo, " &
                            " r.tipo, r.fecha as fecha, r.hora " &
                            "from dbTBCHECA r inner join dbENC77 t " &
                            "   ON t.cve107 COLLATE SQL_Latin1_General_CP1_CI_AS = r.clave_trabajador and " &
                                                  "t.cve340 COLLATE SQL_Latin1_General_CP1_CI_AS = r.clave_empresa " &
                            " where (year(r.fecha) = " & AnioActual & ") and" &
                            "       ((month(r.fecha) = " & MesActual & ") or (month(r.fecha) = " & MesAnt & ")) and" &
                            "       (r.clave_reloj = @CLAVE_RELOJ) and" &
                            "       (t.cve343 = 'SI') " &
                            " order by r.id DESC "


            ElseIf MostrarRegistros = 2 Then
                StrSql = "select r.id, r.clave_trabajador, " &
                            " rtrim(t.txt91)+' '+rtrim(t.txt92)+' '+rtrim(t.txt93) as nombre_completo, " &
                            " r.tipo, r.fecha as fecha, r.hora " &
                            "from dbTBCHECA r inner join dbENC77 t " &
                            "   ON t.cve107 COLLATE SQL_Latin1_General_CP1_CI_AS = r.clave_trabajador and " &
                                                  "t.cve340 COLLATE SQL_Latin1_General_CP1_CI_AS = r.clave_empresa " &
                            " where (year(r.fecha) = " & AnioActual & ") and" &
                            "       (month(r.fecha) = " & MesActual & ") and" &
                            "       (r.clave_reloj = @CLAVE_RELOJ) and" &
                            "       (t.cve343 = 'SI') " &
                            " order by r.id DESC "
            ElseIf MostrarRegistros = 3 Then
                ' Mode 3 finds this clock's latest check date with the subquery, strips the time
                ' from both sides, and returns every row on that calendar day, which can be
                ' earlier than today.
                StrSql = "select r.id, r.clave_trabajador," &
                            " rtrim(t.txt91)+' '+rtrim(t.txt92)+' '+rtrim(t.txt93) as nombre_completo, " &
                            " r.tipo, r.fecha as fecha, r.hora " &
                            "from  dbTBCHECA r inner join dbENC77 t " &
                            "   ON t.cve107 COLLATE SQL_Latin1_General_CP1_CI_AS = r.clave_trabajador and " &
                                                  "t.cve340 COLLATE SQL_Latin1_General_CP1_CI_AS = r.clave_empresa " &
                            "where(DateAdd(dd, DateDiff(dd, 0, r.fecha), 0)) = (select DateAdd(dd, DateDiff(dd, 0, max(fecha)), 0) from dbTBCHECA where (clave_reloj = @CLAVE_RELOJ)) and " &
                            "      (r.clave_reloj = @CLAVE_RELOJ) and " &
                            "      (t.cve343 = 'SI') " &
                            " order by r.id DESC "
            End If

            ' A MostrarRegistros value outside 0 to 3 matches no branch, so StrSql is still
            ' unassigned when it reaches this call.
            Dim args() As String = {"@CLAVE_RELOJ"}
            Dim arg2() As Object = {ClaveReloj.Trim}
            Return ExecuteDatatable(StrSql, args, arg2)
        Catch ex As Exception
            Throw New Exception("GetMovimientosDia" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Passes the clock key and display mode to sp_REL_GetMovimientosDiaRelojChecador_ instead of
    ''' building SQL here, so any period rules for this list live in that procedure.
    ''' </summary>
    Public Function GetMovimientosDiaRelojChecador(ByVal ClaveReloj As String, ByVal MostrarRegistros As Integer) As DataTable

        Dim DtResultado As New DataTable

        Try

            Using ConnectionDB As New SqlConnection(CONFIG.SystemConnectionString.Trim)
            ConnectionDB.Open()

            Dim CommandDB As New SqlCommand
            With CommandDB
                .Connection = ConnectionDB
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_REL_GetMovimientosDiaRelojChecador_"

                .Parameters.AddWithValue("@CLAVE_RELOJ", ClaveReloj.Trim)
                .Parameters.AddWithValue("@MOSTRAR_REGISTROS", MostrarRegistros)

            End With

            Dim daDB As New SqlDataAdapter(CommandDB)
            daDB.Fill(DtResultado)

            ConnectionDB.Dispose()
            CommandDB.Dispose()

            Return DtResultado
            End Using

        Catch ex As Exception
            Throw New Exception("GetMovimientosDiaRelojChecador : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same call pattern as GetMovimientosDiaRelojChecador, using
    ''' sp_REL_GetMovimientosDiaRelojChecadorCap_ with the same two inputs.
    ''' </summary>
    Public Function GetMovimientosDiaRelojChecador_Cap(ByVal ClaveReloj As String, ByVal MostrarRegistros As Integer) As DataTable

        Dim DtResultado As New DataTable

        Try

            Using ConnectionDB As New SqlConnection(CONFIG.SystemConnectionString.Trim)
            ConnectionDB.Open()

            Dim CommandDB As New SqlCommand
            With CommandDB
                .Connection = ConnectionDB
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_REL_GetMovimientosDiaRelojChecadorCap_"

                .Parameters.AddWithValue("@CLAVE_RELOJ", ClaveReloj.Trim)
                .Parameters.AddWithValue("@MOSTRAR_REGISTROS", MostrarRegistros)

            End With

            Dim daDB As New SqlDataAdapter(CommandDB)
            daDB.Fill(DtResultado)

            ConnectionDB.Dispose()
            CommandDB.Dispose()

            Return DtResultado
            End Using

        Catch ex As Exception
            Throw New Exception("GetMovimientosDiaRelojChecador_Cap : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Returns the worker's most recent dbTBCHECA row within their company, ordered by fecha and
    ''' then by secuencia on a tie, or Nothing when the worker has no checks. NULL columns get
    ''' defaults: Tipo 1, Secuencia 0, Hora "00:00:00", and FechaOrigen falls back to fecha.
    ''' </summary>
    Public Function GetLastCheckInCkeckOutByTrabajador(ByVal TrabajadorInfo As CLS_TrabajadorInfo) As CLS_ChecadaInfo
        Try
            Dim StrSql As String
            Dim dt As DataTable
            Dim row As DataRow
            Dim ChecadaInfo As CLS_ChecadaInfo = Nothing

            StrSql = "select top 1 * from dbTBCHECA where (CLAVE_TRABAJADOR=@CLAVE_TRABAJADOR) and (clave_empresa = @CLAVE_EMPRESA) order by fecha desc,secuencia desc;"
            Dim args() As String = {"@CLAVE_TRABAJADOR", "@CLAVE_EMPRESA"}
            ' The company filter uses ClaveCompania, which GetTrabajadoresActivos fills from
            ' cve340; & "" turns a Nothing key into an empty string.
            Dim arg2() As Object = {TrabajadorInfo.Clave & "", TrabajadorInfo.ClaveCompania & ""}
            dt = ExecuteDatatable(StrSql, args, arg2)
            If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then
                row = dt.Rows(0)
                ChecadaInfo = New CLS_ChecadaInfo
                ChecadaInfo.ClaveTrabajador = IIf(Not IsDBNull(row.Item("CLAVE_TRABAJADOR")), row.Item("CLAVE_TRABAJADOR"), "")
                ChecadaInfo.Fecha = IIf(Not IsDBNull(row.Item("fecha")), row.Item("fecha"), Nothing)
                ChecadaInfo.FechaOrigen = IIf(Not IsDBNull(row.Item("fecha_origen")), row.Item("fecha_origen"), row.Item("fecha"))
                ChecadaInfo.Hora = IIf(Not IsDBNull(row.Item("hora")), row.Item("hora"), "00:00:00")
                ChecadaInfo.Tipo = IIf(Not IsDBNull(row.Item("tipo")), row.Item("tipo"), 1)
                ChecadaInfo.ClaveLector = IIf(Not IsDBNull(row.Item("CLAVE_RELOJ")), row.Item("CLAVE_RELOJ"), "")
                ChecadaInfo.Secuencia = IIf(Not IsDBNull(row.Item("secuencia")), row.Item("secuencia"), 0)
                ChecadaInfo.Autoriza = IIf(Not IsDBNull(row.Item("autoriza")), row.Item("autoriza"), "")
                ChecadaInfo.Descripcion = IIf(Not IsDBNull(row.Item("descripcion")), row.Item("descripcion"), "")
            End If
            Return ChecadaInfo
        Catch ex As Exception
            ' Throw ex rethrows the same object without a method-name prefix, so the message
            ' reaches the caller unchanged.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Finds the worker's latest dbTBCHECA row on or before the calendar day of ChecadaInfo.Fecha,
    ''' ignoring its time, ordered by fecha and then hora descending. ClaveLector is taken from the
    ''' ClaveReloj argument, not from the row, so the result names the given clock even if the
    ''' earlier check came from another one.
    ''' </summary>
    Public Function GetLastCheckInCkeckOutByTrabajadorByFecha(ByVal TrabajadorInfo As CLS_TrabajadorInfo, ByVal ChecadaInfo As CLS_ChecadaInfo, ByVal ClaveReloj As String) As CLS_ChecadaInfo
        Try
            Dim StrSql As String
            Dim dt As DataTable
            Dim row As DataRow
            Dim LastChecadaInfo As CLS_ChecadaInfo = Nothing

            Dim args() As String = {"@CLAVE_TRABAJADOR", "@CLAVE_EMPRESA"}
            Dim arg2() As Object = {TrabajadorInfo.Clave & "", TrabajadorInfo.ClaveCompania & ""}
            ' The day is written into the SQL as an "MM/dd/yyyy" literal, so the server must read
            ' it month-first. A Fecha in month 3 on day 5 becomes '03/05/' plus the year, and only
            ' rows dated on or before that day qualify.
            StrSql = String.Format("select top 1 * from dbTBCHECA where (CLAVE_TRABAJADOR=@CLAVE_TRABAJADOR) and (clave_empresa = @CLAVE_EMPRESA) and (DATEADD(dd,0,DATEDIFF(dd,0,fecha)) <= DATEADD(dd,0,DATEDIFF(dd,0,'{0}'))) order by fecha desc,hora desc;", ChecadaInfo.Fecha.ToString("MM/dd/yyyy"))
            dt = ExecuteDatatable(StrSql, args, arg2)
            If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then
                row = dt.Rows(0)
                LastChecadaInfo = New CLS_ChecadaInfo
                LastChecadaInfo.ClaveTrabajador = IIf(Not IsDBNull(row.Item("CLAVE_TRABAJADOR")), row.Item("CLAVE_TRABAJADOR"), "")
                LastChecadaInfo.Fecha = IIf(Not IsDBNull(row.Item("fecha")), row.Item("fecha"), Nothing)
                LastChecadaInfo.FechaOrigen = IIf(Not IsDBNull(row.Item("fecha_origen")), row.Item("fecha_origen"), row.Item("fecha"))
                LastChecadaInfo.Hora = IIf(Not IsDBNull(row.Item("hora")), row.Item("hora"), "00:00:00")
                LastChecadaInfo.Tipo = IIf(Not IsDBNull(row.Item("tipo")), row.Item("tipo"), 1)
                LastChecadaInfo.ClaveLector = ClaveReloj.Trim
                LastChecadaInfo.Secuencia = IIf(Not IsDBNull(row.Item("secuencia")), row.Item("secuencia"), 0)
                LastChecadaInfo.Autoriza = IIf(Not IsDBNull(row.Item("autoriza")), row.Item("autoriza"), "")
                LastChecadaInfo.Descripcion = IIf(Not IsDBNull(row.Item("descripcion")), row.Item("descripcion"), "")
            End If
            Return LastChecadaInfo
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same lookup against dbTBCHECA_CAP, again with ClaveLector taken from the argument and
    ''' Nothing returned when no earlier row exists.
    ''' </summary>
    Public Function GetLastCheckInCkeckOutByTrabajadorByFecha_Cap(ByVal TrabajadorInfo As CLS_TrabajadorInfo, ByVal ChecadaInfo As CLS_ChecadaInfo, ByVal ClaveReloj As String) As CLS_ChecadaInfo
        Try
            Dim StrSql As String
            Dim dt As DataTable
            Dim row As DataRow
            Dim LastChecadaInfo As CLS_ChecadaInfo = Nothing

            Dim args() As String = {"@CLAVE_TRABAJADOR", "@CLAVE_EMPRESA"}
            Dim arg2() As Object = {TrabajadorInfo.Clave & "", TrabajadorInfo.ClaveCompania & ""}
            StrSql = String.Format("select top 1 * from dbTBCHECA_CAP where (CLAVE_TRABAJADOR=@CLAVE_TRABAJADOR) and (clave_empresa = @CLAVE_EMPRESA) and (DATEADD(dd,0,DATEDIFF(dd,0,fecha)) <= DATEADD(dd,0,DATEDIFF(dd,0,'{0}'))) order by fecha desc,hora desc;", ChecadaInfo.Fecha.ToString("MM/dd/yyyy"))
            dt = ExecuteDatatable(StrSql, args, arg2)
            If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then
                row = dt.Rows(0)
                LastChecadaInfo = New CLS_ChecadaInfo
                LastChecadaInfo.ClaveTrabajador = IIf(Not IsDBNull(row.Item("CLAVE_TRABAJADOR")), row.Item("CLAVE_TRABAJADOR"), "")
                LastChecadaInfo.Fecha = IIf(Not IsDBNull(row.Item("fecha")), row.Item("fecha"), Nothing)
                LastChecadaInfo.FechaOrigen = IIf(Not IsDBNull(row.Item("fecha_origen")), row.Item("fecha_origen"), row.Item("fecha"))
                LastChecadaInfo.Hora = IIf(Not IsDBNull(row.Item("hora")), row.Item("hora"), "00:00:00")
                LastChecadaInfo.Tipo = IIf(Not IsDBNull(row.Item("tipo")), row.Item("tipo"), 1)
                LastChecadaInfo.ClaveLector = ClaveReloj.Trim
                LastChecadaInfo.Secuencia = IIf(Not IsDBNull(row.Item("secuencia")), row.Item("secuencia"), 0)
                LastChecadaInfo.Autoriza = IIf(Not IsDBNull(row.Item("autoriza")), row.Item("autoriza"), "")
                LastChecadaInfo.Descripcion = IIf(Not IsDBNull(row.Item("descripcion")), row.Item("descripcion"), "")
            End If
            Return LastChecadaInfo
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Finds the worker's latest check of the opposite type on or before the day of
    ''' ChecadaInfo.Fecha. A Tipo of 2 searches for type 1, and any other Tipo searches for type 2,
    ''' so for an exit with Tipo 2 the query returns the most recent type-1 row.
    ''' </summary>
    Public Function GetLastCheckInCkeckOutByTrabajadorTipoByFecha(ByVal TrabajadorInfo As CLS_TrabajadorInfo, ByVal ChecadaInfo As CLS_ChecadaInfo) As CLS_ChecadaInfo
        Try
            Dim StrSql As String
            Dim dt As DataTable
            Dim row As DataRow
            Dim LastChecadaInfo As CLS_ChecadaInfo = Nothing

            Dim args() As String = {"@CLAVE_TRABAJADOR", "@CLAVE_EMPRESA"}
            Dim arg2() As Object = {TrabajadorInfo.Clave & "", TrabajadorInfo.ClaveCompania & ""}
            ' Only Tipo = 2 is tested, so Tipo values of 1, 0 or 3 all search for type 2.
            ' ClaveLector here comes from the stored row, unlike the two ByFecha lookups above.
            StrSql = String.Format("select top 1 * from dbTBCHECA where (CLAVE_TRABAJADOR=@CLAVE_TRABAJADOR) and (clave_empresa = @CLAVE_EMPRESA) and tipo={1} and (DATEADD(dd,0,DATEDIFF(dd,0,fecha)) <= DATEADD(dd,0,DATEDIFF(dd,0,'{0}'))) order by fecha desc,hora desc;", ChecadaInfo.Fecha.ToString("MM/dd/yyyy"), CStr(IIf(ChecadaInfo.Tipo = 2, 1, 2)))
            dt = ExecuteDatatable(StrSql, args, arg2)
            If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then
                row = dt.Rows(0)
                LastChecadaInfo = New CLS_ChecadaInfo
                LastChecadaInfo.ClaveTrabajador = IIf(Not IsDBNull(row.Item("CLAVE_TRABAJADOR")), row.Item("CLAVE_TRABAJADOR"), "")
                LastChecadaInfo.Fecha = IIf(Not IsDBNull(row.Item("fecha")), row.Item("fecha"), Nothing)
                LastChecadaInfo.FechaOrigen = IIf(Not IsDBNull(row.Item("fecha_origen")), row.Item("fecha_origen"), row.Item("fecha"))
                LastChecadaInfo.Hora = IIf(Not IsDBNull(row.Item("hora")), row.Item("hora"), "00:00:00")
                LastChecadaInfo.Tipo = IIf(Not IsDBNull(row.Item("tipo")), row.Item("tipo"), 1)
                LastChecadaInfo.ClaveLector = IIf(Not IsDBNull(row.Item("CLAVE_RELOJ")), row.Item("CLAVE_RELOJ"), "")
                LastChecadaInfo.Secuencia = IIf(Not IsDBNull(row.Item("secuencia")), row.Item("secuencia"), 0)
                LastChecadaInfo.Autoriza = IIf(Not IsDBNull(row.Item("autoriza")), row.Item("autoriza"), "")
                LastChecadaInfo.Descripcion = IIf(Not IsDBNull(row.Item("descripcion")), row.Item("descripcion"), "")
            End If
            Return LastChecadaInfo
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the text of an active (estatus = 1) dbTRAMENSA message for this worker whose date
    ''' range, compared by day, includes today, or Nothing when none applies. With several
    ''' overlapping messages the first row the server returns wins, since the query has no ORDER BY.
    ''' </summary>
    Public Function GetPersonalMessageByTrabajador(ByVal TrabajadorInfo As CLS_TrabajadorInfo) As String
        Dim StrSql As String
        Dim dt As DataTable
        Dim row As DataRow
        Dim Mensaje As String = Nothing

        Try
            ' Today's date fills both {0} slots as "MM/dd/yyyy", and the stored range dates have
            ' their time removed first, so a message whose fecha_final is today still shows for
            ' the whole day.
            StrSql = String.Format("select * from dbTRAMENSA where (CLAVE_TRABAJADOR=@CLAVE_TRABAJADOR)and(dateadd(dd,datediff(dd,0,fecha_inicial),0)<='{0}')and(dateadd(dd,datediff(dd,0,fecha_final),0)>='{0}')and(estatus=1);", Format(Now.Date, "MM/dd/yyyy"))
            Dim args() As String = {"@CLAVE_TRABAJADOR"}
            Dim arg2() As Object = {TrabajadorInfo.Clave.Trim}
            dt = ExecuteDatatable(StrSql, args, arg2)
            If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then
                row = dt.Rows(0)
                Mensaje = row.Item("mensaje").ToString
            End If
            Return Mensaje
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Lists every dbTBCHECA id with its worker key, sorted by worker; the id is the same key
    ''' DeleteTrabTBCHECA deletes by.
    ''' </summary>
    Function GetTrabTBCHECA() As DataTable
        Try
            Dim StrSql As String
            StrSql = "select id, clave_trabajador from dbtbcheca order by clave_trabajador"
            Return ExecuteDatatable(StrSql, Nothing, Nothing)
        Catch ex As Exception
            Throw New Exception("GetTrabTBCHECA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deletes one check row by id and nothing else; dbTBCHECADAS rows for the same worker are not
    ''' touched by this statement.
    ''' </summary>
    Function DeleteTrabTBCHECA(ByVal IdReg As Integer) As Integer
        Try

            Dim StrSql As String
            StrSql = "delete from dbTBCHECA where (ID=@ID)"
            Dim args() As String = {"@ID"}
            Dim arg2() As Object = {IdReg}
            Return ExecuteNonQuery(StrSql, args, arg2)

        Catch ex As Exception
            Throw New Exception(ex.Message & "")
        End Try
    End Function

    ''' <summary>
    ''' Returns the ID of the first dbFESTIVOS row whose mes and dia equal the date's month and day,
    ''' ignoring the year, or 0 when none matches. For example, a Fecha with Month 7 and Day 3
    ''' filters on mes = 7 and dia = 3.
    ''' </summary>
    Function GetIDImagenFestivosByFecha(ByVal Fecha As Date) As Integer
        Dim StrSql As String
        Dim dt As DataTable
        Dim row As DataRow
        Dim ID As Integer = 0

        Try
            ' String.Format receives no placeholders here; the month and day are concatenated
            ' straight into the text, which works because both are integers.
            StrSql = String.Format("SELECT ID FROM dbFESTIVOS WHERE (mes = " & Fecha.Month & ") AND (dia = " & Fecha.Day & ")")
            dt = ExecuteDatatable(StrSql, Nothing, Nothing)
            If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then
                row = dt.Rows(0)
                ID = row.Item("ID")
            End If
            Return ID
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns True when the worker matched on cve107 has RH.txt143 equal to the trimmed Sexo and
    ''' at least one dbTRABFAMI row with parentesco 'HIJO(A)' and finado 'NO'. The inner joins mean
    ''' a worker lacking either related row always gives False.
    ''' </summary>
    Function GetProcedeDiaMDiaP(ByVal ClaveTrabajador As String, ByVal Sexo As String) As Boolean
        Dim StrSql As String
        Dim dt As DataTable
        Dim PCumple As Boolean = False

        Try
            StrSql = String.Format("SELECT * FROM dbENC77 T INNER JOIN dbENC76 RH ON T.num76 = RH.NUM_DOC INNER JOIN dbTRABFAMI TF ON T.cve107 = TF.CLAVE_TRABAJADOR WHERE (T.cve107 = @CLAVE_TRABAJADOR) AND (RH.txt143 = @SEXO) AND (RTRIM(TF.parentesco) = 'HIJO(A)') AND (RTRIM(TF.finado) = 'NO')")
            Dim args() As String = {"@CLAVE_TRABAJADOR", "@SEXO"}
            Dim arg2() As Object = {ClaveTrabajador.Trim, Sexo.Trim}
            dt = ExecuteDatatable(StrSql, args, arg2)
            If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then
                PCumple = True
            End If
            Return PCumple
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Funciones de Transferencia"

    ''' <summary>
    ''' Asks sp_REL_GetFechasTransferencia_ for the transfer data of one clock, sending the trimmed
    ''' company, the trimmed clock key and the configured Transfer_Horas. ClaveEmpresa and Clave
    ''' must both be set, because Trim fails on Nothing.
    ''' </summary>
    Public Function LoadTransferencia(ByVal mReloj As CLS_RelojInfo) As DataTable

        Dim DtResultado As New DataTable

        Try

            Using ConnectionDB As New SqlConnection(CONFIG.SystemConnectionString.Trim)
            ConnectionDB.Open()

            Dim CommandDB As New SqlCommand
            With CommandDB
                .Connection = ConnectionDB
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_REL_GetFechasTransferencia_"

                .Parameters.AddWithValue("@CVEEMPRESA", mReloj.ClaveEmpresa.Trim)
                .Parameters.AddWithValue("@CVERELOJ", mReloj.Clave.Trim)
                .Parameters.AddWithValue("@HORAS", mReloj.Transfer_Horas)

            End With

            Dim daDB As New SqlDataAdapter(CommandDB)
            daDB.Fill(DtResultado)

            ConnectionDB.Dispose()
            CommandDB.Dispose()

            Return DtResultado
            End Using

        Catch ex As Exception
            Throw New Exception("DAL.LoadTransferencia : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Runs sp_REL_TransferenciaChecadas_ for one company, clock and date, and returns whatever
    ''' table the procedure emits. Fecha is passed as a typed Date, unlike the formatted date
    ''' strings used by the inline check inserts.
    ''' </summary>
    Public Function TransferenciaChecadas(ByVal mReloj As CLS_RelojInfo, ByVal Fecha As Date) As DataTable

        Dim DtResultado As New DataTable

        Try

            Using ConnectionDB As New SqlConnection(CONFIG.SystemConnectionString.Trim)
            ConnectionDB.Open()

            Dim CommandDB As New SqlCommand
            With CommandDB
                .Connection = ConnectionDB
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_REL_TransferenciaChecadas_"

                .Parameters.AddWithValue("@CVEEMPRESA", mReloj.ClaveEmpresa.Trim)
                .Parameters.AddWithValue("@CVERELOJ", mReloj.Clave.Trim)
                .Parameters.AddWithValue("@FECHA", Fecha)

            End With

            Dim daDB As New SqlDataAdapter(CommandDB)
            daDB.Fill(DtResultado)

            ConnectionDB.Dispose()
            CommandDB.Dispose()

            Return DtResultado
            End Using

        Catch ex As Exception
            Throw New Exception("DAL.TransferenciaChecadas : " & ex.Message)
        End Try

    End Function

#End Region

End Class
