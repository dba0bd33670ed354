Namespace ESPIRIT.CAPTURAS
    Partial Class NC100010
        Inherits System.Windows.Forms.Form

        Friend WithEvents Label36 As System.Windows.Forms.Label
        Friend WithEvents cmbDescanso1 As System.Windows.Forms.ComboBox
        Friend WithEvents cmbDescanso2 As System.Windows.Forms.ComboBox
        Friend WithEvents Label42 As System.Windows.Forms.Label
        Friend WithEvents Label43 As System.Windows.Forms.Label
        Friend WithEvents ckbPagarPrimaDominical As System.Windows.Forms.CheckBox
        Friend WithEvents ckbPagarFestivosTrabajados As System.Windows.Forms.CheckBox
        Friend WithEvents ckbHorarioFlexible As System.Windows.Forms.CheckBox
        Friend WithEvents ckbPagarHorasExtras As System.Windows.Forms.CheckBox
        Friend WithEvents ckbRequiereChecar As System.Windows.Forms.CheckBox
        Friend WithEvents ckbPermitirChecar As System.Windows.Forms.CheckBox
        Friend WithEvents tpMovInfonavit As System.Windows.Forms.TabPage
        Friend WithEvents Label96 As System.Windows.Forms.Label
        Friend WithEvents txtLocalidad As System.Windows.Forms.TextBox
        Friend WithEvents Label97 As System.Windows.Forms.Label
        Friend WithEvents cmbBanco As System.Windows.Forms.ComboBox
        Friend WithEvents tpResguardos As System.Windows.Forms.TabPage
        Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
        Friend WithEvents Label98 As System.Windows.Forms.Label
        Friend WithEvents txtVig_tarjeta As System.Windows.Forms.TextBox
        Friend WithEvents Label99 As System.Windows.Forms.Label
        Friend WithEvents cmbInstitutos As System.Windows.Forms.ComboBox
        Friend WithEvents Label100 As System.Windows.Forms.Label
        Friend WithEvents cmbEstadoNivel As System.Windows.Forms.ComboBox
        Friend WithEvents Label101 As System.Windows.Forms.Label
        Friend WithEvents txtNumTarjeta As System.Windows.Forms.TextBox
        Friend WithEvents Label102 As System.Windows.Forms.Label
        Friend WithEvents txtCorreoElectronico As System.Windows.Forms.TextBox
        Friend WithEvents Label103 As System.Windows.Forms.Label
        Friend WithEvents FontDialog1 As System.Windows.Forms.FontDialog
        Friend WithEvents mskFechaBaja As MaskedTextBox
        Friend WithEvents Panel5 As System.Windows.Forms.Panel
        Friend WithEvents btnFile1 As System.Windows.Forms.Button
        Friend WithEvents btnFile2 As System.Windows.Forms.Button
        Friend WithEvents btnFile3 As System.Windows.Forms.Button
        Friend WithEvents btnFile4 As System.Windows.Forms.Button
        Friend WithEvents btnFile5 As System.Windows.Forms.Button
        Friend WithEvents btnFile6 As System.Windows.Forms.Button
        Friend WithEvents btnFile7 As System.Windows.Forms.Button
        Friend WithEvents btnFile8 As System.Windows.Forms.Button
        Friend WithEvents btnFile9 As System.Windows.Forms.Button
        Friend WithEvents btnFile10 As System.Windows.Forms.Button
        Friend WithEvents btnFile11 As System.Windows.Forms.Button
        Friend WithEvents btnFile12 As System.Windows.Forms.Button
        Friend WithEvents btnFile13 As System.Windows.Forms.Button
        Friend WithEvents btnFile14 As System.Windows.Forms.Button
        Friend WithEvents btnFile15 As System.Windows.Forms.Button
        Friend WithEvents btnFile16 As System.Windows.Forms.Button
        Friend WithEvents btnFile17 As System.Windows.Forms.Button
        Friend WithEvents btnFile18 As System.Windows.Forms.Button
    End Class
End Namespace
