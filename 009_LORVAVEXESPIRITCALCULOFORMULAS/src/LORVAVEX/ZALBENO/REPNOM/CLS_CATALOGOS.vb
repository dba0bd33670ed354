' Runs SQL Server stored procedures for the payroll report screens and returns their results.
' Nearly every function opens a connection from gCONFIG.CONN_STRING_SIST, adds parameters by name,
' fills one DataTable and returns it. GetPeriodoByClaveFromBookEmpresa_ instead runs parameterised
' SQL on gCONFIG.CONN_STRING_BOOK and maps the first row into a CLS_PERIODO. Instance functions
' read properties that the caller sets first, while Shared ones take arguments. No connection
' outlives a call, so procedures can share results only through tables; Calculo_Costos and the
' GetCostos readers have only the gUSUARIO login in common. An exception inside a Try becomes a
' message box and a Nothing or False result.
Imports LORVAVEX.ESPIRIT.REPNOM
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Data.SqlTypes

Namespace Global.LORVAVEX.ZALBENO.REPNOM
''' <summary>
''' Data access for the payroll reports. Shared methods take every value as an argument. Instance
''' methods (AfectaPolizaUUID, ConsultaUUID, PolizaUUID, CargaTmpRelacionUUID, ActualizaFirmas,
''' ActualizaFirmasByEmpresa) read the properties below, so those properties must be set before the
''' call. Every method opens its own connection. On any exception it shows a message box and returns
''' Nothing (False for the Boolean methods) instead of throwing, so callers have to check the
''' result.
''' </summary>
Public Class CLS_CATALOGOS

