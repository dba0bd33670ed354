Imports System.Data.SqlClient

Namespace ZALBENO.CAPTURAS
''' <summary>
''' The worker's extra data (dbDATOSEXTRAS, one row a worker, each column a field) that NC120010
''' shows and edits: loaded as a table, and the rows added or changed in it kept back.
''' </summary>
Public Class CLS_DATOsEXTRAS

    Private dtEXTRAS As DataTable

    ''' <summary>The worker's row of extra data in the company (ID, CLAVE_TRABAJADOR, clave_empresa and the fields).</summary>
    Public Function LoadDatosExtras(ByVal ClaveTrabajador As String, ByVal Empresa As String) As DataTable
        dtEXTRAS = New DataTable
        Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Dim cmd As New SqlCommand("sp_CLS_DATOsEXTRAS_LoadDatosExtras_", cn) With {.CommandType = CommandType.StoredProcedure, .CommandTimeout = 30000}
            cmd.Parameters.AddWithValue("@CLAVE_TRABAJADOR", ClaveTrabajador)
            cmd.Parameters.AddWithValue("@CLAVE_EMPRESA", Empresa)
            Using da As New SqlDataAdapter(cmd)
                da.Fill(dtEXTRAS)
            End Using
        End Using
        Return dtEXTRAS
    End Function

    ''' <summary>Keeps the rows of the loaded table that were added (a new ID) or changed (by their ID), each field by its column.</summary>
    Public Sub SaveDatosExtras()
        Dim campos As List(Of String) = dtEXTRAS.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).Where(Function(n) n <> "ID").ToList()
        Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            For Each r As DataRow In dtEXTRAS.Rows
                Dim sql As String
                If r.RowState = DataRowState.Added Then
                    sql = "INSERT INTO dbDATOSEXTRAS (" & String.Join(", ", campos) & ") VALUES (" & String.Join(", ", campos.Select(Function(n, i) "@p" & i)) & ")"
                ElseIf r.RowState = DataRowState.Modified Then
                    sql = "UPDATE dbDATOSEXTRAS SET " & String.Join(", ", campos.Select(Function(n, i) n & " = @p" & i)) & " WHERE ID = @ID"
                Else
                    Continue For
                End If
                Dim cmd As New SqlCommand(sql, cn)
                For i As Integer = 0 To campos.Count - 1
                    cmd.Parameters.AddWithValue("@p" & i, r(campos(i)))
                Next
                If r.RowState = DataRowState.Modified Then cmd.Parameters.AddWithValue("@ID", r("ID"))
                cmd.ExecuteNonQuery()
            Next
        End Using
        dtEXTRAS.AcceptChanges()
    End Sub
End Class
End Namespace
