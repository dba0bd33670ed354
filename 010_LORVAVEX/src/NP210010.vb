' Form whose Grabar button runs one SQL update on dbCAT_SEC and whose Cerrar button disposes the
' form; the load, key and closing handlers are empty.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports System.ComponentModel

Public Class NP210010
    Private Sub NP210010_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Private Sub NP210010_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

    End Sub

    Private Sub NP210010_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing

    End Sub
    Private Sub btnGrabar_Click(sender As Object, e As EventArgs) Handles btnGrabar.Click
        DesbloqueSesionesMinetra()
    End Sub

    Private Sub btnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
        Dispose(True)
    End Sub

    Private Sub DesbloqueSesionesMinetra()
        Try
            ' Opens a connection from gCONFIG.PassConnectionString; any failure here or in the
            ' update falls to the Catch, which shows the message prefixed with the method name.
            Dim varConexion As New SqlConnection(gCONFIG.PassConnectionString)
            varConexion.Open()

            Dim comm As SqlCommand = New SqlCommand

            comm.Connection = varConexion
            comm.CommandType = CommandType.Text
            ' With no WHERE clause, field03 becomes 1 on every row of dbCAT_SEC.
            comm.CommandText = "update dbCAT_SEC set field03=1"
            comm.ExecuteNonQuery()
            System.Windows.Forms.MessageBox.Show("Sesiones desbloqueadas.", "Presione el botón para continuar", MessageBoxButtons.OK)

        Catch ex As Exception
            MessageBox.Show("DesbloqueSesionesMinetra : " & ex.Message)
        End Try
    End Sub
End Class
