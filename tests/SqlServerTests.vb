Imports System.Data.SqlClient
Imports System.IO
Imports System.Net.Sockets
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.Classes
Imports Xunit

''' <summary>
''' Starts the SQL Server stand-in (SqlServer.dll beside the tests) with a fresh data folder on a free
''' port, which it sets in the configuration read from Config99.ini, and stops it at the end. Tests
''' that need the database join the "SqlServer" collection.
''' </summary>
Public Class SqlServerFixture
    Implements IDisposable

    Private ReadOnly _process As Process
    Private ReadOnly _port As Integer
    Private ReadOnly _data As String = Path.Combine(Path.GetTempPath(), "sqlserver-" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        gCONFIG = New CLS_Config99("Lorvavex")
        gCONFIG.Read()
        ' A port of its own, so that runs side by side don't meet.
        Dim free As New TcpListener(Net.IPAddress.Loopback, 0)
        free.Start()
        _port = CType(free.LocalEndpoint, Net.IPEndPoint).Port
        free.Stop()
        gCONFIG.Server = "127.0.0.1," & _port
        gCONFIG.CONN_STRING_SIST = gCONFIG.SystemConnectionString
        gCONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
        gCONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString
        CONFIG = gCONFIG
        ' The programs run under es-MX from their start (CLS_INICIO.Start), so does Excel that they start.
        Globalization.CultureInfo.DefaultThreadCurrentCulture = New Globalization.CultureInfo("es-MX")
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SqlServer.dll")
        _process = Process.Start(New ProcessStartInfo("dotnet", """" & exe & """ """ & _data & """ " & _port) With {.UseShellExecute = False})
        Dim until As Date = Date.Now.AddSeconds(60)
        Do Until Listening() OrElse _process.HasExited OrElse Date.Now > until
            Threading.Thread.Sleep(200)
        Loop
    End Sub

    Private Function Listening() As Boolean
        Try
            Using c As New TcpClient("127.0.0.1", _port)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If _process Is Nothing Then Return
        If Not _process.HasExited Then _process.Kill()
        _process.WaitForExit()
        If Directory.Exists(_data) Then Directory.Delete(_data, True)
    End Sub
End Class

' The display lives as long as the collection: a screen's X connection must not outlive its server.
<CollectionDefinition("SqlServer")>
Public Class SqlServerCollection
    Implements ICollectionFixture(Of SqlServerFixture), ICollectionFixture(Of DisplayFixture)
End Class

<Collection("SqlServer")>
Public Class SqlServerTests
    <Fact>
    Public Sub UserCheckGoesThroughTheStandIn()
        Assert.True(CLS_USUARIO.ExistUsuario_("user", "password"))
        Assert.False(CLS_USUARIO.ExistUsuario_("user", "wrong"))
        Assert.Equal("Usuario de prueba", CLS_USUARIO.GetUsuaurioByLogin_("user").Nombre)
    End Sub

    ''' <summary>
    ''' MOD_TABLAS.SetDATOsANTERIORES2 (a Friend module, so called by name): its statement finds the
    ''' period before 2024-01-16 (202401), then sp_CAL_GetDatosAnteriores2_ gives that period's results.
    ''' </summary>
    <Fact>
    Public Sub PreviousPeriodStatementAndProcedureReadBackRows()
        Dim tablas As Type = GetType(LORVAVEX.ESPIRIT.MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        tablas.GetMethod("SetDATOsANTERIORES2").Invoke(Nothing, New Object() {#1/16/2024#, "1", "01"})
        Dim dt As DataTable = tablas.GetField("gdtDATOsANTERIORES").GetValue(Nothing)
        Assert.Equal(9, dt.Rows.Count)
        Dim isr As DataRow = dt.Select("CLAVE_TRABAJADOR = '1002' AND CLAVE_CONCEPTO = '51'").Single()
        Assert.Equal(830.15D, CDec(isr("total")))
    End Sub

    ''' <summary>
    ''' The engine's table loads for a payroll (what MOD_TABLAS.SetTablasCalculoGeneral calls for an
    ''' ordinary period of type 1, company 01, period 202402) each fill their table from the stand-in.
    ''' </summary>
    <Fact>
    Public Sub EngineTableLoadsFillFromTheProcedures()
        Dim tablas As Type = GetType(LORVAVEX.ESPIRIT.MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim I As Date = #1/16/2024#, F As Date = #1/31/2024#
        For Each c As Object() In {New Object() {"SetTRABAJADORES", "1", "user", "01", "NO"}, New Object() {"SetDATOsNOMINA", "1", "01"},
                                   New Object() {"SetNOMINA", "1", "01"}, New Object() {"SetACUMULADOS2", "202402", "1", "01"},
                                   New Object() {"SetSALDOS", "1", "01"}, New Object() {"SetMOVIMIENTOS", I, F, "1", "01"},
                                   New Object() {"SetAUSENTISMOSs", I, F, "1", "01"}, New Object() {"SetINCAPACIDADES", I, F, "1", "01"},
                                   New Object() {"SetSALARIOsMINIMOSBYCLASE", "1", "01"}, New Object() {"SetTIPOsINTEGRACION", "01"},
                                   New Object() {"SetPERcNOMINaANTERIOR", "1", I, "01"}, New Object() {"SetFESTIVOS", "01"}}
            tablas.GetMethod(CStr(c(0))).Invoke(Nothing, c.Skip(1).ToArray())
        Next
        Dim rows As Func(Of String, Integer) = Function(name) DirectCast(tablas.GetField(name).GetValue(Nothing), DataTable).Rows.Count
        Assert.Equal({3, 3, 3, 6, 1, 3, 1, 2, 1, 10, 3, 7}, {rows("gdtTRABAJADORES"), rows("gdtDATOsNOMINA"), rows("gdtPERcDEDUC"), rows("gdtACUMULADOS"),
                     rows("gdtSALDOS"), rows("gdtMOVIMIENTOS"), rows("gdtFALTAS"), rows("gdtINCAPACIDADES"), rows("dbMINIMOS"),
                     rows("dbTIPOSINTEGRACION"), rows("gdtPERcNOMINaANTERIOR"), rows("gdtFESTIVOS")})
    End Sub
End Class
