Imports System.Data.SqlClient
Imports System.IO
Imports System.Net.Sockets
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.Classes
Imports Xunit

''' <summary>
''' Starts the SQL Server stand-in (SqlServer.dll beside the tests) on the port of Config99.ini, with
''' a fresh data folder, and stops it at the end. Tests that need the database join the "SqlServer"
''' collection.
''' </summary>
Public Class SqlServerFixture
    Implements IDisposable

    Private ReadOnly _process As Process
    Private ReadOnly _data As String = Path.Combine(Path.GetTempPath(), "sqlserver-" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        gCONFIG = New CLS_Config99("Lorvavex")
        gCONFIG.Read()
        gCONFIG.CONN_STRING_SIST = gCONFIG.SystemConnectionString
        gCONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
        gCONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString
        CONFIG = gCONFIG
        If Listening() Then Return
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SqlServer.dll")
        _process = Process.Start(New ProcessStartInfo("dotnet", """" & exe & """ """ & _data & """") With {.UseShellExecute = False})
        Dim until As Date = Date.Now.AddSeconds(60)
        Do Until Listening() OrElse _process.HasExited OrElse Date.Now > until
            Threading.Thread.Sleep(200)
        Loop
    End Sub

    Private Function Listening() As Boolean
        Try
            Using c As New TcpClient(gCONFIG.Server, CInt(gCONFIG.Port))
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

<CollectionDefinition("SqlServer")>
Public Class SqlServerCollection
    Implements ICollectionFixture(Of SqlServerFixture)
End Class

<Collection("SqlServer")>
Public Class SqlServerTests
    <Fact>
    Public Sub UserCheckGoesThroughTheStandIn()
        Assert.True(CLS_USUARIO.ExistUsuario_("user", "password"))
        Assert.False(CLS_USUARIO.ExistUsuario_("user", "wrong"))
        Assert.Equal("Usuario de prueba", CLS_USUARIO.GetUsuaurioByLogin_("user").Nombre)
    End Sub
End Class
