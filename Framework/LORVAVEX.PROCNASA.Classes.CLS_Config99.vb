' Reads one named section of an INI file into connection values and builds SQL Server connection
' strings from them. A caller creates an instance with the section name and calls Read. It then
' reads the three connection-string properties, which join Server, Username and Password with one
' of the three database names. The CONN_STRING fields are not filled here; callers assign them.
Imports System.IO

Namespace LORVAVEX.PROCNASA.Classes
    ''' <summary>
    ''' A named configuration ("Lorvavex", "Espirit"), read from Config99.ini beside the program:
    ''' a [Name] section with Server (host,port as SQL Server takes it), DbSystem, DbEstuder, DbPass, Username and Password.
    ''' </summary>
    Public Class CLS_Config99
        Public Name As String
        Public Server As String = String.Empty
        Public DbSystem As String = String.Empty
        Public DbEstuder As String = String.Empty
        Public DbPass As String = String.Empty
        Public Username As String = String.Empty
        Public Password As String = String.Empty
        Public CONN_STRING_SIST As String
        Public CONN_STRING_BOOK As String
        Public CONN_STRING_PASS As String

        Public Sub New(ByVal Name As String)
            Me.Name = Name
        End Sub

        ''' <summary>
        ''' Shared by every instance, so changing it changes the file that every later Read opens.
        ''' </summary>
        Public Shared Property FileName As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Config99.ini")

        ''' <summary>
        ''' Fills the values of this configuration's section; a missing file or section leaves Server empty.
        ''' </summary>
        Public Sub Read()
            If Not File.Exists(FileName) Then Return
            ' Lines before the first bracketed header have an empty section, so they are skipped
            ' unless Name is empty.
            Dim section As String = String.Empty
            For Each line As String In File.ReadAllLines(FileName)
                Dim l As String = line.Trim
                If l.StartsWith("[") AndAlso l.EndsWith("]") Then
                    section = l.Substring(1, l.Length - 2)
                ElseIf String.Equals(section, Name, StringComparison.OrdinalIgnoreCase) AndAlso l.Contains("=") Then
                    ' The value is everything after the first equals sign, so "DbSystem=a=b"
                    ' yields "a=b"; a key repeated in the section keeps its last value.
                    Dim value As String = l.Substring(l.IndexOf("=") + 1).Trim
                    ' Keys are compared without case, so "server" matches SERVER; unknown keys are
                    ' ignored.
                    Select Case l.Substring(0, l.IndexOf("=")).Trim.ToUpper
                        Case "SERVER" : Server = value
                        Case "DBSYSTEM" : DbSystem = value
                        Case "DBESTUDER" : DbEstuder = value
                        Case "DBPASS" : DbPass = value
                        Case "USERNAME" : Username = value
                        Case "PASSWORD" : Password = value
                    End Select
                End If
            Next
        End Sub

        Private Function ConnectionString(ByVal Database As String) As String
            ' Pooling=false makes each connection opened with these strings a new physical
            ' connection to the server.
            Return "Data Source=" & Server & ";Initial Catalog=" & Database & ";User ID=" & Username & ";Password=" & Password & ";Pooling=false"
        End Function

        Public ReadOnly Property SystemConnectionString As String
            Get
                Return ConnectionString(DbSystem)
            End Get
        End Property

        Public ReadOnly Property EstuderConnectionString As String
            Get
                Return ConnectionString(DbEstuder)
            End Get
        End Property

        Public ReadOnly Property PassConnectionString As String
            Get
                Return ConnectionString(DbPass)
            End Get
        End Property
    End Class
End Namespace
