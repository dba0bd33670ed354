' Runs one parameterized SQL query on the system database and returns its rows as a DataTable. The
' i-th value is bound as @p followed by i, so Execute("… WHERE A = @p0 AND B = @p1", x, y) binds
' x, then y.
Imports System.Data.SqlClient

Namespace DataLayer
    ''' <summary>Runs a query on the system database with its values bound as @p0, @p1…</summary>
    Friend Module CLS_Consulta
        Friend Function Execute(ByVal Sql As String, ByVal ParamArray Values() As Object) As DataTable
            Using cn As New SqlConnection(CONFIG.SystemConnectionString)
                Dim cm As New SqlCommand(Sql, cn) With {.CommandTimeout = 9999}
                For i As Integer = 0 To Values.Length - 1
                    cm.Parameters.AddWithValue("@p" & i, If(Values(i), DBNull.Value))
                Next
                Dim dt As New DataTable
                Using da As New SqlDataAdapter(cm)
                    ' Fill opens and closes the connection itself, so no explicit Open is needed
                    ' here.
                    da.Fill(dt)
                End Using
                Return dt
            End Using
        End Function
    End Module
End Namespace
