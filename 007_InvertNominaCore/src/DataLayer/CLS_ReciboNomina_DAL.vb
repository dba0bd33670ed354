' Writes a new cancellation status onto the imported receipt with the given UUID, through a single
' parameterized UPDATE.
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
    Public Class CLS_ReciboNomina_DAL
        ''' <summary>Sets the cancellation status (Cancelado) of the imported receipt UUID.</summary>
        Public Sub EstatusRecibo(ByVal Estatus As String, ByVal UUID As String)
            Using cn As New SqlClient.SqlConnection(CONFIG.SystemConnectionString)
                Dim cm As New SqlClient.SqlCommand("UPDATE ReciboNomina_INV SET Cancelado = @Estatus WHERE UUID = @UUID", cn)
                cm.Parameters.AddWithValue("@Estatus", Estatus)
                cm.Parameters.AddWithValue("@UUID", UUID)
                ' ExecuteNonQuery needs an open connection; an unknown UUID updates no row and
                ' raises no error.
                cn.Open()
                cm.ExecuteNonQuery()
            End Using
        End Sub
    End Class
End Namespace
