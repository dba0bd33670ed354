' Lets the user pick a company allowed by the login's profile, then one of that company's payroll
' types, and runs the general settlement calculation for the period that
' GetPeriodoByTipoNominaByCveEmpresa returns for that pair. Choosing a company reloads the payroll
' list. The calculation is given the status label and progress bar so it can report progress while
' it runs. Any error is shown in a message box.
Namespace ESPIRIT.CALCULO.FINIQUITOS
''' <summary>
''' Cálculo general de finiquitos (code 51): the settlements of the workers of a company and payroll
''' type in the payroll type's current period, run by CLS_FINIQUITO.CalculoFiniquitoGeneral with
''' its progress shown.
''' </summary>
Public Class NC510012
    Inherits System.Windows.Forms.Form

    Private WithEvents cmbEmpresa As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 250}
    Private ReadOnly cmbNomina As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 200}
    Private WithEvents btnCalcular As New Button With {.Text = "Calcular"}
    Private ReadOnly lblEstatus As New Label With {.AutoSize = True}
    Private ReadOnly pbarCal As New ProgressBar With {.Width = 400, .Step = 1}

    Public Sub New()
        Text = "CALCULO GENERAL DE FINIQUITOS"
        Size = New Size(500, 200)
        Dim pnl As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown}
        pnl.Controls.AddRange({cmbEmpresa, cmbNomina, btnCalcular, pbarCal, lblEstatus})
        Controls.Add(pnl)
    End Sub

    Private Sub NC510012_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.DataSource = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        Catch ex As Exception
            MessageBox.Show("NC510012_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Load sets DisplayMember and ValueMember before DataSource, so SelectedValue is normally
        ' the company key string. This guard skips the event while nothing is selected or while
        ' the value is still a whole DataRowView, so the payroll lookup only runs with a key.
        If cmbEmpresa.SelectedValue Is Nothing OrElse TypeOf cmbEmpresa.SelectedValue Is DataRowView Then Return
        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login.Trim, CStr(cmbEmpresa.SelectedValue))
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
    End Sub

    Private Sub btnCalcular_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCalcular.Click
        Try
            Dim empresa As String = CStr(cmbEmpresa.SelectedValue)
            Dim nomina As String = CStr(cmbNomina.SelectedValue)
            ' The period is looked up from the chosen payroll type and company each time Calcular
            ' is pressed, so it follows the pair's current period at that moment.
            Dim periodo As LORVAVEX.ESPIRIT.REPRH.CLS_PERIODO = LORVAVEX.ESPIRIT.REPRH.CLS_PERIODO.GetPeriodoByTipoNominaByCveEmpresa(nomina, empresa)
            CLS_FINIQUITO.CalculoFiniquitoGeneral(periodo, empresa, "", nomina, lblEstatus, pbarCal, gUSUARIO.Login.Trim, empresa)
        Catch ex As Exception
            MessageBox.Show("btnCalcular_Click : " & ex.Message)
        End Try
    End Sub
End Class
End Namespace
