' Stands in for SQL Server: the program that listens on 127.0.0.1 for the suite's SqlClient
' connections and hands each one to a TdsSession. The port is the one the Server setting of Config99.ini
' names after its comma (127.0.0.1,14330) beside the program ([Lorvavex], else [Espirit]), the one the programs connect to.
' Usage: dotnet SqlServer.dll [data folder [port]]   (default: the folder "data" beside the program; the port of Config99.ini)
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program

    Public Function Main(ByVal args() As String) As Integer
        Dim baseDir As String = AppContext.BaseDirectory
        Dim port As Integer = If(args.Length > 1, CInt(args(1)), ReadPort(Path.Combine(baseDir, "Config99.ini")))
        Database.DataFolder = Path.GetFullPath(If(args.Length > 0, args(0), Path.Combine(baseDir, "data")))
        Database.DbFolder = FindDbFolder(baseDir)
        If port = 0 OrElse Database.DbFolder Is Nothing Then
            Console.Error.WriteLine("SqlServer: Config99.ini with a Server host,port and the folder db/ with schema.sql are needed.")
            Return 1
        End If
        Directory.CreateDirectory(Database.DataFolder)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SqlServer stand-in on 127.0.0.1:" & port & ", db " & Database.DbFolder & ", data " & Database.DataFolder)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Call New TdsSession(client).Run())
            t.IsBackground = True
            t.Start()
        Loop
    End Function

    ''' <summary>The port of the Server of section [Lorvavex] of Config99.ini, else of [Espirit]; 0 when none.</summary>
    Private Function ReadPort(ByVal fileName As String) As Integer
        If Not File.Exists(fileName) Then Return 0
        Dim ports As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Dim section As String = String.Empty
        For Each line As String In File.ReadAllLines(fileName)
            Dim l As String = line.Trim
            If l.StartsWith("[") AndAlso l.EndsWith("]") Then
                section = l.Substring(1, l.Length - 2)
            ElseIf l.ToUpper.StartsWith("SERVER") AndAlso l.Contains(",") Then
                Dim p As Integer
                If Integer.TryParse(l.Substring(l.IndexOf(",") + 1).Trim, p) Then ports(section) = p
            End If
        Next
        If ports.ContainsKey("Lorvavex") Then Return ports("Lorvavex")
        If ports.ContainsKey("Espirit") Then Return ports("Espirit")
        Return 0
    End Function

    ''' <summary>The repository's db/ folder (holding schema.sql), searched upward from the program.</summary>
    Private Function FindDbFolder(ByVal start As String) As String
        Dim d As DirectoryInfo = New DirectoryInfo(start)
        Do While d IsNot Nothing
            If File.Exists(Path.Combine(d.FullName, "db", "schema.sql")) Then Return Path.Combine(d.FullName, "db")
            d = d.Parent
        Loop
        Return Nothing
    End Function
End Module
