' Lists the open settlements of a company allowed by the login's profile and opens NC620010_01 as
' a modal dialog to create, edit or close one. Every path into that dialog goes through
' AbreFiniquito. It hands over the company key, loads the company's parameters into gPARAMS02
' first, and reloads the list once the dialog is closed and disposed. Switching company also
' reloads the list.
Namespace ESPIRIT.CALCULO.FINIQUITOS
''' <summary>
''' Cálculo de Finiquito (code 02): the open settlements of the company chosen. Nuevo opens the
''' settlement screen (NC620010_01) for a new one, Modificar for the settlement selected, Cierre to
''' close it; the list is read again when that screen closes.
''' </summary>
Public Class NC620010
    Inherits System.Windows.Forms.Form

    Private WithEvents cmbEmpresa As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 300}
    Private ReadOnly dgDatos As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
    Private WithEvents btnNuevo As New Button With {.Text = "Nuevo"}
    Private WithEvents btnEditar As New Button With {.Text = "Modificar"}
    Private WithEvents btnCierre As New Button With {.Text = "Cierre"}
    Private WithEvents btnCerrar As New Button With {.Text = "Cerrar"}

    Public Sub New()
        Text = "CALCULO DE FINIQUITOS"
        Size = New Size(800, 500)
        Dim pnl As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 32}
        pnl.Controls.AddRange({cmbEmpresa, btnNuevo, btnEditar, btnCierre, btnCerrar})
        Controls.Add(dgDatos)
        Controls.Add(pnl)
    End Sub

    Private Sub NC620010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' DataSource is set here before ValueMember, so the explicit CargaFiniquitos call
            ' below is the one that loads the list with the company key once ValueMember is in
            ' place.
            cmbEmpresa.DataSource = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            CargaFiniquitos()
        Catch ex As Exception
            MessageBox.Show("NC620010_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub CargaFiniquitos()
        If cmbEmpresa.SelectedValue Is Nothing Then Return
        ' While no company is selected this returns early, and the grid keeps its previous rows.
        dgDatos.DataSource = CLS_FINIQUITO.GetFiniquitosAtivosPorEmpresa(CStr(cmbEmpresa.SelectedValue), 0)
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        CargaFiniquitos()
    End Sub

    Private Sub btnNuevo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        AbreFiniquito(New NC620010_01 With {.ModoOperacion = "ALTAS", .Operacion = "T"})
    End Sub

    Private Sub btnEditar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEditar.Click, btnCierre.Click
        If dgDatos.CurrentRow Is Nothing Then Return
        ' One handler serves both Modificar and Cierre. The sender picks the mode, CIERRE or
        ' CAMBIOS, and both open the selected row's ID with Operacion "F". Nuevo uses ALTAS with
        ' "T" instead.
        AbreFiniquito(New NC620010_01(CInt(dgDatos.CurrentRow.Cells("ID").Value)) With {.ModoOperacion = If(sender Is btnCierre, "CIERRE", "CAMBIOS"), .Operacion = "F"})
    End Sub

    Private Sub AbreFiniquito(ByVal F As NC620010_01)
        F.ClaveEmpresa = CStr(cmbEmpresa.SelectedValue)
        gPARAMS02.LoadParametrosByTrabajador(String.Empty, F.ClaveEmpresa) ' the company's formulario names its receipt
        ' ShowDialog blocks until the dialog closes, so the reload below sees what it saved. A
        ' form shown modally is not disposed on close, hence the explicit Dispose.
        F.ShowDialog()
        F.Dispose()
        CargaFiniquitos()
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Close()
    End Sub
End Class
End Namespace
