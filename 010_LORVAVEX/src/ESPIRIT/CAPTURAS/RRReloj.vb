' Asks for confirmation (default button No), then runs a stored procedure on the system connection
' that deletes repeated clock punch records, and shows either a success or an error message. The
' connection and command are form fields, so the Finally block can release them whether the call
' succeeds or fails. Pressing Enter moves focus the way Tab does.
Imports System.Data.SqlClient
Imports System.Drawing.Image

Namespace ESPIRIT.CAPTURAS
Public Class RRReloj
    Inherits System.Windows.Forms.Form

    Private conn As SqlConnection
    Private cmd As SqlCommand

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub NP200010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Passing True moves focus forward to the next control in tab order.
        If e.KeyCode = Keys.Enter Then ProcessTabKey(True)
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        Try
            If MessageBox.Show("Seguro desea eliminar todo registro REPETIDO en CHECADAS del RELOJ ", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                conn.Open()
                cmd = New SqlCommand
                cmd.Connection = conn
                ' CommandTimeout is in seconds, so 30000 lets the procedure run about 8.3 hours
                ' before failing.
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_UTILERIA_ElimarDuplicados_de_RELOJ_"
                ' The returned value is ignored; only the procedure's side effect matters.
                cmd.ExecuteScalar()
                conn.Close()
                cmd.Dispose()
                MessageBox.Show("Registros REPETIDOS en CHECADAS del RELOJ han sido eliminados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " + ex.Message)
        Finally
            ' Also runs after a No answer. Closing an already closed connection does nothing.
            If cmd IsNot Nothing Then cmd.Dispose()
            If conn IsNot Nothing Then conn.Close()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Dispose(True)
    End Sub

End Class
End Namespace
