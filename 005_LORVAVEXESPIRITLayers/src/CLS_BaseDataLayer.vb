' Runs SQL text against the connection string that CONFIG supplies when an instance is created,
' and gives subclasses three kinds of result: an affected-row count, a single value, or a filled
' DataTable. Each call opens its own connection, binds optional named parameters through
' SetCommandParameters and disposes the command and connection before returning, so no connection
' or transaction is held between calls.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.GLOBAL

Public MustInherit Class CLS_BaseDataLayer
    ''' <summary>
    ''' The field initializer runs when the instance is created, so a later change to CONFIG does
    ''' not reach an existing instance.
    ''' </summary>
    Private ConnectionString As String = CONFIG.SystemConnectionString

    Protected Function ExecuteNonQuery(ByVal CommandText As String, ByVal ParamNames() As String, ByVal ParamValues() As Object) As Integer
        Dim RowsAffected As Integer = 0
        Using cnx As New SqlConnection(ConnectionString)
            cnx.Open()
            Using cmd As New SqlCommand(CommandText, cnx)
                ' CommandTimeout is in seconds; ExecuteScalar sets no timeout and keeps the
                ' command default.
                cmd.CommandTimeout = 30000
                If ParamNames IsNot Nothing Then SetCommandParameters(cmd, ParamNames, ParamValues)
                RowsAffected = cmd.ExecuteNonQuery
            End Using
            cnx.Close()
        End Using
        ' For DDL and other statements that are not INSERT, UPDATE or DELETE, SqlCommand reports
        ' -1.
        Return RowsAffected
    End Function

    Protected Function ExecuteScalar(ByVal CommandText As String, ByVal ParamNames() As String, ByVal ParamValues() As Object) As Object
        Dim result As Object
        Using cnx As New SqlConnection(ConnectionString)
            cnx.Open()
            Using cmd As New SqlCommand(CommandText, cnx)
                If ParamNames IsNot Nothing Then SetCommandParameters(cmd, ParamNames, ParamValues)
                result = cmd.ExecuteScalar
            End Using
            cnx.Close()
        End Using
        Return result
    End Function

    Protected Function ExecuteDatatable(ByVal CommandText As String, ByVal ParamNames() As String, ByVal ParamValues() As Object) As DataTable
        Dim DataTable As New DataTable
        Using cnx As New SqlConnection(ConnectionString)
            cnx.Open()
            Using cmd As New SqlCommand(CommandText, cnx)
                cmd.CommandTimeout = 30000
                If ParamNames IsNot Nothing Then SetCommandParameters(cmd, ParamNames, ParamValues)
                Using da As New System.Data.SqlClient.SqlDataAdapter(cmd)
                    da.Fill(DataTable)
                End Using
            End Using
            cnx.Close()
        End Using
        Return DataTable
    End Function

    Private Sub SetCommandParameters(ByVal Command As SqlCommand, ByVal ParamNames() As String, ByVal ParamValues() As Object)
        If ParamNames.Length = ParamValues.Length Then
            For Index As Integer = 0 To ParamNames.Length - 1
                Command.Parameters.AddWithValue(ParamNames(Index), ParamValues(Index))
            Next
        End If
    End Sub
End Class
