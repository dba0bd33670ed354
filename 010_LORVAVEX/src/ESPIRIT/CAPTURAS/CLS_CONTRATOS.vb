' Reads and writes contract records and their expiry data through SQL Server stored procedures,
' plus three direct queries against dbENC23. An instance carries one contract's values. Set its
' properties first, then call Insert, Delete or DocumentosActualizaPropiedades; each of these
' reads only its own subset of the fields. The Shared methods take every input as an argument and
' keep no state between calls. Every method opens its own connection from
' gCONFIG.CONN_STRING_SIST, runs one command and releases its objects in Finally. Any exception is
' shown in a MessageBox and not rethrown, so callers get a default result instead of an error.
Namespace ESPIRIT.CAPTURAS

Public Class CLS_CONTRATOS


    Private _ID As Integer

    Private _CLAVE_TRABAJADOR
    Private _CLAVE_CONTRATO As String
    Private _TIPO_DOCUMENTO As String

    Private _fecha_inicio As Date
    Private _fecha_fin As Date
    Private _duracion As Integer


    ''' <summary>
    ''' Only DocumentosActualizaPropiedades reads these five strings, and it calls Trim on each one.
    ''' If any of them is still Nothing, Trim throws before the procedure runs, so assign all five,
    ''' even as empty strings.
    ''' </summary>
    Private _HraTrabajador As String
    Private _HraComida As String
    Private _DiasComida As String
    Private _DiasDescanso As String
    Private _ForzarFecha As String

    Private _fechabaja As Date

    Public Property Id() As Integer
        Get
            Return _ID
        End Get
        Set(ByVal value As Integer)
            _ID = value
        End Set
    End Property

    Public Property ForzarFecha() As String
        Get
            Return _ForzarFecha
        End Get
        Set(ByVal value As String)
            _ForzarFecha = value
        End Set
    End Property

    Public Property DiasDescanso() As String
        Get
            Return _DiasDescanso
        End Get
        Set(ByVal value As String)
            _DiasDescanso = value
        End Set
    End Property

    Public Property DiasComida() As String
        Get
            Return _DiasComida
        End Get
        Set(ByVal value As String)
            _DiasComida = value
        End Set
    End Property

    Public Property HraComida() As String
        Get
            Return _HraComida
        End Get
        Set(ByVal value As String)
            _HraComida = value
        End Set
    End Property

    Public Property HraTrabajador() As String
        Get
            Return _HraTrabajador
        End Get
        Set(ByVal value As String)
            _HraTrabajador = value
        End Set
    End Property

    ''' <summary>
    ''' The property exposes the Object field as String, so a string set here comes back as the same
    ''' string.
    ''' </summary>
    Public Property ClaveTrabajador() As String
        Get
            Return _CLAVE_TRABAJADOR
        End Get
        Set(ByVal value As String)
            _CLAVE_TRABAJADOR = value
        End Set
    End Property

    Public Property ClaveContrato() As String
        Get
            Return _CLAVE_CONTRATO
        End Get
        Set(ByVal value As String)
            _CLAVE_CONTRATO = value
        End Set
    End Property

    Public Property TipoDocumento() As String
        Get
            Return _TIPO_DOCUMENTO
        End Get
        Set(ByVal value As String)
            _TIPO_DOCUMENTO = value
        End Set
    End Property

    Public Property fechabaja() As Date
        Get
            Return _fechabaja
        End Get
        Set(ByVal value As Date)
            _fechabaja = value
        End Set
    End Property


    Public Property FechaInicial() As Date
        Get
            Return _fecha_inicio
        End Get
        Set(ByVal value As Date)
            _fecha_inicio = value
        End Set
    End Property

    Public Property FechaFinal() As Date
        Get
            Return _fecha_fin
        End Get
        Set(ByVal value As Date)
            _fecha_fin = value
        End Set
    End Property

    Public Property Duracion() As Integer
        Get
            Return _duracion
        End Get
        Set(ByVal value As Integer)
            _duracion = value
        End Set
    End Property


    ''' <summary>
    ''' Adds one contract through sp_CON_AddContrato_ using the worker key, contract key, document
    ''' type, both dates and the duration held in the fields. Nothing is returned, and a failure
    ''' only shows a message, so the caller cannot tell from this call whether the row was written.
    ''' </summary>
    Public Sub Insert()
        Dim Conn As SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand
        Try

            ' The connection is opened inside the Try, so a bad connection string or an
            ' unreachable server lands in the Catch below like any other failure.
            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlClient.SqlCommand
            With Cmd
                .Connection = Conn
                ' CommandTimeout is in seconds, so 30000 lets one call run for about 8 hours 20
                ' minutes (30000 / 3600 ≈ 8.33) before SqlClient stops waiting.
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CON_AddContrato_"

                ' Parameters.Add(name, value) infers each SQL type from the .NET value: a String
                ' goes as nvarchar, a Date as datetime and an Integer as int. The names must match
                ' the procedure's parameter names.
                .Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
                .Parameters.Add("@CLAVE_CONTRATO", _CLAVE_CONTRATO)
                .Parameters.Add("@CLAVE_TIPO", _TIPO_DOCUMENTO)
                .Parameters.Add("@fecha_inicial", _fecha_inicio)
                .Parameters.Add("@fecha_final", _fecha_fin)
                .Parameters.Add("@duracion", _duracion)

                .ExecuteNonQuery()
            End With


        Catch ex As Exception
            ' The exception is swallowed here. After the dialog closes, Finally runs and the
            ' method returns normally.
            MessageBox.Show("CLS_CONTRATOS.Insert : " & ex.Message)
        Finally


            Conn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Conn.Dispose()


        End Try

    End Sub

    ''' <summary>
    ''' Sends the five string fields, each trimmed, plus fechabaja to sp_CON_ActualizaPropiedades_.
    ''' Because of the trimming, leading and trailing spaces never reach the procedure; for example,
    ''' " 08:00 " arrives as "08:00". Only these six values are read from the instance.
    ''' </summary>
    Public Sub DocumentosActualizaPropiedades()
        Dim Conn As SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand
        Try

            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlClient.SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CON_ActualizaPropiedades_"

                .Parameters.Add("@HRATRAB", _HraTrabajador.Trim)
                .Parameters.Add("@HRACOMI", _HraComida.Trim)
                .Parameters.Add("@DIACOMI", _DiasComida.Trim)
                .Parameters.Add("@DIADESC", _DiasDescanso.Trim)
                .Parameters.Add("@FECHABAJA", _fechabaja)
                ' ForzarFecha is sent under the name @FORZARBAJA, which does not match the
                ' property name. Keep this in mind when matching it to the procedure's signature.
                .Parameters.Add("@FORZARBAJA", _ForzarFecha.Trim)

                .ExecuteNonQuery()
            End With

        Catch ex As Exception
            MessageBox.Show("DocumentosActualizaPropiedades : " & ex.Message)
        Finally

            Conn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Conn.Dispose()

        End Try

    End Sub

    ''' <summary>
    ''' This Shared method takes only a contract key and a document type and sends both untrimmed to
    ''' sp_CON_InsertContratosMasivos_. It uses no instance state, so it can be called without
    ''' building a CLS_CONTRATOS.
    ''' </summary>
    Public Shared Sub InsertContratosMasivos(ByVal ClaveContrato As String, ByVal TipoDocumento As String)
        Dim Conn As SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand
        Try
            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlClient.SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CON_InsertContratosMasivos_"

                .Parameters.Add("@CLAVE_CONTRATO", ClaveContrato)
                .Parameters.Add("@CLAVE_TIPO", TipoDocumento)

                .ExecuteNonQuery()
            End With

        Catch ex As Exception
            MessageBox.Show("InsertContratosMasivos : " & ex.Message)
        Finally

            Conn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Conn.Dispose()

        End Try
    End Sub


    ''' <summary>
    ''' Removes one contract through sp_CON_DeleteContrato_, using _ID as the only input. None of
    ''' the other fields affect which row the procedure receives.
    ''' </summary>
    Public Sub Delete()
        Dim Conn As SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand
        Try

            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlClient.SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CON_DeleteContrato_"

                .Parameters.Add("@ID_CONTRATO", _ID)

                .ExecuteNonQuery()

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADOR.Delete : " & ex.Message)
        Finally

            Conn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Conn.Dispose()

        End Try

    End Sub

    ''' <summary>
    ''' Sends a date range and an origin to sp_CON_DeleteContratosMasivos_. Only Origen is trimmed.
    ''' If Origen is Nothing, Trim throws into the Catch before anything is deleted.
    ''' </summary>
    Public Shared Sub DeleteMasivos(ByVal FechaInicial As Date, ByVal FechaFinal As Date, ByVal Origen As String)
        Dim Conn As SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand
        Try

            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlClient.SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CON_DeleteContratosMasivos_"

                .Parameters.Add("@fecha_inicial", FechaInicial)
                .Parameters.Add("@fecha_final", FechaFinal)
                .Parameters.Add("@ORIGEN", Origen.Trim)

                .ExecuteNonQuery()

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADOR.DeleteMasivos : " & ex.Message)
        Finally

            Conn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Conn.Dispose()

        End Try

    End Sub

    Public Function GetContrato(ByVal Id As Integer) As CLS_CONTRATOS

    End Function

    ''' <summary>
    ''' Fills a DataTable from sp_GRL_CatalogoContratos_, which takes no parameters, and returns it.
    ''' </summary>
    Public Shared Function GetCatalogoDeContratos() As DataTable
        ' This starts as an empty table. If anything fails before the assignment below, the caller
        ' receives this empty table with no columns instead of Nothing.
        Dim Dt_Tmp As New DataTable
        Dim Conn As SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand
        Dim Da As SqlClient.SqlDataAdapter
        Dim Dt As New DataTable

        Try

            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlClient.SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_GRL_CatalogoContratos_"

                ' The adapter wraps the already-open command. Fill on an open connection leaves it
                ' open, so the Finally block is what closes it.
                Da = New SqlClient.SqlDataAdapter(Cmd)

                Da.Fill(Dt)

                ' Dt_Tmp now refers to the same DataTable object as Dt; no copy is made.
                Dt_Tmp = Dt

            End With

        Catch ex As Exception
            MessageBox.Show("GetCatalogoDeContratos : " & ex.Message)
        Finally
            Conn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            Conn.Dispose()

        End Try

        Return Dt_Tmp

    End Function

    ''' <summary>
    ''' Same catalog query, narrowed by company key. CveEmp is trimmed, so a Nothing key fails into
    ''' the Catch and the empty table is returned.
    ''' </summary>
    Public Shared Function GetCatalogoDeContratosByEmpresa(ByVal CveEmp As String) As DataTable
        Dim Dt_Tmp As New DataTable
        Dim Conn As SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand
        Dim Da As SqlClient.SqlDataAdapter
        Dim Dt As New DataTable

        Try

            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlClient.SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_GRL_CatalogoContratosByEmpresa_"
                .Parameters.Add("@CVEEMP", CveEmp.Trim)

                Da = New SqlClient.SqlDataAdapter(Cmd)

                Da.Fill(Dt)

                Dt_Tmp = Dt

            End With

        Catch ex As Exception
            MessageBox.Show("GetCatalogoDeContratosByEmpresa : " & ex.Message)
        Finally
            Conn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            Conn.Dispose()

        End Try

        Return Dt_Tmp

    End Function

    Public Shared Function GetContratosByTrabajador(ByVal ClaveTrabajador As String) As DataTable
        Dim Dt_Tmp As New DataTable
        Dim Conn As SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand
        Dim Da As SqlClient.SqlDataAdapter
        Dim Dt As New DataTable

        Try

            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlClient.SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CON_GetContratosByTrabajador_"

                .Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
                .Parameters.Add("@detalle", False)

                Da = New SqlClient.SqlDataAdapter(Cmd)

                Da.Fill(Dt)

                Dt_Tmp = Dt

            End With

        Catch ex As Exception
            MessageBox.Show("GetCatalogoContratosByTrabajador : " & ex.Message)
        Finally
            Conn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            Conn.Dispose()

        End Try

        Return Dt_Tmp

    End Function

    Public Shared Function GetContratosByTrabajadorByEmpresa(ByVal ClaveTrabajador As String, ByVal Detalle As Boolean, ByVal CveEmp As String) As DataTable
        Dim Dt_Tmp As New DataTable
        Dim Conn As SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand
        Dim Da As SqlClient.SqlDataAdapter
        Dim Dt As New DataTable

        Try

            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlClient.SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CON_GetContratosByTrabajadorByEmpresa_"
                .Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
                .Parameters.Add("@detalle", Detalle)
                .Parameters.Add("@CVEEMP", CveEmp.Trim)

                Da = New SqlClient.SqlDataAdapter(Cmd)

                Da.Fill(Dt)

                Dt_Tmp = Dt

            End With

        Catch ex As Exception
            MessageBox.Show("GetContratosByTrabajadorByEmpresa : " & ex.Message)
        Finally
            Conn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            Conn.Dispose()

        End Try

        Return Dt_Tmp

    End Function

    Public Shared Function GetContratosByTrabajadorAll(ByVal ClaveTrabajador As String) As DataTable
        Dim Dt_Tmp As New DataTable
        Dim Conn As SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand
        Dim Da As SqlClient.SqlDataAdapter
        Dim Dt As New DataTable

        Try

            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlClient.SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CON_GetContratosByTrabajador_"

                .Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
                .Parameters.Add("@detalle", True)

                Da = New SqlClient.SqlDataAdapter(Cmd)

                Da.Fill(Dt)

                Dt_Tmp = Dt

            End With

        Catch ex As Exception
            MessageBox.Show("GetCatalogoContratosByTrabajador : " & ex.Message)
        Finally
            Conn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            Conn.Dispose()

        End Try

        Return Dt_Tmp

    End Function


    Public Shared Function GetVencimientosContratos(ByVal FechaInicial As Date, ByVal FechaFinal As Date, ByVal Duracion As Integer) As DataTable
        Dim Dt_Tmp As New DataTable
        Dim Conn As SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand
        Dim Da As SqlClient.SqlDataAdapter
        Dim Dt As New DataTable

        Try

            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlClient.SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CON_GetVencimientosContratos_"

                .Parameters.Add("@fecha_inicial", FechaInicial)
                .Parameters.Add("@fecha_final", FechaFinal)
                .Parameters.Add("@duracion_default", Duracion)

                Da = New SqlClient.SqlDataAdapter(Cmd)

                Da.Fill(Dt)

                Dt_Tmp = Dt

            End With

        Catch ex As Exception
            MessageBox.Show("GetVencimientosContratos : " & ex.Message)
        Finally
            Conn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            Conn.Dispose()

        End Try

        Return Dt_Tmp

    End Function

    Public Shared Function GetVencimientosContratos2(ByVal Documento As String, ByVal FechaInicial As Date, ByVal FechaFinal As Date, ByVal Duracion As Integer) As DataTable
        Dim Dt_Tmp As New DataTable
        Dim Conn As SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand
        Dim Da As SqlClient.SqlDataAdapter
        Dim Dt As New DataTable

        Try

            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlClient.SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CON_GetVencimientosContratos2_"

                .Parameters.Add("@documento", Documento.Trim)
                .Parameters.Add("@fecha_inicial", FechaInicial)
                .Parameters.Add("@fecha_final", FechaFinal)
                .Parameters.Add("@duracion_default", Duracion)

                Da = New SqlClient.SqlDataAdapter(Cmd)

                Da.Fill(Dt)

                Dt_Tmp = Dt

            End With

        Catch ex As Exception
            MessageBox.Show("GetVencimientosContratos2 : " & ex.Message)
        Finally
            Conn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            Conn.Dispose()

        End Try

        Return Dt_Tmp

    End Function


    Public Shared Function GetVencimientosContratos3(ByVal Documento As String, ByVal FechaInicial As Date, ByVal FechaFinal As Date, ByVal Duracion As Integer, ByVal FilSuc As String, ByVal FilTTrab As String, ByVal CveEmp As String) As DataTable
        Dim Dt_Tmp As New DataTable
        Dim Conn As SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand
        Dim Da As SqlClient.SqlDataAdapter
        Dim Dt As New DataTable

        Try

            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlClient.SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CON_GetVencimientosContratos3_"

                .Parameters.Add("@documento", Documento.Trim)
                .Parameters.Add("@fecha_inicial", FechaInicial)
                .Parameters.Add("@fecha_final", FechaFinal)
                .Parameters.Add("@duracion_default", Duracion)
                .Parameters.Add("@filtroSucursal", FilSuc.Trim)
                .Parameters.Add("@filtroTipoTrabajador", FilTTrab.Trim)
                .Parameters.Add("@cveemp", CveEmp.Trim)

                Da = New SqlClient.SqlDataAdapter(Cmd)

                Da.Fill(Dt)

                Dt_Tmp = Dt

            End With

        Catch ex As Exception
            MessageBox.Show("GetVencimientosContratos3 : " & ex.Message)
        Finally
            Conn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            Conn.Dispose()

        End Try

        Return Dt_Tmp

    End Function

    ''' <summary>
    ''' Queries sp_CON_GetHistoricoVencimientos_ with just a date range. GetHistoricoVencimientos2
    ''' sends the same two parameters to a different procedure.
    ''' </summary>
    Public Shared Function GetHistoricoVencimientos(ByVal FechaInicial As Date, ByVal FechaFinal As Date) As DataTable
        Dim Dt_Tmp As New DataTable
        Dim Conn As SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand
        Dim Da As SqlClient.SqlDataAdapter
        Dim Dt As New DataTable

        Try

            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlClient.SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CON_GetHistoricoVencimientos_"

                .Parameters.Add("@fecha_inicial", FechaInicial)
                .Parameters.Add("@fecha_final", FechaFinal)

                Da = New SqlClient.SqlDataAdapter(Cmd)

                Da.Fill(Dt)

                Dt_Tmp = Dt

            End With

        Catch ex As Exception
            MessageBox.Show("GetHistoricoVencimientos : " & ex.Message)
        Finally
            Conn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            Conn.Dispose()

        End Try

        Return Dt_Tmp

    End Function

    ''' <summary>
    ''' Same two inputs as GetHistoricoVencimientos, sent to the procedure ending in 2. The result
    ''' columns come entirely from that procedure.
    ''' </summary>
    Public Shared Function GetHistoricoVencimientos2(ByVal FechaInicial As Date, ByVal FechaFinal As Date) As DataTable
        Dim Dt_Tmp As New DataTable
        Dim Conn As SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand
        Dim Da As SqlClient.SqlDataAdapter
        Dim Dt As New DataTable

        Try

            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlClient.SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CON_GetHistoricoVencimientos2_"

                .Parameters.Add("@fecha_inicial", FechaInicial)
                .Parameters.Add("@fecha_final", FechaFinal)

                Da = New SqlClient.SqlDataAdapter(Cmd)

                Da.Fill(Dt)

                Dt_Tmp = Dt

            End With

        Catch ex As Exception
            MessageBox.Show("GetHistoricoVencimientos : " & ex.Message)
        Finally
            Conn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            Conn.Dispose()

        End Try

        Return Dt_Tmp

    End Function

    ''' <summary>
    ''' Uses the date range of the other historical queries plus the three trimmed filter strings.
    ''' This is the filter set of GetVencimientosContratos3 without the document key and duration.
    ''' </summary>
    Public Shared Function GetHistoricoVencimientos3(ByVal FechaInicial As Date, ByVal FechaFinal As Date, ByVal FilSuc As String, ByVal FilTTrab As String, ByVal CveEmp As String) As DataTable
        Dim Dt_Tmp As New DataTable
        Dim Conn As SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand
        Dim Da As SqlClient.SqlDataAdapter
        Dim Dt As New DataTable

        Try

            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlClient.SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CON_GetHistoricoVencimientos3_"

                .Parameters.Add("@fecha_inicial", FechaInicial)
                .Parameters.Add("@fecha_final", FechaFinal)
                .Parameters.Add("@filtroSucursal", FilSuc.Trim)
                .Parameters.Add("@filtroTipoTrabajador", FilTTrab.Trim)
                .Parameters.Add("@cveemp", CveEmp.Trim)

                Da = New SqlClient.SqlDataAdapter(Cmd)

                Da.Fill(Dt)

                Dt_Tmp = Dt

            End With

        Catch ex As Exception
            MessageBox.Show("GetHistoricoVencimientos3 : " & ex.Message)
        Finally
            Conn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            Conn.Dispose()

        End Try

        Return Dt_Tmp

    End Function

    Public Shared Function GetHistoricoConsultaContratos(ByVal FechaInicial As Date, ByVal FechaFinal As Date, ByVal FilSuc As String, ByVal FilTTrab As String, ByVal CveEmp As String, ByVal CveDoc As String) As DataTable
        Dim Dt_Tmp As New DataTable
        Dim Conn As SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand
        Dim Da As SqlClient.SqlDataAdapter
        Dim Dt As New DataTable

        Try

            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlClient.SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CON_GetHistoricoConsultaContratos_"

                .Parameters.Add("@fecha_inicial", FechaInicial)
                .Parameters.Add("@fecha_final", FechaFinal)
                .Parameters.Add("@filtroSucursal", FilSuc.Trim)
                .Parameters.Add("@filtroTipoTrabajador", FilTTrab.Trim)
                .Parameters.Add("@cveemp", CveEmp.Trim)
                .Parameters.Add("@cvedoc", CveDoc.Trim)

                Da = New SqlClient.SqlDataAdapter(Cmd)

                Da.Fill(Dt)

                Dt_Tmp = Dt

            End With

        Catch ex As Exception
            MessageBox.Show("GetHistoricoConsultaContratos : " & ex.Message)
        Finally
            Conn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            Conn.Dispose()

        End Try

        Return Dt_Tmp

    End Function

    ''' <summary>
    ''' Runs sp_CON_ActualizaEstatusContrato_ for a worker with a previous and a current contract
    ''' id. It uses Fill rather than ExecuteNonQuery, so any result set the procedure selects comes
    ''' back as the table. If the procedure selects nothing, the table is empty.
    ''' </summary>
    Public Shared Function ActualizaEstatusContratos(ByVal ClaveTrabajador As String, ByVal id_anterior As Integer, ByVal id_actual As Integer) As DataTable
        Dim Dt_Tmp As New DataTable
        Dim Conn As SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand
        Dim Da As SqlClient.SqlDataAdapter
        Dim Dt As New DataTable

        Try

            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlClient.SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CON_ActualizaEstatusContrato_"

                .Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
                .Parameters.Add("@ID_ANT", id_anterior)
                .Parameters.Add("@ID_ACT", id_actual)

                Da = New SqlClient.SqlDataAdapter(Cmd)

                Da.Fill(Dt)

                Dt_Tmp = Dt

            End With

        Catch ex As Exception
            MessageBox.Show("ActualizaEstatusContratos : " & ex.Message)
        Finally
            Conn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            Conn.Dispose()

        End Try

        Return Dt_Tmp

    End Function


    ''' <summary>
    ''' Passes only the untrimmed worker key to sp_CON_ActualizaEstatusAfterDelete_. It uses the
    ''' same Fill-based pattern, so the returned table holds only what that procedure selects.
    ''' </summary>
    Public Shared Function ActualizaEstatusAfterDelete(ByVal ClaveTrabajador As String) As DataTable
        Dim Dt_Tmp As New DataTable
        Dim Conn As SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand
        Dim Da As SqlClient.SqlDataAdapter
        Dim Dt As New DataTable

        Try

            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlClient.SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CON_ActualizaEstatusAfterDelete_"

                .Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)

                Da = New SqlClient.SqlDataAdapter(Cmd)

                Da.Fill(Dt)

                Dt_Tmp = Dt

            End With

        Catch ex As Exception
            MessageBox.Show("ActualizaEstatusContratos : " & ex.Message)
        Finally
            Conn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            Conn.Dispose()

        End Try

        Return Dt_Tmp

    End Function


    ''' <summary>
    ''' Sends a new duration and end date for one expiry row, identified by IDVencimiento, plus the
    ''' trimmed Generar value. Both Duracion and FechaFinal are sent separately, and this code does
    ''' not derive one from the other. A caller that changes the duration must compute the matching
    ''' end date itself.
    ''' </summary>
    Public Shared Function ActualizaDuracionVencimientos(ByVal IDVencimiento As Integer, ByVal Duracion As Integer, ByVal FechaFinal As Date, ByVal Generar As String) As DataTable
        Dim Dt_Tmp As New DataTable
        Dim Conn As SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand
        Dim Da As SqlClient.SqlDataAdapter
        Dim Dt As New DataTable

        Try

            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlClient.SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CON_UpdateDuracionVencimientos_"

                .Parameters.Add("@ID_VENCIMIENTO", IDVencimiento)
                .Parameters.Add("@duracion", Duracion)
                .Parameters.Add("@fecha_final", FechaFinal)
                .Parameters.Add("@Generar", Generar.Trim)

                Da = New SqlClient.SqlDataAdapter(Cmd)

                Da.Fill(Dt)

                Dt_Tmp = Dt

            End With

        Catch ex As Exception
            MessageBox.Show("ActualizaDuracionVencimientos : " & ex.Message)
        Finally
            Conn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            Conn.Dispose()

        End Try

        Return Dt_Tmp

    End Function


    Public Shared Function ActualizaImprimeVencimientos(ByVal IDVencimiento As Integer, ByVal Imprime As String) As DataTable
        Dim Dt_Tmp As New DataTable
        Dim Conn As SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand
        Dim Da As SqlClient.SqlDataAdapter
        Dim Dt As New DataTable

        Try

            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlClient.SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CON_UpdateImprimeVencimientos_"

                .Parameters.Add("@ID_VENCIMIENTO", IDVencimiento)
                .Parameters.Add("@imprimir", Imprime.Trim)

                Da = New SqlClient.SqlDataAdapter(Cmd)

                Da.Fill(Dt)

                Dt_Tmp = Dt

            End With

        Catch ex As Exception
            MessageBox.Show("ActualizaImprimeVencimientos : " & ex.Message)
        Finally
            Conn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            Conn.Dispose()

        End Try

        Return Dt_Tmp

    End Function

    ''' <summary>
    ''' Reads txt30 from the dbENC23 row whose cve40 equals the trimmed key, passing the key as a
    ''' parameter rather than concatenating it into the SQL. On any failure, Resultado keeps its
    ''' default of Nothing, and that is what the caller receives.
    ''' </summary>
    Public Shared Function TomaArchivoDocumento(ByVal ClaveDocumento As String) As String
        Dim Conn As SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand
        Dim Resultado As String

        Try

            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlClient.SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.Text
                .CommandText = "select txt30 from dbENC23 where (cve40 = @CVE40)"
                .Parameters.Add("@CVE40", ClaveDocumento.Trim)

                ' ExecuteScalar returns the first column of the first row. The value is converted
                ' with CStr and then trimmed, so trailing padding from the column is removed.
                Resultado = CStr(.ExecuteScalar).Trim

            End With


        Catch ex As Exception
            MessageBox.Show("TomaArchivoDocumento : " & ex.Message)

        Finally
            ' Dispose closes an open connection, so no separate Close is needed. The Nothing
            ' checks cover a failure before either object was created.
            If Cmd IsNot Nothing Then Cmd.Dispose()
            If Conn IsNot Nothing Then Conn.Dispose()
        End Try

        Return Resultado

    End Function

    ''' <summary>
    ''' Same lookup, restricted by company. A row qualifies if its CLAVE_EMPRESA equals the trimmed
    ''' CveEmp or its APLICA is 1, so rows with APLICA = 1 match for any company. If several rows
    ''' qualify, ExecuteScalar takes the first one the server returns, because the query has no
    ''' ORDER BY.
    ''' </summary>
    Public Shared Function TomaArchivoDocumentoByEmpresa(ByVal ClaveDocumento As String, ByVal CveEmp As String) As String
        Dim Conn As SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand
        Dim Resultado As String

        Try

            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlClient.SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.Text
                .CommandText = "select txt30 from dbENC23 where (cve40 = @CVE40) AND ((CLAVE_EMPRESA = @CVEEMP) OR (APLICA = 1))"
                .Parameters.Add("@CVE40", ClaveDocumento.Trim)
                .Parameters.Add("@CVEEMP", CveEmp.Trim)

                Resultado = CStr(.ExecuteScalar).Trim

            End With


        Catch ex As Exception
            MessageBox.Show("TomaArchivoDocumento : " & ex.Message)

        Finally
            If Cmd IsNot Nothing Then Cmd.Dispose()
            If Conn IsNot Nothing Then Conn.Dispose()
        End Try

        Return Resultado

    End Function


    ''' <summary>
    ''' Returns one column of the dbENC23 row for the key, chosen by the trimmed Propiedad: "D"
    ''' reads IMP_DEFAULT and "R" reads IMP_RUTA.
    ''' </summary>
    Public Shared Function TomaPropiedadDocumento(ByVal ClaveDocumento As String, ByVal Propiedad As String) As String
        Dim Conn As SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand
        Dim Resultado As String

        Try

            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlClient.SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.Text

                ' These are two independent If blocks, not If/Else, and at most one can match. Any
                ' other Propiedad leaves CommandText unset, so ExecuteScalar throws, the message
                ' appears and Nothing is returned.
                If Propiedad.Trim = "D" Then
                    .CommandText = "select IMP_DEFAULT from dbENC23 where (cve40 = @CVE40)"
                End If

                If Propiedad.Trim = "R" Then
                    .CommandText = "select IMP_RUTA from dbENC23 where (cve40 = @CVE40)"
                End If

                ' The parameter is added after the text is chosen. The same @CVE40 name serves
                ' either query.
                .Parameters.Add("@CVE40", ClaveDocumento.Trim)

                Resultado = CStr(.ExecuteScalar).Trim

            End With


        Catch ex As Exception
            MessageBox.Show("TomaPropiedadDocumento : " & ex.Message)

        Finally
            If Cmd IsNot Nothing Then Cmd.Dispose()
            If Conn IsNot Nothing Then Conn.Dispose()
        End Try

        Return Resultado

    End Function


    ''' <summary>
    ''' Runs sp_CON_SeleccionaTrabContrato_ with the trimmed worker key, the contract id, the Borra
    ''' value and the document key. It fills a local table that is never handed back to the caller.
    ''' </summary>
    Public Shared Function CargaTrabajadoresContrato(ByVal Clave_Trabajador As String, ByVal IdCon As Integer, ByVal Borra As String, ByVal CveDoc As String) As Integer
        Dim Conn As SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand
        Dim Da As SqlClient.SqlDataAdapter
        Dim Dt As New DataTable
        Dim Tipo As Integer = 0

        Try

            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlClient.SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CON_SeleccionaTrabContrato_"

                .Parameters.Add("@CLAVE_TRABAJADOR", Clave_Trabajador.Trim)
                .Parameters.Add("@IDCONT", IdCon)
                .Parameters.Add("@BORRA", Borra.Trim)
                .Parameters.Add("@CVEDOC", CveDoc.Trim)

                Da = New SqlClient.SqlDataAdapter(Cmd)

                Da.Fill(Dt)

                ' A Return inside the Try still runs Finally before the method exits. Tipo starts
                ' at 0 and nothing changes it. A caught failure falls off the end, which also
                ' yields the Integer default of 0, so the caller receives 0 either way.
                Return Tipo

            End With

        Catch ex As Exception
            MessageBox.Show("ActualizaDuracionVencimientos : " & ex.Message)
        Finally
            Conn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            Conn.Dispose()

        End Try

    End Function


End Class

End Namespace
