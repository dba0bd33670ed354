Namespace ESPIRIT.CAPTURAS
Partial Class NC300010
    Inherits System.Windows.Forms.Form

    Friend WithEvents btnBorrarBimiestral As System.Windows.Forms.Button
    Friend WithEvents btnEditarBimestral As System.Windows.Forms.Button
    Friend WithEvents btnCancelarBimestral As System.Windows.Forms.Button
    Friend WithEvents btnAceptarBimestral As System.Windows.Forms.Button
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents txtConceptoBimestre As System.Windows.Forms.TextBox
    Friend WithEvents txtClaveBimestre As System.Windows.Forms.TextBox
    Friend WithEvents txtBimestre4 As System.Windows.Forms.TextBox
    Friend WithEvents txtBimestre3 As System.Windows.Forms.TextBox
    Friend WithEvents txtBimestre2 As System.Windows.Forms.TextBox
    Friend WithEvents txtBimestre1 As System.Windows.Forms.TextBox
    Friend WithEvents txtBimestre5 As System.Windows.Forms.TextBox
    Friend WithEvents txtBimestre6 As System.Windows.Forms.TextBox
    Friend WithEvents pnlbotonesM1 As System.Windows.Forms.Panel
    Friend WithEvents pnlbotonesM2 As System.Windows.Forms.Panel
    Friend WithEvents btnEditarMensual As System.Windows.Forms.Button
    Friend WithEvents txtAbril As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents txtSeptiembre As System.Windows.Forms.TextBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents txtMarzo As System.Windows.Forms.TextBox
    Friend WithEvents txtAgosto As System.Windows.Forms.TextBox
    Friend WithEvents txtFebrero As System.Windows.Forms.TextBox
    Friend WithEvents txtEnero As System.Windows.Forms.TextBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents txtJulio As System.Windows.Forms.TextBox
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents txtOctubre As System.Windows.Forms.TextBox
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents txtDiciembre As System.Windows.Forms.TextBox
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents txtJunio As System.Windows.Forms.TextBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents txtNoviembre As System.Windows.Forms.TextBox
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents txtMayo As System.Windows.Forms.TextBox
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents txtConceptoMensual As System.Windows.Forms.TextBox
    Friend WithEvents txtClaveMensual As System.Windows.Forms.TextBox
    Friend WithEvents btnCancelarMensual As System.Windows.Forms.Button
    Friend WithEvents btnGrabarMensual As System.Windows.Forms.Button
    Friend WithEvents btnAgregarMensual As System.Windows.Forms.Button
    Friend WithEvents btnBorrarMensual As System.Windows.Forms.Button
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox
End Class
End Namespace
