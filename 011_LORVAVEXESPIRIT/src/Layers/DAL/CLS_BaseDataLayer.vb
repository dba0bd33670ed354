' Base class for SQL Server data objects. The constructor reads the connection string once. Each
' helper opens its own connection for a single command, runs it, and closes it. Parameters are
' passed as two parallel arrays: names, and values at the same positions.
Imports System.Data.SqlClient

Namespace Layers.DAL
    Public MustInherit Class CLS_BaseDataLayer
        ''' <summary>
        ''' Set only in the constructor, so later changes to gCONFIG are not seen by an existing
        ''' instance.
        ''' </summary>
        Dim ConnectionString As String

        Sub New()
            ConnectionString = gCONFIG.SystemConnectionString
        End Sub

        ''' <summary>
        ''' Returns the count of rows affected that SqlCommand.ExecuteNonQuery reports.
        ''' </summary>
        Protected Function ExecuteNonQuery(ByVal CommandText As String, ByVal ParamName() As String, ByVal ParamValues() As Object) As Integer
            Dim cn As SqlConnection = New SqlConnection(ConnectionString)
            Dim cm As SqlCommand = New SqlCommand(CommandText, cn)
            Dim resp As Integer

            ' With names present but ParamValues set to Nothing, SetCommandParameters reads
            ' ParamValues.Length and throws NullReferenceException.
            If ParamName IsNot Nothing Then SetCommandParameters(cm, ParamName, ParamValues)
            cn.Open()

            resp = cm.ExecuteNonQuery

            cn.Close()

            If Not cn Is Nothing Then
                cn.Dispose()
            End If

            If Not cm Is Nothing Then
                cm.Dispose()
            End If

            Return (resp)
        End Function


        ''' <summary>
        ''' Returns the first column of the first row, or Nothing when the query returns no rows.
        ''' </summary>
        Protected Function ExecuteScalar(ByVal CommandText As String, ByVal ParamNames() As String, ByVal ParamValues() As Object) As Object
            Dim cn As SqlConnection = New SqlConnection(ConnectionString)
            Dim cm As SqlCommand = New SqlCommand(CommandText, cn)
            Dim resp As Object

            If ParamNames IsNot Nothing Then SetCommandParameters(cm, ParamNames, ParamValues)
            cn.Open()

            resp = cm.ExecuteScalar

            cn.Close()

            If Not cn Is Nothing Then
                cn.Dispose()
            End If
            If Not cm Is Nothing Then
                cm.Dispose()
            End If

            Return (resp)
        End Function

        ''' <summary>
        ''' Runs the text with no parameters, which suits fixed queries such as the concepts
        ''' catalog.
        ''' </summary>
        Protected Function ExecuteDatatable(ByVal CommandText As String) As DataTable
            Dim xTable As DataTable = New DataTable()
            Dim cn As SqlConnection = New SqlConnection(ConnectionString)
            Dim cm As SqlCommand = New SqlCommand(CommandText, cn)
            Dim da As SqlDataAdapter = New SqlDataAdapter(cm)

            cn.Open()
            da.Fill(xTable)
            cn.Close()

            If Not cn Is Nothing Then
                cn.Dispose()
            End If
            If Not cm Is Nothing Then
                cm.Dispose()
            End If

            Return xTable
        End Function

        ''' <summary>
        ''' The query with its parameters, the names in ParamNames and the values at the same
        ''' positions in ParamValues.
        ''' </summary>
        Protected Function ExecuteDatatable(ByVal CommandText As String, ByVal ParamNames() As String, ByVal ParamValues() As Object) As DataTable
            Dim xTable As New DataTable
            Using cn As New SqlConnection(ConnectionString)
                Using cm As New SqlCommand(CommandText, cn)
                    ' CommandTimeout is in seconds, so 30000 allows about 8.3 hours (30000 / 3600)
                    ' before the command times out.
                    cm.CommandTimeout = 30000
                    If ParamNames IsNot Nothing Then SetCommandParameters(cm, ParamNames, ParamValues)
                    ' The connection is not opened explicitly; Fill opens it and closes it again.
                    ' The Using blocks dispose everything even when Fill throws.
                    Using da As New SqlDataAdapter(cm)
                        da.Fill(xTable)
                    End Using
                End Using
            End Using
            Return xTable
        End Function

        ''' <summary>Adds nothing when the two lists differ in length.</summary>
        Private Sub SetCommandParameters(ByVal Command As SqlCommand, ByVal ParamNames() As String, ByVal ParamValues() As Object)
            ' Pairing is by position: names {"@a","@b"} with values {1,"x"} give @a=1 and @b="x".
            ' AddWithValue infers each SQL type from the .NET value.
            If ParamNames.Length = ParamValues.Length Then
                For Index As Integer = 0 To ParamNames.Length - 1
                    Command.Parameters.AddWithValue(ParamNames(Index), ParamValues(Index))
                Next
            End If
        End Sub

    End Class
End Namespace
