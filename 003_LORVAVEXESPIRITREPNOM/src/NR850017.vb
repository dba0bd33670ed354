Imports System.Data.SqlClient

''' <summary>
''' The receipts' configuration (NR850016's Configura Recibo): the receipt formats, each its key
''' (cve40), name (txt29), report file (txt30) and what it shows (INFORMACION), edited in a grid and
''' saved by Aceptar.
''' </summary>
Public Class NR850017
    Inherits Form

    Private ReadOnly da As New SqlDataAdapter("SELECT NUM_DOC, cve40, txt29, txt30, INFORMACION FROM dbENC23", gCONFIG.CONN_STRING_SIST)
    Private ReadOnly dtRecibos As New DataTable
    Private ReadOnly dtgRecibos As New DataGridView With {.Dock = DockStyle.Fill}
    Private WithEvents btnAceptar As New Button With {.Text = "&Aceptar", .Dock = DockStyle.Bottom}

    Public Sub New()
        Text = "NR850017"
        Size = New Size(800, 400)
        StartPosition = FormStartPosition.CenterScreen
        Controls.Add(dtgRecibos)
        Controls.Add(btnAceptar)
    End Sub

    Private Sub NR850017_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        da.Fill(dtRecibos)
        dtgRecibos.DataSource = dtRecibos
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAceptar.Click
        Try
            Dim cb As New SqlCommandBuilder(da)
            da.Update(dtRecibos)
            Close()
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        End Try
    End Sub
End Class
