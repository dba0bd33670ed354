''' <summary>
''' The receipts' configuration (NR850016's Configura Recibo): the report files of the receipt and
''' its copy, for workers and for pensioners, as GetRecibos reads them; Aceptar saves them
''' (ActualizaRecibos).
''' </summary>
Public Class NR850017
    Inherits Form

    Private ReadOnly txtOriginal As New TextBox, txtCopia As New TextBox, txtPenOriginal As New TextBox, txtPenCopia As New TextBox
    Private WithEvents btnAceptar As New Button With {.Text = "&Aceptar"}

    Public Sub New()
        Text = "NR850017"
        Size = New Size(600, 230)
        StartPosition = FormStartPosition.CenterScreen
        Dim tabla As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2}
        tabla.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 160))
        tabla.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        ' Each tuple pairs a caption with its box, and the two-column table fills left to right,
        ' so rows 0 to 3 hold caption and path and the button lands in column 1 of row 4.
        For Each par In {("Recibo original", txtOriginal), ("Recibo copia", txtCopia), ("Pensionados original", txtPenOriginal), ("Pensionados copia", txtPenCopia)}
            tabla.Controls.Add(New Label With {.Text = par.Item1, .AutoSize = True})
            par.Item2.Dock = DockStyle.Fill
            tabla.Controls.Add(par.Item2)
        Next
        tabla.Controls.Add(btnAceptar, 1, 4)
        Controls.Add(tabla)
    End Sub

    Private Sub NR850017_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim dt As DataTable = CLS_CATALOGOS.GetRecibos()
        ' With no configuration row the four boxes stay empty; only the first row is read.
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return
        ' A null cell becomes an empty string through ToString, so the box shows blank.
        txtOriginal.Text = dt.Rows(0)("RECIBO_ORIGINAL").ToString
        txtCopia.Text = dt.Rows(0)("RECIBO_COPIA").ToString
        txtPenOriginal.Text = dt.Rows(0)("RECIBOPEN_ORIGINAL").ToString
        txtPenCopia.Text = dt.Rows(0)("RECIBOPEN_COPIA").ToString
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAceptar.Click
        ' The four texts are sent as typed, in the order original, copy, pensioner original,
        ' pensioner copy.
        CLS_CATALOGOS.ActualizaRecibos(txtOriginal.Text, txtCopia.Text, txtPenOriginal.Text, txtPenCopia.Text)
        ' The dialog closes with Cancel even after saving.
        DialogResult = DialogResult.Cancel
        Close()
    End Sub
End Class
