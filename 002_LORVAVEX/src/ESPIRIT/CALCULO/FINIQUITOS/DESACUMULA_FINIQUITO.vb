Namespace ESPIRIT.CALCULO.FINIQUITOS
''' <summary>
''' Takes a closed settlement's totals back out of the accumulated totals (code DESAFINIQUITOS):
''' the closed settlements are listed, and Desacumular runs on the one selected unless it is
''' already stamped (ValidaTimbradoFiniquito: it does not proceed).
''' </summary>
Public Class DESACUMULA_FINIQUITO
    Inherits System.Windows.Forms.Form

    Private ReadOnly dgDatos As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
    Private WithEvents btnDesacumular As New Button With {.Text = "Desacumular", .AutoSize = True}
    Private WithEvents btnCerrar As New Button With {.Text = "Cerrar"}

    Public Sub New()
        Text = "DESACUMULA FINIQUITOS"
        Size = New Size(800, 500)
        Dim pnl As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 32}
        pnl.Controls.AddRange({btnDesacumular, btnCerrar})
        Controls.Add(dgDatos)
        Controls.Add(pnl)
    End Sub

    Private Sub DESACUMULA_FINIQUITO_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        dgDatos.DataSource = CLS_FINIQUITO.GetFiniquitosCerrados()
    End Sub

    Private Sub btnDesacumular_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDesacumular.Click
        If dgDatos.CurrentRow Is Nothing Then Return
        Dim id As Integer = CInt(dgDatos.CurrentRow.Cells("ID").Value)
        If Not CLS_FINIQUITO.ValidaTimbradoFiniquito(id) Then
            MessageBox.Show("El finiquito está timbrado: no procede", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        CLS_FINIQUITO.DesacumulaFiniquitos(id)
        dgDatos.DataSource = CLS_FINIQUITO.GetFiniquitosCerrados()
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Close()
    End Sub
End Class
End Namespace
