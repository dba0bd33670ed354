Imports System.Data.SqlClient

Namespace LORVAVEX.PROCNASA.DataAccess
    ''' <summary>
    ''' Runs SQL text and stored procedures on a connection string; each call opens and closes
    ''' its own connection.
    ''' </summary>
    Public Class SqlHelper

        ''' <summary>The rows of a query, as a table (with no rows where nothing matches).</summary>
        Public Shared Function ExecuteDatatable(ByVal CommandText As String, ByVal ConnectionString As String, Optional ByVal CommandTimeout As Integer = 30) As DataTable
            Dim dt As New DataTable
            Using cn As New SqlConnection(ConnectionString)
                Using da As New SqlDataAdapter(New SqlCommand(CommandText, cn) With {.CommandTimeout = CommandTimeout})
                    da.Fill(dt)
                End Using
            End Using
            Return dt
        End Function

        ''' <summary>The number of rows the statement touched.</summary>
        Public Shared Function ExecuteNonQuery(ByVal CommandText As String, ByVal ConnectionString As String) As Integer
            Using cn As New SqlConnection(ConnectionString)
                Dim cm As New SqlCommand(CommandText, cn)
                cn.Open()
                Return cm.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>The first column of the first row, or Nothing.</summary>
        Public Shared Function ExecuteScalar(ByVal CommandText As String, ByVal ConnectionString As String) As Object
            Using cn As New SqlConnection(ConnectionString)
                Dim cm As New SqlCommand(CommandText, cn)
                cn.Open()
                Return cm.ExecuteScalar()
            End Using
        End Function

        ''' <summary>True when the database holds a table of this name.</summary>
        Public Shared Function TableExists(ByVal TableName As String, ByVal ConnectionString As String) As Boolean
            Using cn As New SqlConnection(ConnectionString)
                Dim cm As New SqlCommand("SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = @TABLE_NAME", cn)
                cm.Parameters.AddWithValue("@TABLE_NAME", TableName)
                cn.Open()
                Return CInt(cm.ExecuteScalar()) > 0
            End Using
        End Function

        ''' <summary>
        ''' Calls a stored procedure with the parameters in ParameterValues (keys are the names with
        ''' "@"; Nothing for none) and returns the first result set.
        ''' </summary>
        Public Shared Function GetTableFromStoredProcedure(ByVal StoredProcedure As String, ByVal ParameterValues As Hashtable, ByVal ConnectionString As String, Optional ByVal CommandTimeout As Integer = 30) As DataTable
            Dim dt As New DataTable
            Using cn As New SqlConnection(ConnectionString)
                Dim cm As New SqlCommand(StoredProcedure, cn) With {.CommandType = CommandType.StoredProcedure, .CommandTimeout = CommandTimeout}
                If ParameterValues IsNot Nothing Then
                    For Each key As String In ParameterValues.Keys
                        cm.Parameters.AddWithValue(key, If(ParameterValues(key), DBNull.Value))
                    Next
                End If
                Using da As New SqlDataAdapter(cm)
                    da.Fill(dt)
                End Using
            End Using
            Return dt
        End Function

        ''' <summary>
        ''' Calls a stored procedure with the parameters in ParameterValues and the output parameters
        ''' in ReturnValues (keys are the names with "@"; each goes in with its value, as a float),
        ''' and puts the values the procedure returns in ReturnValues. CommandTimeout 0 waits for ever.
        ''' </summary>
        Public Shared Sub ExecuteStoredProcedure(ByVal StoredProcedure As String, ByVal ParameterValues As Hashtable, ByVal ReturnValues As Hashtable, ByVal ConnectionString As String, Optional ByVal CommandTimeout As Integer = 30)
            Using cn As New SqlConnection(ConnectionString)
                Dim cm As New SqlCommand(StoredProcedure, cn) With {.CommandType = CommandType.StoredProcedure, .CommandTimeout = CommandTimeout}
                For Each key As String In ParameterValues.Keys
                    cm.Parameters.AddWithValue(key, If(ParameterValues(key), DBNull.Value))
                Next
                For Each key As String In ReturnValues.Keys
                    cm.Parameters.Add(New SqlParameter(key, SqlDbType.Float) With {.Direction = ParameterDirection.InputOutput, .Value = If(ReturnValues(key), DBNull.Value)})
                Next
                cn.Open()
                cm.ExecuteNonQuery()
                For Each key As String In New ArrayList(ReturnValues.Keys)
                    ReturnValues(key) = cm.Parameters(key).Value
                Next
            End Using
        End Sub

        ''' <summary>True when a connection can be opened with ConnectionString.</summary>
        Public Shared Function VerifyDatabaseConnection(ByVal ConnectionString As String) As Boolean
            Try
                Using cn As New SqlConnection(ConnectionString)
                    cn.Open()
                    Return True
                End Using
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class
End Namespace
