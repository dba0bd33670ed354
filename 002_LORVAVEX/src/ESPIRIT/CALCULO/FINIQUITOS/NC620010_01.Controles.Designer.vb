Namespace ESPIRIT.CALCULO.FINIQUITOS
    Partial Class NC620010_01
        Inherits System.Windows.Forms.Form

        Friend WithEvents lblAnios As Label
        Friend WithEvents Label15 As Label
        Friend WithEvents picFoto As PictureBox
        Friend WithEvents tpDatos As TabPage
        Friend WithEvents tpPago As TabPage
        Friend WithEvents dgDatos As DataGrid
        Friend WithEvents btnEliminarConcepto As Button
        Friend WithEvents btnAgregarConcepto As Button
        Friend WithEvents btnCalcularFiniquito As Button
        Friend WithEvents tabControl As TabControl
        Friend WithEvents pnlConceptos As Panel
        Friend WithEvents pnlBotones1 As Panel
        Friend WithEvents btnImprimir1 As Button
        Friend WithEvents pnlBotonesConsulta As Panel
        Friend WithEvents btnCancelar2 As Button
        Friend WithEvents btnImprimir2 As Button
        Friend WithEvents Label16 As Label
        Friend WithEvents lblClaveIntegracion As Label
        Friend WithEvents lblNombreIntegracion As Label
        Friend WithEvents Label17 As Label
        Friend WithEvents Label19 As Label
        Friend WithEvents Label21 As Label
        Friend WithEvents lblDiasAguinaldo As Label
        Friend WithEvents lblDiasVacaciones As Label
        Friend WithEvents lblPorcentajePrima As Label
        Friend WithEvents btnCerrarFiniquito As Button
        Friend WithEvents btnCancelar3 As Button
        Friend WithEvents pnlBotonesCierre As Panel
        Friend WithEvents Label24 As Label
        Friend WithEvents lblTotalDias As Label
        Friend WithEvents Label25 As Label
        Friend WithEvents lblFactor As Label
        Friend WithEvents dtpFechaIngreso As DateTimePicker
        Friend WithEvents LinkLabel1 As LinkLabel
        Friend WithEvents tpMovimientos As TabPage
        Friend WithEvents tpAusentismos As TabPage
        Friend WithEvents lblClaveCompania As Label
        Friend WithEvents lblNombreCompania As Label
        Friend WithEvents Label26 As Label
        Friend WithEvents chkHistVig As CheckBox
        Friend WithEvents Panel5 As Panel
        Friend WithEvents Label27 As Label
        Friend WithEvents Label28 As Label
        Friend WithEvents Label29 As Label
        Friend WithEvents Label30 As Label
        Friend WithEvents Label31 As Label
        Friend WithEvents Label32 As Label
        Friend WithEvents Label33 As Label
        Friend WithEvents Label34 As Label
        Friend WithEvents Label35 As Label
        Friend WithEvents txtContinua As TextBox
    End Class
End Namespace
