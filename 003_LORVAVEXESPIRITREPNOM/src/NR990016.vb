''' <summary>
''' The UUID synchronization's result (NR990015): the receipts of a query (Dtmovs), or, with none
''' given, the relation loaded to the temporary table; Aceptar applies that relation to the
''' receipts of the type (Tipo) with the screen's operation. Cerrar or Esc closes it.
''' </summary>
Public Class NR990016
    Inherits Form

    Public Tipo As String = ""
    Public Operacion As Integer
    Public Dtmovs As DataTable

    Private ReadOnly dtgMovs As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False}
    Private WithEvents btnAceptar As New Button With {.Text = "&Aceptar", .Dock = DockStyle.Bottom}
    Private ReadOnly btnCerrar As New Button With {.Text = "&Cerrar", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "NR990016"
        Size = New Size(800, 500)
        StartPosition = FormStartPosition.CenterScreen
        Controls.Add(dtgMovs)
        Controls.Add(btnAceptar)
        Controls.Add(btnCerrar)
        CancelButton = btnCerrar
    End Sub

    Private Sub NR990016_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        btnAceptar.Visible = Dtmovs Is Nothing
        dtgMovs.DataSource = If(Dtmovs, CLS_CATALOGOS.GetTmpRelacionUUID())
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAceptar.Click
        dtgMovs.DataSource = CLS_CATALOGOS.AfectaTmpRelacionUUID(Tipo, Operacion)
        btnAceptar.Enabled = False
    End Sub
End Class