#Region "Propiedades"
    Private da As LORVAVEX.PROCNASA.DataAccess.DataHelper
    ''' <summary>
    ''' String properties start as Nothing, and the instance methods call Trim on them. Any string
    ''' one of those methods sends that was left unset throws NullReferenceException before the
    ''' procedure runs, which ends in the message box and a Nothing result. Date properties start at
    ''' Date.MinValue, which is below the range SQL Server's datetime accepts, so an unset date
    ''' fails when the command executes.
    ''' </summary>
    Public Property Fecha_F As Date
    Public Property Fecha_I As Date
    Public Property FecPoliza As Date
    ''' <summary>
    ''' NumPoliza is read by AfectaPolizaUUID and PolizaUUID, and both trim it. A policy number held
    ''' as " 0150 " therefore reaches either procedure as "0150", and a value of only spaces reaches
    ''' it as an empty string.
    ''' </summary>
    Public Property NumPoliza As String
    ''' <summary>
    ''' Consulta is an Integer read only by ConsultaUUID. It cannot be Nothing, so unlike the String
    ''' properties it never makes the call throw before the procedure runs.
    ''' </summary>
    Public Property Consulta As Integer
    ''' <summary>
    ''' Fecha, FechaTimbrado and FechaCancelado are read only by CargaTmpRelacionUUID, through their
    ''' backing fields. None of the other instance methods sends them, so they can stay unset on an
    ''' object used only for the poliza or signature calls.
    ''' </summary>
    Public Property Fecha As Date
    Public Property FechaTimbrado As Date
    Public Property FechaCancelado As Date
    ''' <summary>
    ''' Operacion is a String. CargaTmpRelacionUUID sends it as trimmed text.
    ''' ActualizaFirmasByEmpresa converts it with CInt, so for that call it must hold a number: "3"
    ''' gives 3, "2.5" rounds to the even value 2, and "abc" throws and ends in the message box.
    ''' </summary>
    Public Property Operacion As String
    Public Property Tipo As String
    ''' <summary>
    ''' Subtotal is a Double and goes out as a float parameter, so a value like 0.1 is carried as
    ''' the nearest binary fraction, not as an exact decimal.
    ''' </summary>
    Public Property Subtotal As Double
    Public Property Uuid As String
    ''' <summary>
    ''' Empleado is read only by CargaTmpRelacionUUID, so it matters only when loading relation
    ''' rows.
    ''' </summary>
    Public Property Empleado As String
    ''' <summary>
    ''' Periodo, Tiponomina and Sucursal are read by ConsultaUUID, PolizaUUID and
    ''' CargaTmpRelacionUUID, and always trimmed. An object reused across those calls sends the same
    ''' values to each one until the caller changes them.
    ''' </summary>
    Public Property Periodo As String
    Public Property Tiponomina As String
    Public Property Sucursal As String
    Public Property Empresa As String
    Public Property Titulo1 As String
    Public Property Titulo2 As String
    Public Property Titulo3 As String
    Public Property Titulo4 As String
    ''' <summary>
    ''' Raya1 to Raya4 are sent trimmed by both signature methods, so a line drawn with padding
    ''' spaces loses them at both ends before storage.
    ''' </summary>
    Public Property Raya1 As String
    Public Property Raya2 As String
    Public Property Raya3 As String
    Public Property Raya4 As String
    ''' <summary>
    ''' Subt1A to Subt4A form the first subtitle row. ActualizaFirmas and ActualizaFirmasByEmpresa
    ''' send it right after the four Raya values.
    ''' </summary>
    Public Property Subt1A As String
    Public Property Subt2A As String
    Public Property Subt3A As String
    Public Property Subt4A As String
    ''' <summary>
    ''' Subt1B to Subt4B form the second subtitle row and are the last signature values sent.
    ''' ActualizaFirmasByEmpresa appends the company and operation after them.
    ''' </summary>
    Public Property Subt1B As String
    Public Property Subt2B As String
    Public Property Subt3B As String
    Public Property Subt4B As String


#End Region


    Public Shared Function Calculo_Proyeccion(ByVal FiltroEmpresa As String, ByVal EjerAct As Integer, ByVal EjerProy As Integer, ByVal CadenaSucursal As String, ByVal CadenaTipoTrabajador As String, ByVal CadenaAgrupado As String, ByVal EjercicioAcum As Integer, ByVal Acumulado As Integer) As DataTable

        ' dt, cn, cm and dap are declared here, outside the Try, so that the Finally block can
        ' reach all four. Only dt gets a value before the Try starts.
        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        ' The table is created ahead of the Try so that dt is already set when Finally calls
        ' dt.Dispose, even if building or opening the connection throws first.
        dt = New DataTable()

        ' Pattern shared by the stored-procedure methods in this class: a fresh connection per
        ' call, a 30000-second timeout, parameters typed from their .NET values (String as
        ' nvarchar, Integer as int, Date as datetime, Double as float, Boolean as bit), and only
        ' the first result set loaded into the table.
        Try
            ' Each call opens and closes its own connection. Temporary tables and session settings
            ' created in one call are therefore gone by the next. Anything one procedure here
            ' leaves for another has to live in ordinary tables.
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            ' The connection is opened explicitly before Fill. A data adapter leaves an already
            ' open connection open, so the Close in Finally is what ends it, on both the success
            ' path and the exception path.
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            ' CommandTimeout is in seconds. 30000 s is 500 minutes, about 8 h 20 min, so a slow
            ' procedure keeps the caller waiting that long before the timeout exception reaches
            ' the Catch.
            cm.CommandTimeout = 30000
            ' With CommandType.StoredProcedure, CommandText is read as a procedure name, and
            ' SqlClient sends each parameter under its @ name. The order of the Add calls
            ' therefore does not decide which value each procedure parameter gets, but every name
            ' must match one the procedure declares.
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CalculaProyeccion_"
            ' Parameters.Add(name, value) infers the SQL type from the value's runtime type.
            ' Changing a variable's .NET type therefore changes the parameter type the procedure
            ' receives.
            cm.Parameters.Add("@CVEEMPRESA", FiltroEmpresa.Trim())
            ' EjerAct, EjerProy, EjercicioAcum and Acumulado are Integers sent as int with no
            ' range check. A 0 in any of them reaches the procedure as 0, not as NULL.
            cm.Parameters.Add("@EJERACT", EjerAct)
            cm.Parameters.Add("@EJERPROY", EjerProy)
            ' Trim removes spaces only at the two ends of each filter string. A list such as " A,
            ' B " reaches the procedure as "A, B", with the inner space kept, so any splitting of
            ' the list is up to the procedure.
            cm.Parameters.Add("@FILTROSUCURSAL", CadenaSucursal.Trim())
            cm.Parameters.Add("@FILTROTIPOTRAB", CadenaTipoTrabajador.Trim())
            cm.Parameters.Add("@FILTROAGRUPA", CadenaAgrupado.Trim())
            cm.Parameters.Add("@EJERACUM", EjercicioAcum)
            cm.Parameters.Add("@ACUMULADO", Acumulado)
            ' gUSUARIO.Login is read at call time. If no user is loaded, this line throws and the
            ' method returns Nothing.
            cm.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim())
            ' The adapter takes cm as its SelectCommand, so Fill executes the stored procedure,
            ' with all parameters added above, and reads its first result set.
            dap = New SqlClient.SqlDataAdapter(cm)
            ' Fill(DataTable) loads only the first result set. Extra result sets are dropped. A
            ' procedure that selects nothing leaves the table with no columns and no rows.
            dap.Fill(dt)
            ' The return value is taken before Finally runs. The cleanup in Finally then runs on
            ' both the success path and the exception path.
            Return dt
        Catch ex As Exception
            ' The Catch does not return a value, so after the message the function yields Nothing.
            MessageBox.Show("Calculo_Proyeccion : " + ex.Message)
        Finally
            ' Close returns the connection to the pool when pooling is on. The Dispose that
            ' follows does the same work again on an already closed connection.
            cn.Close()
            ' The null-conditional ?. skips Dispose for a command or adapter that was never
            ' created because an earlier step in the Try threw.
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Sends no arguments. The rows returned depend only on what the database holds when the call
    ''' runs.
    ''' </summary>
    Public Shared Function GetCalculoProyeccionDet() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' No parameters are added. A procedure of this name that declares a parameter with no
            ' default rejects the call, and the method shows the message and returns Nothing.
            cm.CommandText = "sp_GetCalculoProyeccionDet_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCalculoProyeccionDet : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Sends no arguments. Like GetCalculoProyeccionDet, the result depends only on data already
    ''' stored.
    ''' </summary>
    Public Shared Function GetCalculoProyeccionStaff() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' This reader differs from GetCalculoProyeccionDet only in the procedure name and the
            ' message label. The columns of the returned table are whatever that procedure
            ' selects.
            cm.CommandText = "sp_GetCalculoProyeccionStaff_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCalculoProyeccionStaff : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Sends no arguments. Reads the general projection summary as stored at call time.
    ''' </summary>
    Public Shared Function GetCalculoProyeccionResGral() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' Like the detail and staff readers, this call sends no company, exercise or user. Any
            ' narrowing of the summary is decided inside the procedure.
            cm.CommandText = "sp_GetCalculoProyeccionResGral_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCalculoProyeccionResGral : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Instance method that reads Uuid, NumPoliza and FecPoliza. Uuid and NumPoliza must not be
    ''' Nothing, and FecPoliza must hold a real date. The returned table is whatever the procedure
    ''' selects first, possibly an empty table with no columns.
    ''' </summary>
    Public Function AfectaPolizaUUID() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' AfectaPolizaUUID changes no property of this object, so the same Uuid, NumPoliza and
            ' FecPoliza stay in place for a later ConsultaUUID or PolizaUUID call on the same
            ' instance.
            cm.CommandText = "sp_AfectaPolizaUUID_"
            ' Both strings are trimmed, so surrounding spaces never reach the procedure. A value
            ' that is only spaces goes out as an empty string.
            cm.Parameters.Add("@UUID", Me._Uuid.Trim())
            cm.Parameters.Add("@NUMPOLIZA", Me._NumPoliza.Trim())
            ' FecPoliza goes as datetime with its time part. If the procedure compares it with a
            ' date-only value, a time other than midnight can make two values on the same day
            ' differ.
            cm.Parameters.Add("@FECHAPOLIZA", Me._FecPoliza)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("AfectaPolizaUUID : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Instance method that reads Tipo, Empresa, Sucursal, Tiponomina, Periodo, Consulta, Fecha_I
    ''' and Fecha_F. All five strings must be non-Nothing. Both dates are always sent, so both must
    ''' be set, even if the caller only cares about the other filters.
    ''' </summary>
    Public Function ConsultaUUID() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' ConsultaUUID and PolizaUUID send the same five text filters under the same names and
            ' in the same order. They differ only in @CONSULTA plus the date pair here, versus
            ' @NUMPOLIZA plus @FECPOLIZA there.
            cm.CommandText = "sp_GetConsultaUUID_"
            ' Each Trim runs before the procedure is reached, so the first Nothing among Tipo,
            ' Empresa, Sucursal, Tiponomina and Periodo stops the call at that line.
            cm.Parameters.Add("@TIPO", Me._Tipo.Trim())
            cm.Parameters.Add("@EMPRESA", Me._Empresa.Trim())
            cm.Parameters.Add("@SUCURSAL", Me._Sucursal.Trim())
            cm.Parameters.Add("@TIPONOMINA", Me._Tiponomina.Trim())
            cm.Parameters.Add("@PERIODO", Me._Periodo.Trim())
            ' Consulta goes as int. Its default of 0 is sent if the caller never assigns it.
            cm.Parameters.Add("@CONSULTA", Me._Consulta)
            ' Both range ends keep their time parts. A Fecha_F set to midnight marks the very
            ' start of that day, so whether rows later that day fall inside depends on how the
            ' procedure compares the two values.
            cm.Parameters.Add("@FECHA_I", Me._Fecha_I)
            cm.Parameters.Add("@FECHA_F", Me._Fecha_F)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("ConsultaUUID : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Instance method that reads Tipo, Empresa, Sucursal, Tiponomina, Periodo, NumPoliza and
    ''' FecPoliza. It sends no Consulta and no date range. FecPoliza is the only date and must be
    ''' set.
    ''' </summary>
    Public Function PolizaUUID() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' PolizaUUID calls a different procedure from ConsultaUUID but reads five of the same
            ' properties. One object can serve both calls once NumPoliza and FecPoliza are also
            ' set, because neither method changes any property.
            cm.CommandText = "sp_GetPolizaUUID_"
            cm.Parameters.Add("@TIPO", Me._Tipo.Trim())
            cm.Parameters.Add("@EMPRESA", Me._Empresa.Trim())
            cm.Parameters.Add("@SUCURSAL", Me._Sucursal.Trim())
            cm.Parameters.Add("@TIPONOMINA", Me._Tiponomina.Trim())
            cm.Parameters.Add("@PERIODO", Me._Periodo.Trim())
            ' NumPoliza is trimmed here just as in AfectaPolizaUUID, so both procedures receive
            ' the policy number in the same unpadded form.
            cm.Parameters.Add("@NUMPOLIZA", Me._NumPoliza.Trim())
            cm.Parameters.Add("@FECPOLIZA", Me._FecPoliza)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("PolizaUUID : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Shared counterpart of the temporary-relation calls. Operacion here is an Integer sent as
    ''' int, while CargaTmpRelacionUUID sends its Operacion as text. Tipo is trimmed and must not be
    ''' Nothing.
    ''' </summary>
    Public Shared Function AfectaTmpRelacionUUID(ByVal Tipo As String, ByVal Operacion As Integer) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' Being Shared, this method ignores every property of any CLS_CATALOGOS instance; only
            ' its two arguments shape the call.
            cm.CommandText = "sp_AfectaTmpRelacionUUID_"
            cm.Parameters.Add("@TIPO", Tipo.Trim())
            ' For example, an Operacion of 1 goes as int 1 here, whereas the Operacion property of
            ' CargaTmpRelacionUUID holding "1" would go as the text "1".
            cm.Parameters.Add("@OPERACION", Operacion)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("AfectaTmpRelacionUUID : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Sends no arguments. It returns whatever the temporary relation table holds at call time,
    ''' which includes rows loaded through CargaTmpRelacionUUID under any connection.
    ''' </summary>
    Public Shared Function GetTmpRelacionUUID() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' No key is sent from here. The rows come back in whatever order the procedure selects
            ' them, and the method does no sorting or filtering of its own.
            cm.CommandText = "sp_GetTmpRelacionUUID_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTmpRelacionUUID : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Instance method that sends every relation field of the object. Operacion, Tipo, Empresa,
    ''' Sucursal, Tiponomina, Periodo, Empleado and Uuid must all be non-Nothing. Subtotal goes as
    ''' float, and Fecha, FechaTimbrado and FechaCancelado go as datetime. A Date property cannot
    ''' carry a database NULL: assigning Nothing to it yields Date.MinValue, which the server
    ''' rejects. So every one of the three dates needs an in-range value.
    ''' </summary>
    Public Function CargaTmpRelacionUUID() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' The procedure receives fourteen named values in one call. Building the relation
            ' therefore takes one CargaTmpRelacionUUID call per relation row, each with the
            ' properties set for that row.
            cm.CommandText = "sp_CargaTmpRelacionUUID_"
            ' Operacion is trimmed and sent as text, not converted to a number as in
            ' ActualizaFirmasByEmpresa.
            cm.Parameters.Add("@OPERACION", Me._Operacion.Trim())
            cm.Parameters.Add("@TIPO", Me._Tipo.Trim())
            cm.Parameters.Add("@EMPRESA", Me._Empresa.Trim())
            cm.Parameters.Add("@SUCURSAL", Me._Sucursal.Trim())
            cm.Parameters.Add("@TIPONOMINA", Me._Tiponomina.Trim())
            cm.Parameters.Add("@PERIODO", Me._Periodo.Trim())
            ' Empleado is trimmed, so a worker key padded as "  0042" arrives as "0042". Leading
            ' zeros are kept, because Trim removes only white space.
            cm.Parameters.Add("@EMPLEADO", Me._Empleado.Trim())
            cm.Parameters.Add("@UUID", Me._Uuid.Trim())
            ' A Subtotal of 1234.5 travels exactly as float 1234.5, since .5 is a binary fraction.
            ' Amounts like 10.10 do not, and arrive as the nearest double.
            cm.Parameters.Add("@SUBTOTAL", Me._Subtotal)
            ' _fecha, _fechaTimbrado and _fechaCancelado are the backing fields of Fecha,
            ' FechaTimbrado and FechaCancelado. Visual Basic names are case-insensitive.
            cm.Parameters.Add("@FECHA", Me._fecha)
            cm.Parameters.Add("@FECHATIMBRADO", Me._fechaTimbrado)
            cm.Parameters.Add("@FECHACANCELADO", Me._fechaCancelado)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CargaTmpRelacionUUID : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Sends no arguments. It returns the stored report signature lines, the same fields that
    ''' ActualizaFirmas writes.
    ''' </summary>
    Public Shared Function GetFirmas() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' No company argument is sent, unlike ActualizaFirmasByEmpresa, so this read cannot
            ' ask for one company's signatures through an argument.
            cm.CommandText = "sp_GetFirmas_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetFirmas : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Instance method that sends the sixteen signature fields: four titles, four lines (Raya) and
    ''' two subtitle rows (Subt?A, Subt?B). All sixteen must be non-Nothing, so a blank slot has to
    ''' be set to an empty string, not left unset.
    ''' </summary>
    Public Function ActualizaFirmas() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' The write goes through a stored procedure but still fills a DataTable. Any rows the
            ' procedure selects after updating come back to the caller, and a procedure that
            ' selects nothing yields a table with no columns.
            cm.CommandText = "sp_ActualizaFirmas_"
            ' Each value is trimmed. Trailing spaces used to pad a signature line are removed
            ' before storage.
            cm.Parameters.Add("@TITULO1", Me._Titulo1.Trim())
            cm.Parameters.Add("@TITULO2", Me._Titulo2.Trim())
            cm.Parameters.Add("@TITULO3", Me._Titulo3.Trim())
            cm.Parameters.Add("@TITULO4", Me._Titulo4.Trim())
            cm.Parameters.Add("@RAYA1", Me._Raya1.Trim())
            cm.Parameters.Add("@RAYA2", Me._Raya2.Trim())
            cm.Parameters.Add("@RAYA3", Me._Raya3.Trim())
            cm.Parameters.Add("@RAYA4", Me._Raya4.Trim())
            ' The A row is sent before the B row, each in 1 to 4 order. It is the parameter names,
            ' not this order, that decide where each value lands.
            cm.Parameters.Add("@SUBT1A", Me._Subt1A.Trim())
            cm.Parameters.Add("@SUBT2A", Me._Subt2A.Trim())
            cm.Parameters.Add("@SUBT3A", Me._Subt3A.Trim())
            cm.Parameters.Add("@SUBT4A", Me._Subt4A.Trim())
            cm.Parameters.Add("@SUBT1B", Me._Subt1B.Trim())
            cm.Parameters.Add("@SUBT2B", Me._Subt2B.Trim())
            cm.Parameters.Add("@SUBT3B", Me._Subt3B.Trim())
            cm.Parameters.Add("@SUBT4B", Me._Subt4B.Trim())
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("ActualizaFirmas : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same sixteen fields as ActualizaFirmas, plus the company key and a numeric operation, and a
    ''' different procedure. Empresa must be non-Nothing, and Operacion must convert with CInt.
    ''' </summary>
    Public Function ActualizaFirmasByEmpresa() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' This procedure receives the company key and operation in addition to the sixteen
            ' signature values. A change to the signature fields therefore has to be made in both
            ' signature methods to keep them in step.
            cm.CommandText = "sp_ActualizaFirmasByEmpresa_"
            cm.Parameters.Add("@TITULO1", Me._Titulo1.Trim())
            cm.Parameters.Add("@TITULO2", Me._Titulo2.Trim())
            cm.Parameters.Add("@TITULO3", Me._Titulo3.Trim())
            cm.Parameters.Add("@TITULO4", Me._Titulo4.Trim())
            cm.Parameters.Add("@RAYA1", Me._Raya1.Trim())
            cm.Parameters.Add("@RAYA2", Me._Raya2.Trim())
            cm.Parameters.Add("@RAYA3", Me._Raya3.Trim())
            cm.Parameters.Add("@RAYA4", Me._Raya4.Trim())
            cm.Parameters.Add("@SUBT1A", Me._Subt1A.Trim())
            cm.Parameters.Add("@SUBT2A", Me._Subt2A.Trim())
            cm.Parameters.Add("@SUBT3A", Me._Subt3A.Trim())
            cm.Parameters.Add("@SUBT4A", Me._Subt4A.Trim())
            cm.Parameters.Add("@SUBT1B", Me._Subt1B.Trim())
            cm.Parameters.Add("@SUBT2B", Me._Subt2B.Trim())
            cm.Parameters.Add("@SUBT3B", Me._Subt3B.Trim())
            cm.Parameters.Add("@SUBT4B", Me._Subt4B.Trim())
            ' Empresa is the same property the UUID methods send as @EMPRESA. Here it goes out as
            ' @CLAVE_EMPRESA, trimmed, and a Nothing value throws before the CInt line is reached.
            cm.Parameters.Add("@CLAVE_EMPRESA", Me._Empresa.Trim())
            ' CInt runs inside the Try, so a non-numeric Operacion raises InvalidCastException
            ' here and the call ends in the message box with Nothing.
            cm.Parameters.Add("@OPERACION", CInt(Me._Operacion))
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            ' The message prefix is "ActualizaFirmas", the same text the method above uses, so the
            ' box alone does not tell which of the two calls failed.
            MessageBox.Show("ActualizaFirmas : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' First of three methods with the same nine arguments, each calling its own trust-fund
    ''' procedure. The company, branch, trust, cost-centre, payroll and period strings are trimmed.
    ''' EdoFin goes as int, and FecIni and FecFin go as datetime.
    ''' </summary>
    Public Shared Function GetCalculoFideicomisoFlujoNomina(ByVal CveEmp As String, ByVal FilSuc As String, ByVal FilFid As String, ByVal FilCen As String, ByVal CveNom As String, ByVal CvePer As String, ByVal EdoFin As Integer, ByVal FecIni As Date, ByVal FecFin As Date) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' The six text arguments are each trimmed, so any one of them being Nothing throws at
            ' its own line. An empty string is accepted and sent as "".
            cm.CommandText = "sp_CAT_GetFideicomisoFlujoNomina_"
            cm.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim())
            cm.Parameters.Add("@filtroSucursales", FilSuc.Trim())
            cm.Parameters.Add("@filtroFideicomiso", FilFid.Trim())
            cm.Parameters.Add("@filtroCentrosCosto", FilCen.Trim())
            cm.Parameters.Add("@cveNomina", CveNom.Trim())
            cm.Parameters.Add("@cvePeriodo", CvePer.Trim())
            ' EdoFin goes as int, so 0 is sent as 0 and never as NULL. What each code means is
            ' decided by the procedure.
            cm.Parameters.Add("@EdoFiniquito", EdoFin)
            ' FecIni and FecFin are sent exactly as passed, with no check that FecIni comes first
            ' and no change to their time parts.
            cm.Parameters.Add("@FecIni", FecIni)
            cm.Parameters.Add("@FecFin", FecFin)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCalculoFideicomisoFlujoNomina : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same arguments and handling as GetCalculoFideicomisoFlujoNomina, against the Relativos
    ''' procedure.
    ''' </summary>
    Public Shared Function GetCalculoFideicomisoFlujoRelativos(ByVal CveEmp As String, ByVal FilSuc As String, ByVal FilFid As String, ByVal FilCen As String, ByVal CveNom As String, ByVal CvePer As String, ByVal EdoFin As Integer, ByVal FecIni As Date, ByVal FecFin As Date) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' Only CommandText and the message label differ from GetCalculoFideicomisoFlujoNomina.
            ' The nine parameter names and types are identical, so a new parameter must be added
            ' to all three trust-fund methods to keep them matching.
            cm.CommandText = "sp_CAT_GetFideicomisoFlujoRelativos_"
            cm.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim())
            cm.Parameters.Add("@filtroSucursales", FilSuc.Trim())
            cm.Parameters.Add("@filtroFideicomiso", FilFid.Trim())
            cm.Parameters.Add("@filtroCentrosCosto", FilCen.Trim())
            cm.Parameters.Add("@cveNomina", CveNom.Trim())
            cm.Parameters.Add("@cvePeriodo", CvePer.Trim())
            cm.Parameters.Add("@EdoFiniquito", EdoFin)
            cm.Parameters.Add("@FecIni", FecIni)
            cm.Parameters.Add("@FecFin", FecFin)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCalculoFideicomisoFlujoRelativos : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same arguments and handling as GetCalculoFideicomisoFlujoNomina, against the Fusionados
    ''' procedure.
    ''' </summary>
    Public Shared Function GetCalculoFideicomisoFusionados(ByVal CveEmp As String, ByVal FilSuc As String, ByVal FilFid As String, ByVal FilCen As String, ByVal CveNom As String, ByVal CvePer As String, ByVal EdoFin As Integer, ByVal FecIni As Date, ByVal FecFin As Date) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' This procedure name has no "Flujo" segment, unlike the other two trust-fund
            ' procedures, even though it takes the same nine parameters.
            cm.CommandText = "sp_CAT_GetFideicomisoFusionados_"
            cm.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim())
            cm.Parameters.Add("@filtroSucursales", FilSuc.Trim())
            cm.Parameters.Add("@filtroFideicomiso", FilFid.Trim())
            cm.Parameters.Add("@filtroCentrosCosto", FilCen.Trim())
            cm.Parameters.Add("@cveNomina", CveNom.Trim())
            cm.Parameters.Add("@cvePeriodo", CvePer.Trim())
            cm.Parameters.Add("@EdoFiniquito", EdoFin)
            cm.Parameters.Add("@FecIni", FecIni)
            cm.Parameters.Add("@FecFin", FecFin)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCalculoFideicomisoFusionados : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Reads one payroll period's settings for a payroll type, period key and company from the
    ''' CONN_STRING_BOOK database, not CONN_STRING_SIST. It returns a filled CLS_PERIODO. It returns
    ''' Nothing when no row matches, and also Nothing after the message box when anything throws. A
    ''' caller can only tell the two apart by whether a message appeared.
    ''' </summary>
    Public Shared Function GetPeriodoByClaveFromBookEmpresa_(ByVal TipoNomina As String, ByVal ClavePeriodo As String, ByVal CveEmpresa As String) As CLS_PERIODO
        Try
            ' The table is declared inside the Try, so it belongs to the success path only. The
            ' Catch cannot see it and returns no partial data.
            Dim dt As New DataTable()

            ' The Using blocks dispose the connection, command and adapter even when Fill throws.
            ' The connection is never opened explicitly: Fill opens a closed connection itself and
            ' closes it again when done.
            Using cn As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_BOOK)
                ' Each yes/no column becomes 1 only when its value, upper-cased and right-trimmed,
                ' is 'SI' or 'S'. So 'si ', 'S' and 'Si' give 1, while ' SI' (leading space),
                ' 'YES' and NULL give 0, because a NULL comparison is not true and falls to ELSE.
                ' The INNER JOINs drop a period whose detail has no payroll-type header or whose
                ' num49 has no dbENC45 row, and such a period then reads as not found. The NUM_DOC
                ' > 0 conditions exclude rows with a zero or negative document number.
                Using cm As New SqlClient.SqlCommand("SELECT   D.cve64 AS CLAVE_PERIODO, D.fha64 AS fecha_inicial, D.fha65 AS fecha_final, D.num48 AS dias, " + _
                        "(CASE WHEN UPPER(RTRIM(cve65))='SI' OR UPPER(RTRIM(cve65))='S' THEN 1 ELSE 0 END) AS mes_inicia, " + _
                        "(CASE WHEN UPPER(RTRIM(cve66))='SI' OR UPPER(RTRIM(cve66))='S' THEN 1 ELSE 0 END) AS mes_final, " + _
                        "(CASE WHEN UPPER(RTRIM(cve69))='SI' OR UPPER(RTRIM(cve69))='S' THEN 1 ELSE 0 END) AS bim_inicia, " + _
                        "(CASE WHEN UPPER(RTRIM(cve70))='SI' OR UPPER(RTRIM(cve70))='S' THEN 1 ELSE 0 END) AS bim_final, " + _
                        "(CASE WHEN UPPER(RTRIM(cve67))='SI' OR UPPER(RTRIM(cve67))='S' THEN 1 ELSE 0 END) AS anio_inicia, " + _
                        "(CASE WHEN UPPER(RTRIM(cve68))='SI' OR UPPER(RTRIM(cve68))='S' THEN 1 ELSE 0 END) AS anio_final, " + _
                        "(CASE WHEN UPPER(RTRIM(cve71))='SI' OR UPPER(RTRIM(cve71))='S' THEN 1 ELSE 0 END) AS especial, " + _
                        "D.fha538 AS fecha_corte_i, D.fha539 AS fecha_corte_f, P.cve73 AS mes_acumulacion, D.ejercicio, UPPER(TN.categoria) as categoria " + _
                        "FROM dbo.dbENC46 TN inner join dbo.dbDET46 D ON TN.NUM_DOC = D.NUM_DOC " + _
                        "                    INNER JOIN dbo.dbENC45 P ON D.num49 = P.NUM_DOC " + _
                        " WHERE (TN.NUM_DOC > 0) and (D.NUM_DOC > 0) AND" + _
                        "        (TN.cve63 = @TIPO_NOMINA) and (TN.clave_empresa = @CLAVE_EMPRESA) and " + _
                        "        (D.cve64 = @CLAVE_PERIODO)", cn)
                    ' Values are bound as parameters, not spliced into the SQL text, so quotes in
                    ' a key cannot change the query. AddWithValue types the trimmed strings as
                    ' nvarchar.
                    cm.Parameters.AddWithValue("@TIPO_NOMINA", TipoNomina.Trim)
                    ' SqlClient binds text-command parameters by name, so adding @CLAVE_EMPRESA
                    ' between the other two does not affect which placeholder in the SQL each
                    ' value fills.
                    cm.Parameters.AddWithValue("@CLAVE_EMPRESA", CveEmpresa.Trim())
                    cm.Parameters.AddWithValue("@CLAVE_PERIODO", ClavePeriodo.Trim)
                    Using dap As New SqlClient.SqlDataAdapter(cm)
                        dap.Fill(dt)
                    End Using
                End Using
            End Using

            ' Only the first row is used. The query has no ORDER BY, so if several rows share the
            ' same type, company and period key, which one comes first is not fixed.
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                Dim unR As DataRow = dt.Rows(0)

                ' A new CLS_PERIODO is built on every call. Nothing is cached, so two calls with
                ' the same keys query the database twice and return separate objects.
                Dim cls As New CLS_PERIODO

                ' These assignments convert each column to its property's type. A NULL in a column
                ' whose property cannot hold DBNull throws here, and the method returns Nothing
                ' after the message box.
                cls.Clave = unR("CLAVE_PERIODO")
                cls.FechaInicial = unR("fecha_inicial")
                cls.FechaFinal = unR("fecha_final")
                ' Dias is copied from num48 of the detail row. It is not recomputed from the start
                ' and end dates, so it matches them only as far as the stored data does.
                cls.Dias = unR("dias")
                ' The seven flag columns come from CASE expressions whose ELSE is 0, so they
                ' always arrive as int 1 or 0, never NULL. These assignments cannot fail on
                ' DBNull.
                cls.MesInicio = unR("mes_inicia")
                cls.MesFin = unR("mes_final")
                cls.BimestreInicio = unR("bim_inicia")
                cls.BimestreFin = unR("bim_final")

                cls.AnioInicio = unR("anio_inicia")
                cls.AnioFin = unR("anio_final")
                cls.Especial = unR("especial")

                ' The cut-off dates come from their own columns, fha538 and fha539, separate from
                ' fha64 and fha65. A period's cut-off range can therefore differ from its start
                ' and end.
                cls.FechaCorteInicial = unR("fecha_corte_i")
                cls.FechaCorteFinal = unR("fecha_corte_f")
                cls.Ejercicio = unR("ejercicio")
                ' UPPER in the query means categoria arrives upper-case, or NULL, so callers
                ' comparing it can use upper-case text.
                cls.categoria = unR("categoria")

                ' IIf evaluates both branches. A NULL month becomes 0, CStr gives "0", and that
                ' falls to Case Else. With the default binary string comparison only exact
                ' upper-case Spanish month names match: "MARZO " trims to "MARZO" and gives 3,
                ' while "Marzo" gives 0.
                Select Case CStr(IIf(IsDBNull(unR("mes_acumulacion")) = False, unR("mes_acumulacion"), 0)).Trim
                    Case "ENERO" : cls.MesAcumula = 1
                    Case "FEBRERO" : cls.MesAcumula = 2
                    Case "MARZO" : cls.MesAcumula = 3
                    Case "ABRIL" : cls.MesAcumula = 4
                    Case "MAYO" : cls.MesAcumula = 5
                    Case "JUNIO" : cls.MesAcumula = 6
                    Case "JULIO" : cls.MesAcumula = 7
                    Case "AGOSTO" : cls.MesAcumula = 8
                    Case "SEPTIEMBRE" : cls.MesAcumula = 9
                    Case "OCTUBRE" : cls.MesAcumula = 10
                    Case "NOVIEMBRE" : cls.MesAcumula = 11
                    Case "DICIEMBRE" : cls.MesAcumula = 12
                    ' 0 is the "no accumulation month" value. Callers that index months 1 to 12
                    ' must handle it.
                    Case Else : cls.MesAcumula = 0
                End Select

                ' The method returns only when the first row was mapped. Any conversion error in
                ' the assignments above goes to the Catch instead.
                Return cls
            End If

            ' Reached only when the query returned no rows.
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("GetPeriodoByClaveFromBookEmpresa_: " + ex.Message)
        End Try
    End Function

    Public Shared Function Calculo_Costos(ByVal FiltroEmpresa As String, ByVal CadenaNomina As String, ByVal CadenaActivo As String, ByVal CadenaSucursal As String, ByVal CadenaTipoTrabajador As String, ByVal CadenaAgrupado As String, ByVal Ejercicio As String, ByVal DiasCosto As Integer, ByVal Staffing As String, ByVal IncSm As Double, ByVal IncSueldo As Double, ByVal AplicaStaffing As String) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CalculaCostos_"
            cm.Parameters.Add("@CVEEMPRESA", FiltroEmpresa.Trim())
            cm.Parameters.Add("@FILTROSUCURSAL", CadenaSucursal.Trim())
            cm.Parameters.Add("@FILTROTIPOTRAB", CadenaTipoTrabajador.Trim())
            cm.Parameters.Add("@FILTROAGRUPA", CadenaAgrupado.Trim())
            cm.Parameters.Add("@FILTRONOMINA", CadenaNomina.Trim())
            cm.Parameters.Add("@FILTROACTIVO", CadenaActivo.Trim())
            ' Because Ejercicio is text, the procedure receives characters. " 12 " arrives as
            ' "12", and nothing here checks that the text holds a number.
            cm.Parameters.Add("@ANIO", Ejercicio.Trim())
            ' DiasCosto goes as int with no range check, so 0 or a negative count reaches the
            ' procedure unchanged.
            cm.Parameters.Add("@diascosto", DiasCosto)
            ' Staffing and AplicaStaffing are both trimmed text. This method never compares them,
            ' so any yes/no meaning they carry is read only by the procedure.
            cm.Parameters.Add("@STAFFING", Staffing.Trim())
            ' IncSm and IncSueldo are Doubles sent as float with no scaling. An increase passed as
            ' 5 arrives as 5 and one passed as 0.05 arrives as 0.05, so the caller has to use the
            ' form the procedure expects.
            cm.Parameters.Add("@INCSALMIN", IncSm)
            cm.Parameters.Add("@INCSUELDO", IncSueldo)
            cm.Parameters.Add("@APLICASTAFFING", AplicaStaffing.Trim())
            cm.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim())
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("Calculo_Costos : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Reads the cost detail using only the current login. No company, year or filter is sent, so
    ''' this call cannot narrow the rows beyond the user.
    ''' </summary>
    Public Shared Function GetCostosDetalle() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GetCostosDetalle_"
            ' gUSUARIO.Login is read when the method runs, so a user change between the
            ' calculation and this read sends a different login from the one Calculo_Costos sent.
            cm.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim())
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCostosDetalle : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same as GetCostosDetalle against the summary procedure: the login is the only argument.
    ''' </summary>
    Public Shared Function GetCostosResumen() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' Same single @USUARIO argument as the detail and totals readers; only the procedure
            ' differs.
            cm.CommandText = "sp_GetCostosResumen_"
            cm.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim())
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCostosResumen : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' The login is the only argument. It reads the cost totals.
    ''' </summary>
    Public Shared Function GetCostosTotales() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' The totals procedure also receives only the login. Its rows are whatever the
            ' procedure selects for that user.
            cm.CommandText = "sp_GetCostosTotales_"
            cm.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim())
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCostosTotales : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' The login is the only argument. It reads the summarised totals.
    ''' </summary>
    Public Shared Function GetCostosTotalesRes() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' Like the other three GetCostos readers, this one sends the trimmed login as its only
            ' value.
            cm.CommandText = "sp_GetCostosTotalesRes_"
            cm.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim())
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCostosTotalesRes : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function


    ''' <summary>
    ''' Clave is passed untrimmed, unlike most keys in this class. Surrounding spaces reach the
    ''' procedure, and a Nothing value does not throw here the way Trim would.
    ''' </summary>
    Public Shared Function GetCatEmpresas(ByVal Clave As String) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAT_GetEmpresas_"
            ' If Clave is Nothing, the parameter is created with no value, and SqlClient leaves it
            ' out of the call. The procedure then uses its default for @CLAVE_COMPANIA, or rejects
            ' the call if it declares none.
            cm.Parameters.Add("@CLAVE_COMPANIA", Clave)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_CATALOGOS.GetCatEmpresas : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Both keys are trimmed, so Nothing for either one throws before the call.
    ''' </summary>
    Public Shared Function GetCatDivisiones(ByVal ClaveEmp As String, ByVal ClaveDivision As String) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAT_GetDivisiones_"
            ' Trim without parentheses is the same call. " 01 " goes as "01" for both the company
            ' and the division key.
            cm.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim)
            cm.Parameters.Add("@CLAVE_DIVISION", ClaveDivision.Trim)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_CATALOGOS.GetCatDivisiones : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Both keys are passed untrimmed, so spaces reach the procedure and Nothing does not throw in
    ''' this method.
    ''' </summary>
    Public Shared Function GetCatCentroCosto(ByVal ClaveEmp As String, ByVal ClaveCCosto As String) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAT_GetCentroCosto_"
            ' ClaveEmp and ClaveCCosto are sent as given. A key padded to a fixed width arrives
            ' with its spaces, and the procedure's comparison decides whether it still matches.
            cm.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp)
            cm.Parameters.Add("@CLAVE_CCOSTO", ClaveCCosto)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_CATALOGOS.GetCatCentroCosto : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Sends no arguments. It lists the accumulated exercises across all companies.
    ''' </summary>
    Public Shared Function GetEjerciciosAcumulados() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' Sends no arguments, so every call gets the same list for the same stored data, with
            ' no company narrowing from here.
            cm.CommandText = "sp_CLS_DECLARACION_GetEjerciciosAcumulados_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetEjerciciosAcumulados : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Company-scoped version of GetEjerciciosAcumulados. The key is trimmed.
    ''' </summary>
    Public Shared Function GetEjerciciosAcumuladosEmpresa(ByVal CveEmpresa As String) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CLS_DECLARACION_GetEjerciciosAcumuladosEmpresa_"
            ' CveEmpresa is trimmed, so a Nothing key throws before the call and the method
            ' returns Nothing after the message.
            cm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetEjerciciosAcumuladosEmpresa : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Adds an Origen filter to the company-scoped list. Both values are trimmed and must be
    ''' non-Nothing.
    ''' </summary>
    Public Shared Function GetEjerciciosAcumuladosEmpresaByOrigen(ByVal CveEmpresa As String, ByVal Origen As String) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CLS_DECLARACION_GetEjerciciosAcumuladosEmpresaByOrigen_"
            cm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
            ' Origen is trimmed text. Its allowed values are not checked here, so any text reaches
            ' the procedure.
            cm.Parameters.Add("@ORIGEN", Origen.Trim())
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            ' The message label is "GetEjerciciosAcumuladosEmpresa", the same as the method above,
            ' so a failure in either shows the same prefix.
            MessageBox.Show("GetEjerciciosAcumuladosEmpresa : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function


    ''' <summary>
    ''' Lists exercises for one trimmed company key.
    ''' </summary>
    Public Shared Function GetEjerciciosEmpresa(ByVal CveEmpresa As String) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' Reads through sp_GetEjerciciosEmpresa_, not one of the sp_CLS_DECLARACION procedures
            ' the accumulated-exercise methods use.
            cm.CommandText = "sp_GetEjerciciosEmpresa_"
            cm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetEjerciciosEmpresa : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Lists the accumulated exercises that have stamped data for one trimmed company key.
    ''' </summary>
    Public Shared Function GetEjerciciosAcumuladosTimbrados(ByVal CveEmpresa As String) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' Sends one trimmed company key. The only difference from
            ' GetEjerciciosAcumuladosCostos is the procedure name.
            cm.CommandText = "sp_GetEjerciciosAcumuladosTimbrados_"
            cm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetEjerciciosAcumuladosTimbrados : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Lists the accumulated exercises used by the cost calculation for one trimmed company key.
    ''' </summary>
    Public Shared Function GetEjerciciosAcumuladosCostos(ByVal CveEmpresa As String) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' Same single trimmed company key as the stamped-exercises reader, sent to the costs
            ' procedure.
            cm.CommandText = "sp_GetEjerciciosAcumuladosCostos_"
            cm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetEjerciciosAcumuladosCostos : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Sends no arguments. It reads the stored receipt settings that ActualizaRecibos writes.
    ''' </summary>
    Public Shared Function GetRecibos() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' Returns the receipt settings as stored. No key is sent, so there is a single set of
            ' receipt values to read.
            cm.CommandText = "sp_rpt_GetRecibos_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetRecibos : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Sends four receipt values: original, copy, and their Pen counterparts. All four are trimmed
    ''' and must be non-Nothing, so a blank value has to be passed as an empty string.
    ''' </summary>
    Public Shared Function ActualizaRecibos(ByVal Original As String, ByVal Copia As String, ByVal PenOri As String, ByVal PenCop As String) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_rpt_ActualizaRecibos_"
            ' The four values go under @RECIBO_ORIGINAL, @RECIBO_COPIA, @RECIBOPEN_ORIGINAL and
            ' @RECIBOPEN_COPIA. Each Trim runs in turn, so the first Nothing argument stops the
            ' call.
            cm.Parameters.Add("@RECIBO_ORIGINAL", Original.Trim())
            cm.Parameters.Add("@RECIBO_COPIA", Copia.Trim())
            cm.Parameters.Add("@RECIBOPEN_ORIGINAL", PenOri.Trim())
            cm.Parameters.Add("@RECIBOPEN_COPIA", PenCop.Trim())
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("ActualizaRecibos : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' One trimmed Tipo filter. Nothing throws before the call.
    ''' </summary>
    Public Shared Function GetCatalogoTiposNomina2(ByVal Tipo As String) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CLS_CATALOGOS_GetCatalogoTiposNomina2_"
            ' Tipo is trimmed. An empty string is sent as "" and is not treated as Nothing.
            cm.Parameters.Add("@TIPO", Tipo.Trim())
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoTiposNomina2 : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the payment-type catalog with no arguments, exactly as the procedure selects it.
    ''' Each call opens its own connection and nothing is cached.
    ''' </summary>
    Public Shared Function GetCatalogoTiposPago2() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CLS_CATALOGOS_GetCatalogoTiposPago2_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoTiposPago2 : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the PROCEDE flag from the first row of the result. It returns False both when the
    ''' procedure says no and when anything fails, so False alone does not mean the check ran.
    ''' </summary>
    Public Shared Function GetCalculoPendienteByPeriodo(ByVal TipoNomina As String, ByVal Periodo As String, ByVal CveEmpresa As String) As Boolean

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetCalculoPendienteByPeriodo_"
            ' The three keys are trimmed and must not be Nothing. A Nothing key throws before the
            ' procedure runs, which gives False, the same result as a procedure answer of no.
            cm.Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim)
            cm.Parameters.Add("@PERIODO", Periodo.Trim)
            cm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            ' CBool reads the first row only. 1 or any non-zero number gives True, and 0 gives
            ' False. "True" and "False" text converts too. An empty result (no row 0), a NULL, or
            ' other text throws, and the Catch returns False.
            Return CBool(dt.Rows(0)("PROCEDE"))
        Catch ex As Exception
            MessageBox.Show("GetCalculoPendienteByPeriodo : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same contract as GetCalculoPendienteByPeriodo: first-row PROCEDE converted with CBool, and
    ''' False on any failure, including an empty result.
    ''' </summary>
    Public Shared Function GetValidaExistePeriodo(ByVal TipoNomina As String, ByVal Periodo As String, ByVal CveEmpresa As String) As Boolean

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetValidaExistePeriodo_"
            cm.Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim)
            cm.Parameters.Add("@PERIODO", Periodo.Trim)
            cm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            ' The column must be named PROCEDE. A procedure that returns it under another name
            ' makes this lookup throw ArgumentException, and the method returns False.
            Return CBool(dt.Rows(0)("PROCEDE"))
        Catch ex As Exception
            MessageBox.Show("GetValidaExistePeriodo : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same contract as GetCalculoPendienteByPeriodo, with a trimmed Grupo added. A Nothing group
    ''' throws before the call and yields False.
    ''' </summary>
    Public Shared Function GetCalculoPendienteByPeriodoByGrupo(ByVal TipoNomina As String, ByVal Periodo As String, ByVal CveEmpresa As String, ByVal Grupo As String) As Boolean

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetCalculoPendienteByPeriodoByGrupo_"
            cm.Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim)
            cm.Parameters.Add("@PERIODO", Periodo.Trim)
            cm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            ' Grupo is added after the three shared keys. Only row 0 is read below, so if the
            ' procedure returns several rows, the later ones are ignored.
            cm.Parameters.Add("@GRUPO", Grupo.Trim)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            ' CBool of an int column: 1 gives True and 0 gives False. A bit column arrives as a
            ' Boolean and passes through unchanged.
            Return CBool(dt.Rows(0)("PROCEDE"))
        Catch ex As Exception
            MessageBox.Show("GetCalculoPendienteByPeriodoByGrupo : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Lists periods for one trimmed payroll type.
    ''' </summary>
    Public Shared Function GetPeriodosByTipoNomina(ByVal TipoNomina As String) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_rpt_GetPeriodosByTipoNomina_"
            ' Sends one trimmed payroll type and returns every period the procedure selects for
            ' it, in the procedure's order.
            cm.Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetPeriodosByTipoNomina : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Sends a payroll type and a period key, both trimmed, and returns the procedure's table as
    ''' is. Unlike the Boolean period checks, this method leaves reading the yes/no answer to the
    ''' caller.
    ''' </summary>
    Public Shared Function GetPeriodoActualSiNo(ByVal TipoNomina As String, ByVal Periodo As String) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_rpt_GetPeriodoActualSiNo_"
            cm.Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim)
            ' The key goes under @CVE_PERIODO, while most other period methods name it @PERIODO or
            ' @CLAVE_PERIODO. The name has to match this procedure's declaration.
            cm.Parameters.Add("@CVE_PERIODO", Periodo.Trim)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetPeriodoActualSiNo : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the states catalog with no filter. Each call is a fresh round trip on its own
    ''' connection, and nothing is kept between calls.
    ''' </summary>
    Public Shared Function GetCatalogoEstados() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_CatalogoEstados_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoEstados : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the schooling-level catalog with no arguments, loaded as a fresh table on every
    ''' call.
    ''' </summary>
    Public Shared Function GetCatalogoEscolaridad() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_CatalogoEscolaridad_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoEscolaridad : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    Public Shared Function GetCatologoCompanias() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_CatalogoCompanias_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCatologoCompanias : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns every branch the procedure selects. No company is sent, so narrowing to a company is
    ''' left to the caller or the procedure.
    ''' </summary>
    Public Shared Function GetCatalogoSucursales() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_CatalogoSucursales_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoSucursales : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the departments catalog with no arguments.
    ''' </summary>
    Public Shared Function GetCatalogoDepartamentos() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_CatalogoDepartamentos_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoDepartamentos : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Reads the per-branch department procedure. No branch key is sent, so the rows cover whatever
    ''' branches the procedure returns.
    ''' </summary>
    Public Shared Function GetCatalogoDeptosSucursal() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_CatalogoDeptosPorSucursal_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoDeptosSucursal : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the positions catalog with no arguments.
    ''' </summary>
    Public Shared Function GetCatalogoPuestos() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_CatalogoPuestos_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoPuestos : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Reads the cost-centre catalog with no key. GetCatCentroCosto is the method that filters by
    ''' company and cost centre.
    ''' </summary>
    Public Shared Function GetCatalogoCentrosCosto() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_CatalogoCentrosCosto_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoCentrosCosto : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the document-type catalog with no arguments.
    ''' </summary>
    Public Shared Function GetCatalogoTipoDocumentos() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_CatalogoTipoDocumentos_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoTipoDocumentos : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' The message text names GetCatalogoRegistroPatronal, so that is the label a user sees when
    ''' this method fails.
    ''' </summary>
    Public Shared Function GetCatalogoEmpresaRegistrosPatronales() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' The procedure reads company-and-employer-registration pairs with no key, so rows for
            ' every company can come back.
            cm.CommandText = "sp_GRL_CatalogoCiaRegsPats_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoRegistroPatronal : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the worker-type catalog with no arguments.
    ''' </summary>
    Public Shared Function GetCatalogoTipoTrabajador() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_CatalogoTiposTrabajador_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoTipoTrabajador : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Reads the full payroll-type catalog with no filter, while GetCatalogoTiposNomina2 sends a
    ''' trimmed Tipo to a different procedure.
    ''' </summary>
    Public Shared Function GetCatalogoTiposNomina() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_CatalogoTiposNomina_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoTiposNomina : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Both keys are passed untrimmed. CLAVES_SUCURSALES is a single string, so its format must
    ''' match what the procedure parses. Both dates are required and must be within datetime range.
    ''' </summary>
    Public Shared Function GetCatalogoTrabajadoresConAvisoVencimiento(ByVal CLAVE_COMPANIA As String, ByVal CLAVES_SUCURSALES As String, _
                                                                      ByVal fecha_inicial As Date, ByVal fecha_final As Date) As DataTable


        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetTrabajadoresConAvisoVencimiento_"
            ' CLAVE_COMPANIA goes under @CLAVE_EMPRESA. The argument and parameter names differ,
            ' and the value is not trimmed.
            cm.Parameters.Add("@CLAVE_EMPRESA", CLAVE_COMPANIA)
            cm.Parameters.Add("@CLAVE_SUCURSALES", CLAVES_SUCURSALES)
            ' fecha_inicial and fecha_final go to @fecha_i and @fecha_f with their time parts. A
            ' range whose two ends fall on the same day at midnight is a single instant, and the
            ' procedure's comparison decides what it covers.
            cm.Parameters.Add("@fecha_i", fecha_inicial)
            cm.Parameters.Add("@fecha_f", fecha_final)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoTrabajadoresConAvisoVencimiento : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try


    End Function

    ''' <summary>
    ''' Same arguments as GetCatalogoTrabajadoresConAvisoVencimiento, against the hire-date range
    ''' procedure. Its message text reuses that method's name.
    ''' </summary>
    Public Shared Function GetCatalogoTrabajadoresConAltasEntreFechas(ByVal CLAVE_COMPANIA As String, ByVal CLAVES_SUCURSALES As String, _
                                                                      ByVal fecha_inicial As Date, ByVal fecha_final As Date) As DataTable


        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' Same four parameter names as the notice-expiry procedure, so one caller can switch
            ' between the two reports without changing its arguments.
            cm.CommandText = "sp_GRL_GetTrabajadoresConAltaEntreRangodeFechas_"
            cm.Parameters.Add("@CLAVE_EMPRESA", CLAVE_COMPANIA)
            cm.Parameters.Add("@CLAVE_SUCURSALES", CLAVES_SUCURSALES)
            cm.Parameters.Add("@fecha_i", fecha_inicial)
            cm.Parameters.Add("@fecha_f", fecha_final)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            ' The label shown on failure is "GetCatalogoTrabajadoresConAvisoVencimiento", so a
            ' failure here and one in the method above display the same text.
            MessageBox.Show("GetCatalogoTrabajadoresConAvisoVencimiento : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try


    End Function

    ''' <summary>
    ''' Returns the workers the sp_GRL_GetTrabajadoresVigentes_ procedure selects, with no
    ''' arguments.
    ''' </summary>
    Public Shared Function GetTrabajadoresActivos() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetTrabajadoresVigentes_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresActivos : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the non-active workers with no arguments. Together with the active and all-workers
    ''' readers, it is one of three fixed lists with no filters.
    ''' </summary>
    Public Shared Function GetTrabajadoresNoActivos() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetTrabajadoresNoActivos_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresNoActivos : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns every worker the procedure selects, with no arguments.
    ''' </summary>
    Public Shared Function GetTrabajadoresTodos() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetTrabajadoresTodos_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresTodos : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Reads the concept catalog with no arguments. The failure message is labelled
    ''' "GetTrabajadoresActivos".
    ''' </summary>
    Public Shared Function GetCatalogoConceptos() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_R_CatalogoConceptos_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresActivos : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Three trimmed filters. Nothing in any of them throws before the call.
    ''' </summary>
    Public Shared Function GetCatalogoConceptosPDC(tipo As String, Con2SN As String, ConIETU As String) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_R_CatalogoConceptosPDC_"
            ' The three filters are trimmed one after another. @con2SN and @conIETU are text, so a
            ' flag passed as "S" or "N" arrives as that letter, with no conversion to bit.
            cm.Parameters.Add("@TIPO", tipo.Trim)
            cm.Parameters.Add("@con2SN", Con2SN.Trim)
            cm.Parameters.Add("@conIETU", ConIETU.Trim)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresActivos : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Returns the complete concept catalog with no arguments, under the same
    ''' "GetTrabajadoresActivos" failure label as the other two concept readers.
    ''' </summary>
    Public Shared Function GetCatalogoConceptosCompleto() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_R_CatalogoConceptosCompleto_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresActivos : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    Public Shared Function GetContratosByTrabajador(ByVal ClaveTrabajador As String) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CON_GetContratosByTrabajador_"
            cm.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            ' @detalle is always True, sent as bit 1, so this method can only ask for the detailed
            ' form.
            cm.Parameters.Add("@detalle", True)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            ' The failure label is "GetCatalogoContratosByTrabajador", which differs from this
            ' method's name.
            MessageBox.Show("GetCatalogoContratosByTrabajador : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' The year and bimester go as int and the application date goes as datetime. No check is made
    ''' here that the bimester is in 1 to 6.
    ''' </summary>
    Public Shared Function GetConceptosVariabilidad(ByVal anio As Integer, ByVal bimestre As Integer, ByVal fecha As Date) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_VAR_ReporteVariabilidadBimestral_"
            ' anio and bimestre go as int. For example, 3 goes as int 3 and 7 goes as 7, because
            ' no check is made here.
            cm.Parameters.Add("@anio", anio)
            cm.Parameters.Add("@bimestre", bimestre)
            ' fecha goes as datetime under @fecha_aplica, with its time part.
            cm.Parameters.Add("@fecha_aplica", fecha)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetConceptosVariabilidad : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' The period key is passed untrimmed.
    ''' </summary>
    Public Shared Function GetConceptosByPeriodo(ByVal CLAVE_PERIODO As String) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_VAR_ReporteVariabilidadPeriodoAnt_"
            ' The key is not trimmed, so " P01" arrives with its leading space, and a Nothing key
            ' leaves the parameter without a value.
            cm.Parameters.Add("@CLAVE_PERIODO", CLAVE_PERIODO)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetConceptosByPeriodo : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Reads the current-period variability report with no arguments. The procedure picks the
    ''' current period itself, since none is sent from here.
    ''' </summary>
    Public Shared Function GetConceptosPeriodoActual() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_VAR_ReporteVariabilidadPeriodoAct_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetConceptosPeriodoActual : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the absence-type catalog with no arguments.
    ''' </summary>
    Public Shared Function GetCatalogoTipoAusentismos() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_CatalogoAusentismos_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoTipoAusentismos : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>The integration factors (CLAVE_FACTOR, antiguedad) of a company's worker types.</summary>
    Public Shared Function GetCatalogoTiposIntegracionByEmpresa(ByVal CveEmpresa As String) As DataTable
        ' Trim runs while the argument is built, before GetCatalogo is entered. A Nothing
        ' CveEmpresa therefore throws NullReferenceException here, outside any Try, and the
        ' exception reaches the caller instead of becoming a message box.
        Return GetCatalogo("sp_GRL_CatalogoTiposIntegracionByEmpresa_", New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim))
    End Function

    ''' <summary>The settlement types (CLAVE_FINIQUITO) with their indemnity and seniority days.</summary>
    Public Shared Function GetCatalogoLiquidaciones() As DataTable
        ' No parameters are passed, so the ParamArray arrives as an empty array and AddRange adds
        ' nothing.
        Return GetCatalogo("sp_GRL_CatalogoLiquidaciones_")
    End Function

    ''' <summary>
    ''' Shared helper for the two methods above. It runs one procedure with the given parameters and
    ''' returns its first result set. Fill opens and closes the connection, and the Using blocks
    ''' dispose it and the adapter. A SqlParameter can belong to only one command at a time, so each
    ''' call has to be given newly built parameters.
    ''' </summary>
    Private Shared Function GetCatalogo(ByVal Procedimiento As String, ByVal ParamArray Parametros() As SqlParameter) As DataTable
        Dim dt As New DataTable()
        Try
            Using cn As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                ' The With block sets the same 30000-second timeout and StoredProcedure type that
                ' the long-form methods set line by line.
                Dim cm As New SqlClient.SqlCommand(Procedimiento, cn) With {.CommandTimeout = 30000, .CommandType = CommandType.StoredProcedure}
                cm.Parameters.AddRange(Parametros)
                Using dap As New SqlClient.SqlDataAdapter(cm)
                    dap.Fill(dt)
                End Using
            End Using
            ' The Return comes after both Using blocks end, so the connection is already closed
            ' when the table is handed back.
            Return dt
        Catch ex As Exception
            ' The label is the procedure name, for example "sp_GRL_CatalogoLiquidaciones_ : "
            ' followed by the error text. The function then returns Nothing.
            MessageBox.Show(Procedimiento & " : " + ex.Message)
        End Try
    End Function

    Public Shared Function GetCatalogoCamposTrabajador() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' Returns the list of worker fields from the procedure, with no arguments.
            cm.CommandText = "sp_RPT_CatalogoCamposTrabajador_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoCamposTrabajador : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Lists the workers for one period using ten values. Clave_Periodo, Filtro, Filtro2,
    ''' ClaveEmpresa, TipoNomina and TipoInformacion are trimmed, Estado goes as int and the two
    ''' dates as datetime.
    ''' </summary>
    Public Shared Function GetTrabajadoresByPeriodo(ByVal Clave_Periodo As String, ByVal Filtro As String, ByVal Filtro2 As String, ByVal Operacion As String, ByVal Estado As Integer, ByVal FecI As Date, ByVal FecF As Date, ByVal ClaveEmpresa As String, ByVal TipoNomina As String, ByVal TipoInformacion As String) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_rpt_GetTrabajadoresByPeriodo_"
            cm.Parameters.Add("@CLAVE_PERIODO", Clave_Periodo.Trim)
            cm.Parameters.Add("@FILTRO", Filtro.Trim)
            cm.Parameters.Add("@FILTRO2", Filtro2.Trim)
            ' Operacion is not trimmed, so " A" reaches @OPERACION_ORIGEN with its leading space.
            ' A Nothing Operacion does not throw here; it leaves the parameter without a value.
            cm.Parameters.Add("@OPERACION_ORIGEN", Operacion)
            ' Estado goes to @FIN_ACTIVO as int. Its meaning is set by the procedure, and 0 is
            ' sent as 0.
            cm.Parameters.Add("@FIN_ACTIVO", Estado)
            cm.Parameters.Add("@FECHA_I", FecI)
            cm.Parameters.Add("@FECHA_F", FecF)
            cm.Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim())
            cm.Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim())
            cm.Parameters.Add("@TIPO_INFORMACION", TipoInformacion.Trim())
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresByPeriodo : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function


    ''' <summary>
    ''' Takes the ten GetTrabajadoresByPeriodo values plus a trimmed Grupo and an Integer
    ''' FechaAplica.
    ''' </summary>
    Public Shared Function GetTrabajadoresByPeriodoByGrupo(ByVal Clave_Periodo As String, ByVal Filtro As String, ByVal Filtro2 As String, ByVal Operacion As String, ByVal Estado As Integer, ByVal FecI As Date, ByVal FecF As Date, ByVal ClaveEmpresa As String, ByVal TipoNomina As String, ByVal TipoInformacion As String, ByVal Grupo As String, ByVal FechaAplica As Integer) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_rpt_GetTrabajadoresByPeriodoByGrupo_"
            cm.Parameters.Add("@CLAVE_PERIODO", Clave_Periodo.Trim)
            cm.Parameters.Add("@FILTRO", Filtro.Trim)
            cm.Parameters.Add("@FILTRO2", Filtro2.Trim)
            cm.Parameters.Add("@OPERACION_ORIGEN", Operacion)
            cm.Parameters.Add("@FIN_ACTIVO", Estado)
            cm.Parameters.Add("@FECHA_I", FecI)
            cm.Parameters.Add("@FECHA_F", FecF)
            cm.Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim())
            cm.Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim())
            cm.Parameters.Add("@TIPO_INFORMACION", TipoInformacion.Trim())
            cm.Parameters.Add("@GRUPO", Grupo.Trim())
            ' FechaAplica is an Integer, so it goes as int. A value of 1 is sent as 1 and is never
            ' converted to a datetime.
            cm.Parameters.Add("@FECHAAPLICA", FechaAplica)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresByPeriodoByGrupo : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Company key and three filter strings, all trimmed.
    ''' </summary>
    Public Shared Function GetTrabajadoresProyeccion(ByVal CveEmp As String, ByVal FiltroSuc As String, ByVal FiltroTipo As String, ByVal FiltroAgrupa As String) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' The company key and the three filters are trimmed. Each filter is a single string,
            ' so a list of several keys must already be in the form the procedure splits.
            cm.CommandText = "sp_PROY_GetTrabajadoresByProyeccion_"
            cm.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            cm.Parameters.Add("@FILTRO_SUCURSAL", FiltroSuc.Trim)
            cm.Parameters.Add("@FILTRO_TIPOTRAB", FiltroTipo.Trim)
            cm.Parameters.Add("@FILTRO_AGRUPA", FiltroAgrupa.Trim)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresProyeccion : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same ten arguments as GetTrabajadoresByPeriodo, sent to the receipt-catalog procedure.
    ''' </summary>
    Public Shared Function GetTrabajadoresByPeriodoCatRec(ByVal Clave_Periodo As String, ByVal Filtro As String, ByVal Filtro2 As String, ByVal Operacion As String, ByVal Estado As Integer, ByVal FecI As Date, ByVal FecF As Date, ByVal ClaveEmpresa As String, ByVal TipoNomina As String, ByVal TipoInformacion As String) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' Only the procedure and the message label differ from GetTrabajadoresByPeriodo.
            ' Operacion is again sent untrimmed.
            cm.CommandText = "sp_rpt_GetTrabajadoresByCatRecibo_"
            cm.Parameters.Add("@CLAVE_PERIODO", Clave_Periodo.Trim)
            cm.Parameters.Add("@FILTRO", Filtro.Trim)
            cm.Parameters.Add("@FILTRO2", Filtro2.Trim)
            cm.Parameters.Add("@OPERACION_ORIGEN", Operacion)
            cm.Parameters.Add("@FIN_ACTIVO", Estado)
            cm.Parameters.Add("@FECHA_I", FecI)
            cm.Parameters.Add("@FECHA_F", FecF)
            cm.Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim())
            cm.Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim())
            cm.Parameters.Add("@TIPO_INFORMACION", TipoInformacion.Trim())
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresByPeriodoCatRec : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Nine values: Recibos and EstadoFin go as int, the two dates as datetime, and the five
    ''' strings trimmed. RegCont is a String here, but an Integer in GetDetallesRecibosFiscales40
    ''' and 12C, so the same regime code goes as nvarchar here and as int there.
    ''' </summary>
    Public Shared Function GetTrabajadoresRecibosFiscales(ByVal CveEmp As String, ByVal Recibos As Integer, ByVal TipoNom As String, ByVal CvePeriodo As String, _
                                                          ByVal EstadoFin As Integer, ByVal FecIni As Date, ByVal FecFin As Date, ByVal FiltroSucursal As String, ByVal RegCont As String) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetTrabajadoresRecibosFiscales_"
            cm.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            cm.Parameters.Add("@TIPORECIBO", Recibos)
            cm.Parameters.Add("@TIPO_NOMINA", TipoNom.Trim)
            cm.Parameters.Add("@CLAVE_PERIODO", CvePeriodo.Trim)
            cm.Parameters.Add("@ESTADOFIN", EstadoFin)
            cm.Parameters.Add("@FECHA_I", FecIni)
            cm.Parameters.Add("@FECHA_F", FecFin)
            cm.Parameters.Add("@FILTROSUC", FiltroSucursal.Trim)
            ' RegCont goes under @REGIMEN here, while the Integer versions send it as @REGCONT.
            cm.Parameters.Add("@REGIMEN", RegCont.Trim)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresRecibosFiscales : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Usuario is passed in by the caller, not read from gUSUARIO. The rows can therefore be keyed
    ''' to a login other than the current one.
    ''' </summary>
    Public Shared Function GetDetallesRecibosFiscales11(ByVal CveEmp As String, ByVal Recibos As Integer, ByVal TipoNom As String, ByVal CvePeriodo As String, _
                                                        ByVal EstadoFin As Integer, ByVal FecIni As Date, ByVal FecFin As Date, ByVal Usuario As String) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetDetallesRecibosFiscales11_"
            cm.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            cm.Parameters.Add("@TIPORECIBO", Recibos)
            cm.Parameters.Add("@TIPO_NOMINA", TipoNom.Trim)
            cm.Parameters.Add("@CLAVE_PERIODO", CvePeriodo.Trim)
            cm.Parameters.Add("@ESTADOFIN", EstadoFin)
            cm.Parameters.Add("@FECHA_I", FecIni)
            cm.Parameters.Add("@FECHA_F", FecFin)
            ' Usuario is trimmed, so a Nothing user throws before the call. That differs from the
            ' readers that take gUSUARIO, which throw only when no user is loaded.
            cm.Parameters.Add("@USUARIO", Usuario.Trim)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetDetallesRecibosFiscales11 : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same arguments as GetDetallesRecibosFiscales11, against the 12 procedure.
    ''' </summary>
    Public Shared Function GetDetallesRecibosFiscales12(ByVal CveEmp As String, ByVal Recibos As Integer, ByVal TipoNom As String, ByVal CvePeriodo As String, _
                                                        ByVal EstadoFin As Integer, ByVal FecIni As Date, ByVal FecFin As Date, ByVal Usuario As String) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' The eight parameters match GetDetallesRecibosFiscales11 name for name; only the
            ' procedure changes.
            cm.CommandText = "sp_GRL_GetDetallesRecibosFiscales12_"
            cm.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            cm.Parameters.Add("@TIPORECIBO", Recibos)
            cm.Parameters.Add("@TIPO_NOMINA", TipoNom.Trim)
            cm.Parameters.Add("@CLAVE_PERIODO", CvePeriodo.Trim)
            cm.Parameters.Add("@ESTADOFIN", EstadoFin)
            cm.Parameters.Add("@FECHA_I", FecIni)
            cm.Parameters.Add("@FECHA_F", FecFin)
            cm.Parameters.Add("@USUARIO", Usuario.Trim)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetDetallesRecibosFiscales12 : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Adds Segmento, sent as int, to the eight values of GetDetallesRecibosFiscales12. Segment
    ''' numbers are passed through with no range check.
    ''' </summary>
    Public Shared Function GetDetallesRecibosFiscales12A(ByVal CveEmp As String, ByVal Recibos As Integer, ByVal TipoNom As String, ByVal CvePeriodo As String, _
                                                         ByVal EstadoFin As Integer, ByVal FecIni As Date, ByVal FecFin As Date, ByVal Usuario As String, _
                                                         ByVal Segmento As Integer) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetDetallesRecibosFiscales12A_"
            cm.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            cm.Parameters.Add("@TIPORECIBO", Recibos)
            cm.Parameters.Add("@TIPO_NOMINA", TipoNom.Trim)
            cm.Parameters.Add("@CLAVE_PERIODO", CvePeriodo.Trim)
            cm.Parameters.Add("@ESTADOFIN", EstadoFin)
            cm.Parameters.Add("@FECHA_I", FecIni)
            cm.Parameters.Add("@FECHA_F", FecFin)
            cm.Parameters.Add("@USUARIO", Usuario.Trim)
            ' Segmento is the last parameter and the only one the 12A procedure receives beyond
            ' those of 12.
            cm.Parameters.Add("@SEGMENTO", Segmento)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetDetallesRecibosFiscales12A : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same arguments as GetDetallesRecibosFiscales12A, against the 12B procedure.
    ''' </summary>
    Public Shared Function GetDetallesRecibosFiscales12B(ByVal CveEmp As String, ByVal Recibos As Integer, ByVal TipoNom As String, ByVal CvePeriodo As String, _
                                                        ByVal EstadoFin As Integer, ByVal FecIni As Date, ByVal FecFin As Date, ByVal Usuario As String, _
                                                        ByVal Segmento As Integer) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' Same nine parameters as 12A, sent to the 12B procedure.
            cm.CommandText = "sp_GRL_GetDetallesRecibosFiscales12B_"
            cm.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            cm.Parameters.Add("@TIPORECIBO", Recibos)
            cm.Parameters.Add("@TIPO_NOMINA", TipoNom.Trim)
            cm.Parameters.Add("@CLAVE_PERIODO", CvePeriodo.Trim)
            cm.Parameters.Add("@ESTADOFIN", EstadoFin)
            cm.Parameters.Add("@FECHA_I", FecIni)
            cm.Parameters.Add("@FECHA_F", FecFin)
            cm.Parameters.Add("@USUARIO", Usuario.Trim)
            cm.Parameters.Add("@SEGMENTO", Segmento)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetDetallesRecibosFiscales12B : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Adds ValNeg and EmpAus as trimmed text and RegCont as int to the nine values of the 12A
    ''' form.
    ''' </summary>
    Public Shared Function GetDetallesRecibosFiscales40(ByVal CveEmp As String, ByVal Recibos As Integer, ByVal TipoNom As String, ByVal CvePeriodo As String, _
                                                        ByVal EstadoFin As Integer, ByVal FecIni As Date, ByVal FecFin As Date, ByVal Usuario As String, _
                                                        ByVal Segmento As Integer, ByVal ValNeg As String, ByVal EmpAus As String, _
                                                        ByVal RegCont As Integer) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetDetallesRecibosFiscales40_"
            cm.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            cm.Parameters.Add("@TIPORECIBO", Recibos)
            cm.Parameters.Add("@TIPO_NOMINA", TipoNom.Trim)
            cm.Parameters.Add("@CLAVE_PERIODO", CvePeriodo.Trim)
            cm.Parameters.Add("@ESTADOFIN", EstadoFin)
            cm.Parameters.Add("@FECHA_I", FecIni)
            cm.Parameters.Add("@FECHA_F", FecFin)
            cm.Parameters.Add("@USUARIO", Usuario.Trim)
            cm.Parameters.Add("@SEGMENTO", Segmento)
            cm.Parameters.Add("@VALNEG", ValNeg.Trim)
            cm.Parameters.Add("@EMPAUS", EmpAus.Trim)
            ' An Integer RegCont of 2 goes as int 2. The String RegCont of
            ' GetTrabajadoresRecibosFiscales would send "2" under a different parameter name.
            cm.Parameters.Add("@REGCONT", RegCont)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetDetallesRecibosFiscales40 : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same twelve arguments as GetDetallesRecibosFiscales40, against the 12C procedure.
    ''' </summary>
    Public Shared Function GetDetallesRecibosFiscales12C(ByVal CveEmp As String, ByVal Recibos As Integer, ByVal TipoNom As String, ByVal CvePeriodo As String, _
                                                        ByVal EstadoFin As Integer, ByVal FecIni As Date, ByVal FecFin As Date, ByVal Usuario As String, _
                                                        ByVal Segmento As Integer, ByVal ValNeg As String, ByVal EmpAus As String, _
                                                        ByVal RegCont As Integer) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' Same twelve parameter names and types as the 40 procedure, so the two methods can be
            ' called with identical arguments.
            cm.CommandText = "sp_GRL_GetDetallesRecibosFiscales12C_"
            cm.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            cm.Parameters.Add("@TIPORECIBO", Recibos)
            cm.Parameters.Add("@TIPO_NOMINA", TipoNom.Trim)
            cm.Parameters.Add("@CLAVE_PERIODO", CvePeriodo.Trim)
            cm.Parameters.Add("@ESTADOFIN", EstadoFin)
            cm.Parameters.Add("@FECHA_I", FecIni)
            cm.Parameters.Add("@FECHA_F", FecFin)
            cm.Parameters.Add("@USUARIO", Usuario.Trim)
            cm.Parameters.Add("@SEGMENTO", Segmento)
            cm.Parameters.Add("@VALNEG", ValNeg.Trim)
            cm.Parameters.Add("@EMPAUS", EmpAus.Trim)
            cm.Parameters.Add("@REGCONT", RegCont)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetDetallesRecibosFiscales12C : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Sends no arguments. It reads the 12A summary as it stands in the database.
    ''' </summary>
    Public Shared Function GetResumenFiscales12A() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' Reads the 12A summary with no arguments, so the result is the same for the same
            ' stored data whatever segment or user a detail call used.
            cm.CommandText = "sp_GRL_GetResumenFiscales12A_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetResumenFiscales12A : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Sends no arguments. Its message text names GetDetallesRecibosFiscales, so that is the label
    ''' shown on failure.
    ''' </summary>
    Public Shared Function GetErroresRecibosFiscales() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' Reads the error list with no arguments. Rows come back as the procedure selects
            ' them.
            cm.CommandText = "sp_GRL_GetErroresRecibosFiscales_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetDetallesRecibosFiscales : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' All four values are trimmed. Operacion goes as text. The user is passed in, not taken from
    ''' gUSUARIO.
    ''' </summary>
    Public Shared Function CreaTrabajadoresRecibosFiscales(ByVal CveEmp As String, ByVal Operacion As String, ByVal Usuario As String, ByVal CveTrab As String) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' The four values are trimmed in order, so the first Nothing among them stops the
            ' call. A worker key of only spaces goes as "".
            cm.CommandText = "sp_GRL_CreaTrabajadoresRecibosFiscales_"
            cm.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            cm.Parameters.Add("@OPERACION", Operacion.Trim)
            cm.Parameters.Add("@USUARIO", Usuario.Trim)
            cm.Parameters.Add("@CLAVE_TRABAJADOR", CveTrab.Trim)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CreaTrabajadoresRecibosFiscales : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Reads accumulated amounts per worker for one company and exercise. Ejercicio and Operacion
    ''' go as int, and the company key and the four filters are trimmed.
    ''' </summary>
    Public Shared Function GetTrabajadoresAcumByTrabajador(ByVal Clave_Empresa As String, ByVal Ejercicio As Integer, ByVal FiltroSuc As String, ByVal FiltroFactor As String, ByVal FiltroAgrupado As String, ByVal TipoNomina As String, ByVal Operacion As Integer) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetTrabajadoresAcumByTrabajador_"
            cm.Parameters.Add("@CLAVE_EMPRESA", Clave_Empresa.Trim)
            cm.Parameters.Add("@EJERCICIO", Ejercicio)
            cm.Parameters.Add("@FILTRO_SUCURSAL", FiltroSuc.Trim)
            cm.Parameters.Add("@FILTRO_FACTOR", FiltroFactor.Trim)
            cm.Parameters.Add("@FILTRO_AGRUPADO", FiltroAgrupado.Trim)
            ' TipoNomina is sent under @FILTRO_NOMINA, so the argument and the procedure parameter
            ' carry different names.
            cm.Parameters.Add("@FILTRO_NOMINA", TipoNomina.Trim)
            cm.Parameters.Add("@Operacion", Operacion)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresAcumByTrabajador : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same arguments as GetTrabajadoresAcumByTrabajador, against the general accumulation
    ''' procedure.
    ''' </summary>
    Public Shared Function GetTrabajadoresAcumGralByTrabajador(ByVal Clave_Empresa As String, ByVal Ejercicio As Integer, ByVal FiltroSuc As String, ByVal FiltroFactor As String, ByVal FiltroAgrupado As String, ByVal TipoNomina As String, ByVal Operacion As Integer) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' Only the procedure and the message label differ from
            ' GetTrabajadoresAcumByTrabajador. All seven names and types match.
            cm.CommandText = "sp_GRL_GetTrabajadoresAcumGralByTrabajador_"
            cm.Parameters.Add("@CLAVE_EMPRESA", Clave_Empresa.Trim)
            cm.Parameters.Add("@EJERCICIO", Ejercicio)
            cm.Parameters.Add("@FILTRO_SUCURSAL", FiltroSuc.Trim)
            cm.Parameters.Add("@FILTRO_FACTOR", FiltroFactor.Trim)
            cm.Parameters.Add("@FILTRO_AGRUPADO", FiltroAgrupado.Trim)
            cm.Parameters.Add("@FILTRO_NOMINA", TipoNomina.Trim)
            cm.Parameters.Add("@Operacion", Operacion)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresAcumGralByTrabajador : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Mostrar goes as int. It is the only value that shapes the conciliation detail.
    ''' </summary>
    Public Shared Function GetConciliacionDetalle(ByVal Mostrar As Integer) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_rpt_GetConciliacionDetalle_"
            ' Mostrar goes as int. Any value, including 0 or negatives, reaches the procedure
            ' unchecked.
            cm.Parameters.Add("@MOSTRAR", Mostrar)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetConciliacionDetalle : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Shorter variant of GetTrabajadoresByPeriodo with no second filter, payroll type or
    ''' information type. Operacion is again untrimmed text.
    ''' </summary>
    Public Shared Function GetTrabajadoresByPeriodoCFA(ByVal Clave_Periodo As String, ByVal Filtro As String, ByVal Operacion As String, ByVal Estado As Integer, ByVal FecI As Date, ByVal FecF As Date, ByVal ClaveEmpresa As String) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_rpt_GetTrabajadoresByPeriodoCFA_"
            cm.Parameters.Add("@CLAVE_PERIODO", Clave_Periodo.Trim)
            cm.Parameters.Add("@FILTRO", Filtro.Trim)
            ' Operacion is untrimmed text here too, so any spaces it carries reach
            ' @OPERACION_ORIGEN unchanged.
            cm.Parameters.Add("@OPERACION_ORIGEN", Operacion)
            cm.Parameters.Add("@FIN_ACTIVO", Estado)
            cm.Parameters.Add("@FECHA_I", FecI)
            cm.Parameters.Add("@FECHA_F", FecF)
            cm.Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim())
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresByPeriodoCFA : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    Public Shared Function GetTrabajadoresByAcumulado(ByVal Clave_Empresa As String, ByVal Clave_Nomina As String, ByVal Ejercicio As Integer, _
                                                      ByVal Acumulado As String, ByVal SelAcumulado As String, ByVal Filtro_Sucursal As String, ByVal Filtro_Agrupado As String, _
                                                      ByVal Filtro_TipoTrab As String, ByVal Filtro_Conceptos As String, ByVal Filtro_Personal As String) As DataTable


        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_rpt_GetTrabajadoresByAcumuladoABM_"
            cm.Parameters.Add("@CLAVE_EMPRESA", Clave_Empresa.Trim)
            cm.Parameters.Add("@TIPONOMINA", Clave_Nomina.Trim)
            cm.Parameters.Add("@EJERCICIO", Ejercicio)
            cm.Parameters.Add("@ACUMULADO", Acumulado.Trim)
            cm.Parameters.Add("@SELACUMULADO", SelAcumulado.Trim)
            cm.Parameters.Add("@FILTRO_SUCURSAL", Filtro_Sucursal.Trim)
            cm.Parameters.Add("@FILTRO_AGRUPADO", Filtro_Agrupado.Trim)
            cm.Parameters.Add("@FILTRO_TIPOTRAB", Filtro_TipoTrab.Trim)
            cm.Parameters.Add("@FILTRO_CONCEPTO", Filtro_Conceptos.Trim)
            ' Filtro_Personal goes under @FILTRO_ACTIVO, so the argument and parameter names
            ' differ here and in the two sibling methods.
            cm.Parameters.Add("@FILTRO_ACTIVO", Filtro_Personal.Trim)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresByAcumulado : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    Public Shared Function GetTrabajadoresByAcumuladoABM(ByVal Clave_Empresa As String, ByVal Clave_Nomina As String, ByVal Ejercicio As Integer, _
                                                      ByVal Acumulado As String, ByVal SelAcumulado As String, ByVal Filtro_Sucursal As String, ByVal Filtro_Agrupado As String, _
                                                        ByVal Filtro_TipoTrab As String, ByVal Filtro_Conceptos As String, ByVal Filtro_Personal As String, ByVal Operacion As Integer) As DataTable


        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_rpt_GetTrabajadoresByAcumuladoABM_"
            cm.Parameters.Add("@CLAVE_EMPRESA", Clave_Empresa.Trim)
            cm.Parameters.Add("@TIPONOMINA", Clave_Nomina.Trim)
            cm.Parameters.Add("@EJERCICIO", Ejercicio)
            cm.Parameters.Add("@ACUMULADO", Acumulado.Trim)
            cm.Parameters.Add("@SELACUMULADO", SelAcumulado.Trim)
            cm.Parameters.Add("@FILTRO_SUCURSAL", Filtro_Sucursal.Trim)
            cm.Parameters.Add("@FILTRO_AGRUPADO", Filtro_Agrupado.Trim)
            cm.Parameters.Add("@FILTRO_TIPOTRAB", Filtro_TipoTrab.Trim)
            cm.Parameters.Add("@FILTRO_CONCEPTO", Filtro_Conceptos.Trim)
            cm.Parameters.Add("@FILTRO_ACTIVO", Filtro_Personal.Trim)
            ' Operacion is the only extra value compared with GetTrabajadoresByAcumulado, so the
            ' two methods produce the same call when this one's Operacion equals the procedure's
            ' default.
            cm.Parameters.Add("@Operacion", Operacion)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresByAcumuladoABM : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Like GetTrabajadoresByAcumuladoABM without a concept filter, against the fiscal procedure.
    ''' </summary>
    Public Shared Function GetTrabajadoresByAcumuladoFiscal(ByVal Clave_Empresa As String, ByVal Clave_Nomina As String, ByVal Ejercicio As Integer, _
                                                      ByVal Acumulado As String, ByVal SelAcumulado As String, ByVal Filtro_Sucursal As String, ByVal Filtro_Agrupado As String, _
                                                        ByVal Filtro_TipoTrab As String, ByVal Filtro_Personal As String, ByVal Operacion As Integer) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' Nine of the ten values match GetTrabajadoresByAcumuladoABM; the concept filter is
            ' the one left out.
            cm.CommandText = "sp_rpt_GetTrabajadoresByAcumuladoFiscal_"
            cm.Parameters.Add("@CLAVE_EMPRESA", Clave_Empresa.Trim)
            cm.Parameters.Add("@TIPONOMINA", Clave_Nomina.Trim)
            cm.Parameters.Add("@EJERCICIO", Ejercicio)
            cm.Parameters.Add("@ACUMULADO", Acumulado.Trim)
            cm.Parameters.Add("@SELACUMULADO", SelAcumulado.Trim)
            cm.Parameters.Add("@FILTRO_SUCURSAL", Filtro_Sucursal.Trim)
            cm.Parameters.Add("@FILTRO_AGRUPADO", Filtro_Agrupado.Trim)
            cm.Parameters.Add("@FILTRO_TIPOTRAB", Filtro_TipoTrab.Trim)
            cm.Parameters.Add("@FILTRO_ACTIVO", Filtro_Personal.Trim)
            cm.Parameters.Add("@Operacion", Operacion)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresByAcumuladoFiscal : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Ejercicio goes as int while Mes is a trimmed String. SalidaEn is sent as text. The message
    ''' text on failure names GetTrabajadoresByAcumuladoFiscal.
    ''' </summary>
    Public Shared Function GetReportePPP(ByVal FiltroEmpresa As String, ByVal FiltroNomina As String, ByVal FiltroSucursal As String, ByVal FiltroTipoTrabajador As String, ByVal FiltroAgrupado As String, ByVal Ejercicio As Integer, ByVal Mes As String, ByVal SalidaEn As String) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_R_ReportePPP_"
            cm.Parameters.Add("@cveempresa", FiltroEmpresa.Trim)
            cm.Parameters.Add("@cvenomina", FiltroNomina.Trim)
            cm.Parameters.Add("@FiltroSucursal", FiltroSucursal.Trim)
            cm.Parameters.Add("@FiltroTipoTrabajador", FiltroTipoTrabajador.Trim)
            cm.Parameters.Add("@FiltroAgrupado", FiltroAgrupado.Trim)
            cm.Parameters.Add("@Ejercicio", Ejercicio)
            ' Mes is text, so "3" and "03" are different strings to the procedure, and Trim does
            ' not add padding.
            cm.Parameters.Add("@Mes", Mes.Trim)
            ' SalidaEn is trimmed and sent as @salidaen. The method does not change the table's
            ' shape; whatever the procedure selects for that output option comes back.
            cm.Parameters.Add("@salidaen", SalidaEn.Trim)
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresByAcumuladoFiscal : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Sends no arguments. Its message text is prefixed CLS_GENERAL, not CLS_CATALOGOS.
    ''' </summary>
    Public Shared Function GetTrabSupervisores() As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim dap As SqlClient.SqlDataAdapter

        dt = New DataTable()

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' Returns the supervisors the procedure selects, with no arguments.
            cm.CommandText = "sp_CAT_GetTrabSupervisores_"
            dap = New SqlClient.SqlDataAdapter(cm)
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetTrabSupervisores : " + ex.Message)
        Finally
            cn.Close()
            cm?.Dispose()
            dt.Dispose()
            dap?.Dispose()
            cn.Dispose()
        End Try

    End Function


End Class
End Namespace
