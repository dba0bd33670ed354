Namespace ESPIRIT.CAPTURAS
Partial Public Class NC100010
    Inherits System.Windows.Forms.Form

    ''' <summary>The amount boxes take digits and one decimal point only (as the captures' other number boxes).</summary>
    Private Sub SetValidDataEntryEvents()
        For Each caja As TextBox In {txtSueldoDiario, txtSueldoVariable, txtSueldoIntegrado, txtSueldoInfonavit, txtSueldoMensual, txtAportacionAdicional,
                                     txtValorCredito, txtValorBimestre, txtValorPension, txtPuntuacion, txtporcentaje1, txtporcentaje2, txtporcentaje3, txtporcentaje4}
            AddHandler caja.KeyPress, AddressOf ValidaNumerosReales
        Next
    End Sub

    Private Sub ValidaNumerosReales(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        e.Handled = Not (Char.IsControl(e.KeyChar) OrElse Char.IsDigit(e.KeyChar) OrElse (e.KeyChar = "."c AndAlso Not CType(sender, TextBox).Text.Contains(".")))
    End Sub

    ''' <summary>The worker's key, names and dates are shown but not changed (a consultation, or a worker already kept).</summary>
    Private Sub DeshabilitaCampos()
        For Each campo As Control In New Control() {txtClaveTrabajador, txtPaterno, txtMaterno, txtNombre, mskFechaAlta, mskFechaIngreso}
            campo.Enabled = False
            campo.BackColor = Color.White
        Next
    End Sub

    ''' <summary>
    ''' The integrated daily salary: the daily salary by the integration factor (lblFactor) plus the
    ''' variable salary, capped at 25 times the UMA (_EsTopado); the Infonavit salary follows it.
    ''' </summary>
    Private Sub CalculaSalarioDiarioIntegrado()
        Dim integrado As Double = Math.Round(Val(txtSueldoDiario.Text.Replace(",", "")) * Val(lblFactor.Text) + Val(txtSueldoVariable.Text.Replace(",", "")), 2)
        Dim tope As Double = 25 * mPARAMETROS.UMA_Diario
        _EsTopado = tope > 0 AndAlso integrado > tope
        If _EsTopado Then integrado = tope
        txtSueldoIntegrado.Text = Format(integrado, "##,##0.00")
        txtSueldoInfonavit.Text = txtSueldoIntegrado.Text
    End Sub
End Class
End Namespace
