Namespace ESPIRIT.CAPTURAS
Partial Public Class NC300010
    Inherits System.Windows.Forms.Form

#Region " Código generado por el Diseñador de Windows Forms "
    Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label37 = New System.Windows.Forms.Label
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox
        Me.Label39 = New System.Windows.Forms.Label
        Me.cmbOperacion = New System.Windows.Forms.ComboBox
        Me.lblAnio = New System.Windows.Forms.Label
        Me.txtAnio = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtClave = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.lblNombre = New System.Windows.Forms.Label
        Me.btnAceptar = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblFechaAlta = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.lblFechaIngreso = New System.Windows.Forms.Label
        Me.Label38 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.lblClaveCompania = New System.Windows.Forms.Label
        Me.lblDescCompania = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.lblClaveSucursal = New System.Windows.Forms.Label
        Me.lblDescSucursal = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.lblClaveDepto = New System.Windows.Forms.Label
        Me.lblDescDepto = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.lblClavePuesto = New System.Windows.Forms.Label
        Me.lblDescPuesto = New System.Windows.Forms.Label
        Me.picFoto = New System.Windows.Forms.PictureBox
        Me.picEstatusInactivo = New System.Windows.Forms.PictureBox
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.btnImprimir = New System.Windows.Forms.Button
        Me.btnExportar = New System.Windows.Forms.Button
        Me.btnSalir = New System.Windows.Forms.Button
        Me.staBar = New System.Windows.Forms.StatusBar
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.tapAcumulados = New System.Windows.Forms.TabControl
        Me.dgAnual = New System.Windows.Forms.DataGrid
        Me.lblEditarClave = New System.Windows.Forms.Label
        Me.txtEditarClave = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtEditarConcepto = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.txtEditarAnual = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.txtEditarAguinaldo = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.txtEditarPTU = New System.Windows.Forms.TextBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.txtEditarFiniquito = New System.Windows.Forms.TextBox
        Me.pnlBotones1 = New System.Windows.Forms.Panel
        Me.btnEditarAnual = New System.Windows.Forms.Button
        Me.btnAgregar = New System.Windows.Forms.Button
        Me.btnBorrarAnual = New System.Windows.Forms.Button
        Me.pnlBotones2 = New System.Windows.Forms.Panel
        Me.btnGrabar = New System.Windows.Forms.Button
        Me.btnCancelar = New System.Windows.Forms.Button
        Me.dgBimestral = New System.Windows.Forms.DataGrid
        Me.Label15 = New System.Windows.Forms.Label
        Me.txtClaveBimestre = New System.Windows.Forms.TextBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.txtConceptoBimestre = New System.Windows.Forms.TextBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.txtBimestre1 = New System.Windows.Forms.TextBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.txtBimestre2 = New System.Windows.Forms.TextBox
        Me.Label19 = New System.Windows.Forms.Label
        Me.txtBimestre3 = New System.Windows.Forms.TextBox
        Me.Label20 = New System.Windows.Forms.Label
        Me.txtBimestre4 = New System.Windows.Forms.TextBox
        Me.Label21 = New System.Windows.Forms.Label
        Me.txtBimestre5 = New System.Windows.Forms.TextBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.txtBimestre6 = New System.Windows.Forms.TextBox
        Me.pnlbotonesB1 = New System.Windows.Forms.Panel
        Me.btnEditarBimestral = New System.Windows.Forms.Button
        Me.btnAgregarBimestral = New System.Windows.Forms.Button
        Me.btnBorrarBimiestral = New System.Windows.Forms.Button
        Me.pnlbotonesB2 = New System.Windows.Forms.Panel
        Me.btnAceptarBimestral = New System.Windows.Forms.Button
        Me.btnCancelarBimestral = New System.Windows.Forms.Button
        Me.dgMensual = New System.Windows.Forms.DataGrid
        Me.Label23 = New System.Windows.Forms.Label
        Me.txtClaveMensual = New System.Windows.Forms.TextBox
        Me.Label24 = New System.Windows.Forms.Label
        Me.txtConceptoMensual = New System.Windows.Forms.TextBox
        Me.Label25 = New System.Windows.Forms.Label
        Me.txtEnero = New System.Windows.Forms.TextBox
        Me.Label26 = New System.Windows.Forms.Label
        Me.txtFebrero = New System.Windows.Forms.TextBox
        Me.Label27 = New System.Windows.Forms.Label
        Me.txtMarzo = New System.Windows.Forms.TextBox
        Me.Label28 = New System.Windows.Forms.Label
        Me.txtAbril = New System.Windows.Forms.TextBox
        Me.Label29 = New System.Windows.Forms.Label
        Me.txtMayo = New System.Windows.Forms.TextBox
        Me.Label30 = New System.Windows.Forms.Label
        Me.txtJunio = New System.Windows.Forms.TextBox
        Me.Label31 = New System.Windows.Forms.Label
        Me.txtJulio = New System.Windows.Forms.TextBox
        Me.Label32 = New System.Windows.Forms.Label
        Me.txtAgosto = New System.Windows.Forms.TextBox
        Me.Label33 = New System.Windows.Forms.Label
        Me.txtSeptiembre = New System.Windows.Forms.TextBox
        Me.Label34 = New System.Windows.Forms.Label
        Me.txtOctubre = New System.Windows.Forms.TextBox
        Me.Label35 = New System.Windows.Forms.Label
        Me.txtNoviembre = New System.Windows.Forms.TextBox
        Me.Label36 = New System.Windows.Forms.Label
        Me.txtDiciembre = New System.Windows.Forms.TextBox
        Me.pnlbotonesM1 = New System.Windows.Forms.Panel
        Me.btnEditarMensual = New System.Windows.Forms.Button
        Me.btnAgregarMensual = New System.Windows.Forms.Button
        Me.btnBorrarMensual = New System.Windows.Forms.Button
        Me.pnlbotonesM2 = New System.Windows.Forms.Panel
        Me.btnGrabarMensual = New System.Windows.Forms.Button
        Me.btnCancelarMensual = New System.Windows.Forms.Button
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle
        Me.DataGridTableStyle2 = New System.Windows.Forms.DataGridTableStyle
        Me.DataGridTableStyle3 = New System.Windows.Forms.DataGridTableStyle
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel
        Me.tpAnual = New System.Windows.Forms.TabPage
        Me.tpBimestral = New System.Windows.Forms.TabPage
        Me.tpMensual = New System.Windows.Forms.TabPage
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Size = New System.Drawing.Size(900, 150)
        Me.Panel1.Name = "Panel1"
        Me.Label1.Location = New System.Drawing.Point(8, 6)
        Me.Label1.Size = New System.Drawing.Size(880, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Acumulados del trabajador"
        Me.Label1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Label37.Location = New System.Drawing.Point(8, 32)
        Me.Label37.Size = New System.Drawing.Size(70, 20)
        Me.Label37.Name = "Label37"
        Me.Label37.Text = "Empresa"
        Me.cmbEmpresa.Location = New System.Drawing.Point(80, 30)
        Me.cmbEmpresa.Size = New System.Drawing.Size(300, 21)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.Label39.Location = New System.Drawing.Point(390, 32)
        Me.Label39.Size = New System.Drawing.Size(70, 20)
        Me.Label39.Name = "Label39"
        Me.Label39.Text = "Operación"
        Me.cmbOperacion.Location = New System.Drawing.Point(460, 30)
        Me.cmbOperacion.Size = New System.Drawing.Size(140, 21)
        Me.cmbOperacion.Name = "cmbOperacion"
        Me.cmbOperacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOperacion.Items.AddRange(New Object() {"NOMINA", "ASIMILADOS"})
        Me.lblAnio.Location = New System.Drawing.Point(610, 32)
        Me.lblAnio.Size = New System.Drawing.Size(40, 20)
        Me.lblAnio.Name = "lblAnio"
        Me.lblAnio.Text = "Año"
        Me.txtAnio.Location = New System.Drawing.Point(650, 30)
        Me.txtAnio.Size = New System.Drawing.Size(60, 20)
        Me.txtAnio.Name = "txtAnio"
        Me.Label2.Location = New System.Drawing.Point(8, 58)
        Me.Label2.Size = New System.Drawing.Size(70, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Trabajador"
        Me.txtClave.Location = New System.Drawing.Point(80, 56)
        Me.txtClave.Size = New System.Drawing.Size(80, 20)
        Me.txtClave.Name = "txtClave"
        Me.Label5.Location = New System.Drawing.Point(165, 58)
        Me.Label5.Size = New System.Drawing.Size(55, 20)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Nombre"
        Me.lblNombre.Location = New System.Drawing.Point(220, 58)
        Me.lblNombre.Size = New System.Drawing.Size(265, 20)
        Me.lblNombre.Name = "lblNombre"
        Me.lblNombre.Text = ""
        Me.btnAceptar.Location = New System.Drawing.Point(490, 54)
        Me.btnAceptar.Size = New System.Drawing.Size(80, 24)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Text = "Aceptar"
        Me.Label3.Location = New System.Drawing.Point(8, 82)
        Me.Label3.Size = New System.Drawing.Size(70, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Alta"
        Me.lblFechaAlta.Location = New System.Drawing.Point(80, 82)
        Me.lblFechaAlta.Size = New System.Drawing.Size(90, 20)
        Me.lblFechaAlta.Name = "lblFechaAlta"
        Me.lblFechaAlta.Text = ""
        Me.Label4.Location = New System.Drawing.Point(175, 82)
        Me.Label4.Size = New System.Drawing.Size(60, 20)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "Ingreso"
        Me.lblFechaIngreso.Location = New System.Drawing.Point(235, 82)
        Me.lblFechaIngreso.Size = New System.Drawing.Size(90, 20)
        Me.lblFechaIngreso.Name = "lblFechaIngreso"
        Me.lblFechaIngreso.Text = ""
        Me.Label38.Location = New System.Drawing.Point(330, 82)
        Me.Label38.Size = New System.Drawing.Size(240, 20)
        Me.Label38.Name = "Label38"
        Me.Label38.Text = "Existen diferencias en los acumulados"
        Me.Label6.Location = New System.Drawing.Point(8, 104)
        Me.Label6.Size = New System.Drawing.Size(70, 18)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "Compañía"
        Me.lblClaveCompania.Location = New System.Drawing.Point(80, 104)
        Me.lblClaveCompania.Size = New System.Drawing.Size(40, 18)
        Me.lblClaveCompania.Name = "lblClaveCompania"
        Me.lblClaveCompania.Text = ""
        Me.lblDescCompania.Location = New System.Drawing.Point(120, 104)
        Me.lblDescCompania.Size = New System.Drawing.Size(200, 18)
        Me.lblDescCompania.Name = "lblDescCompania"
        Me.lblDescCompania.Text = ""
        Me.Label7.Location = New System.Drawing.Point(330, 104)
        Me.Label7.Size = New System.Drawing.Size(70, 18)
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "Sucursal"
        Me.lblClaveSucursal.Location = New System.Drawing.Point(400, 104)
        Me.lblClaveSucursal.Size = New System.Drawing.Size(40, 18)
        Me.lblClaveSucursal.Name = "lblClaveSucursal"
        Me.lblClaveSucursal.Text = ""
        Me.lblDescSucursal.Location = New System.Drawing.Point(440, 104)
        Me.lblDescSucursal.Size = New System.Drawing.Size(200, 18)
        Me.lblDescSucursal.Name = "lblDescSucursal"
        Me.lblDescSucursal.Text = ""
        Me.Label8.Location = New System.Drawing.Point(8, 124)
        Me.Label8.Size = New System.Drawing.Size(70, 18)
        Me.Label8.Name = "Label8"
        Me.Label8.Text = "Depto."
        Me.lblClaveDepto.Location = New System.Drawing.Point(80, 124)
        Me.lblClaveDepto.Size = New System.Drawing.Size(40, 18)
        Me.lblClaveDepto.Name = "lblClaveDepto"
        Me.lblClaveDepto.Text = ""
        Me.lblDescDepto.Location = New System.Drawing.Point(120, 124)
        Me.lblDescDepto.Size = New System.Drawing.Size(200, 18)
        Me.lblDescDepto.Name = "lblDescDepto"
        Me.lblDescDepto.Text = ""
        Me.Label9.Location = New System.Drawing.Point(330, 124)
        Me.Label9.Size = New System.Drawing.Size(70, 18)
        Me.Label9.Name = "Label9"
        Me.Label9.Text = "Puesto"
        Me.lblClavePuesto.Location = New System.Drawing.Point(400, 124)
        Me.lblClavePuesto.Size = New System.Drawing.Size(40, 18)
        Me.lblClavePuesto.Name = "lblClavePuesto"
        Me.lblClavePuesto.Text = ""
        Me.lblDescPuesto.Location = New System.Drawing.Point(440, 124)
        Me.lblDescPuesto.Size = New System.Drawing.Size(200, 18)
        Me.lblDescPuesto.Name = "lblDescPuesto"
        Me.lblDescPuesto.Text = ""
        Me.picFoto.Location = New System.Drawing.Point(760, 30)
        Me.picFoto.Size = New System.Drawing.Size(110, 112)
        Me.picFoto.Name = "picFoto"
        Me.picFoto.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picEstatusInactivo.Location = New System.Drawing.Point(720, 56)
        Me.picEstatusInactivo.Size = New System.Drawing.Size(32, 32)
        Me.picEstatusInactivo.Name = "picEstatusInactivo"
        Me.picEstatusInactivo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel4.Size = New System.Drawing.Size(900, 36)
        Me.Panel4.Name = "Panel4"
        Me.btnImprimir.Location = New System.Drawing.Point(8, 6)
        Me.btnImprimir.Size = New System.Drawing.Size(90, 24)
        Me.btnImprimir.Name = "btnImprimir"
        Me.btnImprimir.Text = "Imprimir"
        Me.btnExportar.Location = New System.Drawing.Point(104, 6)
        Me.btnExportar.Size = New System.Drawing.Size(90, 24)
        Me.btnExportar.Name = "btnExportar"
        Me.btnExportar.Text = "Exportar"
        Me.btnSalir.Location = New System.Drawing.Point(800, 6)
        Me.btnSalir.Size = New System.Drawing.Size(90, 24)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Text = "Salir"
        Me.staBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.staBar.Size = New System.Drawing.Size(900, 22)
        Me.staBar.Name = "staBar"
        Me.staBar.ShowPanels = True
        Me.sbpEsc.Name = "sbpEsc"
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpMensaje.Name = "sbpMensaje"
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Text = "Esc = Salir"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Size = New System.Drawing.Size(900, 422)
        Me.Panel2.Name = "Panel2"
        Me.tapAcumulados.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tapAcumulados.Size = New System.Drawing.Size(900, 422)
        Me.tapAcumulados.Name = "tapAcumulados"
        Me.tpAnual.Name = "tpAnual"
        Me.tpAnual.Text = "Anual"
        Me.tapAcumulados.TabPages.Add(Me.tpAnual)
        Me.tpBimestral.Name = "tpBimestral"
        Me.tpBimestral.Text = "Bimestral"
        Me.tapAcumulados.TabPages.Add(Me.tpBimestral)
        Me.tpMensual.Name = "tpMensual"
        Me.tpMensual.Text = "Mensual"
        Me.tapAcumulados.TabPages.Add(Me.tpMensual)
        Me.dgAnual.Location = New System.Drawing.Point(4, 4)
        Me.dgAnual.Size = New System.Drawing.Size(880, 352)
        Me.dgAnual.Name = "dgAnual"
        Me.DataGridTableStyle1.DataGrid = Me.dgAnual
        Me.DataGridTableStyle1.MappingName = ""
        Me.dgAnual.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle1})
        Me.dgAnual.CaptionVisible = False
        Me.dgAnual.ReadOnly = True
        Me.lblEditarClave.Location = New System.Drawing.Point(4, 292)
        Me.lblEditarClave.Size = New System.Drawing.Size(130, 18)
        Me.lblEditarClave.Name = "lblEditarClave"
        Me.lblEditarClave.Text = "Clave"
        Me.txtEditarClave.Location = New System.Drawing.Point(4, 310)
        Me.txtEditarClave.Size = New System.Drawing.Size(130, 20)
        Me.txtEditarClave.Name = "txtEditarClave"
        Me.Label10.Location = New System.Drawing.Point(144, 292)
        Me.Label10.Size = New System.Drawing.Size(130, 18)
        Me.Label10.Name = "Label10"
        Me.Label10.Text = "Concepto"
        Me.txtEditarConcepto.Location = New System.Drawing.Point(144, 310)
        Me.txtEditarConcepto.Size = New System.Drawing.Size(130, 20)
        Me.txtEditarConcepto.Name = "txtEditarConcepto"
        Me.Label11.Location = New System.Drawing.Point(284, 292)
        Me.Label11.Size = New System.Drawing.Size(130, 18)
        Me.Label11.Name = "Label11"
        Me.Label11.Text = "Anual"
        Me.txtEditarAnual.Location = New System.Drawing.Point(284, 310)
        Me.txtEditarAnual.Size = New System.Drawing.Size(130, 20)
        Me.txtEditarAnual.Name = "txtEditarAnual"
        Me.Label12.Location = New System.Drawing.Point(424, 292)
        Me.Label12.Size = New System.Drawing.Size(130, 18)
        Me.Label12.Name = "Label12"
        Me.Label12.Text = "Aguinaldo"
        Me.txtEditarAguinaldo.Location = New System.Drawing.Point(424, 310)
        Me.txtEditarAguinaldo.Size = New System.Drawing.Size(130, 20)
        Me.txtEditarAguinaldo.Name = "txtEditarAguinaldo"
        Me.Label13.Location = New System.Drawing.Point(564, 292)
        Me.Label13.Size = New System.Drawing.Size(130, 18)
        Me.Label13.Name = "Label13"
        Me.Label13.Text = "PTU"
        Me.txtEditarPTU.Location = New System.Drawing.Point(564, 310)
        Me.txtEditarPTU.Size = New System.Drawing.Size(130, 20)
        Me.txtEditarPTU.Name = "txtEditarPTU"
        Me.Label14.Location = New System.Drawing.Point(704, 292)
        Me.Label14.Size = New System.Drawing.Size(130, 18)
        Me.Label14.Name = "Label14"
        Me.Label14.Text = "Finiquito"
        Me.txtEditarFiniquito.Location = New System.Drawing.Point(704, 310)
        Me.txtEditarFiniquito.Size = New System.Drawing.Size(130, 20)
        Me.txtEditarFiniquito.Name = "txtEditarFiniquito"
        Me.pnlBotones1.Location = New System.Drawing.Point(4, 358)
        Me.pnlBotones1.Size = New System.Drawing.Size(300, 32)
        Me.pnlBotones1.Name = "pnlBotones1"
        Me.btnEditarAnual.Location = New System.Drawing.Point(0, 4)
        Me.btnEditarAnual.Size = New System.Drawing.Size(90, 24)
        Me.btnEditarAnual.Name = "btnEditarAnual"
        Me.btnEditarAnual.Text = "Editar"
        Me.btnAgregar.Location = New System.Drawing.Point(96, 4)
        Me.btnAgregar.Size = New System.Drawing.Size(90, 24)
        Me.btnAgregar.Name = "btnAgregar"
        Me.btnAgregar.Text = "Agregar"
        Me.btnBorrarAnual.Location = New System.Drawing.Point(192, 4)
        Me.btnBorrarAnual.Size = New System.Drawing.Size(90, 24)
        Me.btnBorrarAnual.Name = "btnBorrarAnual"
        Me.btnBorrarAnual.Text = "Borrar"
        Me.pnlBotones2.Location = New System.Drawing.Point(4, 358)
        Me.pnlBotones2.Size = New System.Drawing.Size(300, 32)
        Me.pnlBotones2.Name = "pnlBotones2"
        Me.btnGrabar.Location = New System.Drawing.Point(0, 4)
        Me.btnGrabar.Size = New System.Drawing.Size(90, 24)
        Me.btnGrabar.Name = "btnGrabar"
        Me.btnGrabar.Text = "Grabar"
        Me.btnCancelar.Location = New System.Drawing.Point(96, 4)
        Me.btnCancelar.Size = New System.Drawing.Size(90, 24)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Text = "Cancelar"
        Me.dgBimestral.Location = New System.Drawing.Point(4, 4)
        Me.dgBimestral.Size = New System.Drawing.Size(880, 352)
        Me.dgBimestral.Name = "dgBimestral"
        Me.DataGridTableStyle2.DataGrid = Me.dgBimestral
        Me.DataGridTableStyle2.MappingName = ""
        Me.dgBimestral.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle2})
        Me.dgBimestral.CaptionVisible = False
        Me.dgBimestral.ReadOnly = True
        Me.Label15.Location = New System.Drawing.Point(4, 292)
        Me.Label15.Size = New System.Drawing.Size(100, 18)
        Me.Label15.Name = "Label15"
        Me.Label15.Text = "Clave"
        Me.txtClaveBimestre.Location = New System.Drawing.Point(4, 310)
        Me.txtClaveBimestre.Size = New System.Drawing.Size(100, 20)
        Me.txtClaveBimestre.Name = "txtClaveBimestre"
        Me.Label16.Location = New System.Drawing.Point(112, 292)
        Me.Label16.Size = New System.Drawing.Size(100, 18)
        Me.Label16.Name = "Label16"
        Me.Label16.Text = "Concepto"
        Me.txtConceptoBimestre.Location = New System.Drawing.Point(112, 310)
        Me.txtConceptoBimestre.Size = New System.Drawing.Size(100, 20)
        Me.txtConceptoBimestre.Name = "txtConceptoBimestre"
        Me.Label17.Location = New System.Drawing.Point(220, 292)
        Me.Label17.Size = New System.Drawing.Size(100, 18)
        Me.Label17.Name = "Label17"
        Me.Label17.Text = "Bimestre 1"
        Me.txtBimestre1.Location = New System.Drawing.Point(220, 310)
        Me.txtBimestre1.Size = New System.Drawing.Size(100, 20)
        Me.txtBimestre1.Name = "txtBimestre1"
        Me.Label18.Location = New System.Drawing.Point(328, 292)
        Me.Label18.Size = New System.Drawing.Size(100, 18)
        Me.Label18.Name = "Label18"
        Me.Label18.Text = "Bimestre 2"
        Me.txtBimestre2.Location = New System.Drawing.Point(328, 310)
        Me.txtBimestre2.Size = New System.Drawing.Size(100, 20)
        Me.txtBimestre2.Name = "txtBimestre2"
        Me.Label19.Location = New System.Drawing.Point(436, 292)
        Me.Label19.Size = New System.Drawing.Size(100, 18)
        Me.Label19.Name = "Label19"
        Me.Label19.Text = "Bimestre 3"
        Me.txtBimestre3.Location = New System.Drawing.Point(436, 310)
        Me.txtBimestre3.Size = New System.Drawing.Size(100, 20)
        Me.txtBimestre3.Name = "txtBimestre3"
        Me.Label20.Location = New System.Drawing.Point(544, 292)
        Me.Label20.Size = New System.Drawing.Size(100, 18)
        Me.Label20.Name = "Label20"
        Me.Label20.Text = "Bimestre 4"
        Me.txtBimestre4.Location = New System.Drawing.Point(544, 310)
        Me.txtBimestre4.Size = New System.Drawing.Size(100, 20)
        Me.txtBimestre4.Name = "txtBimestre4"
        Me.Label21.Location = New System.Drawing.Point(652, 292)
        Me.Label21.Size = New System.Drawing.Size(100, 18)
        Me.Label21.Name = "Label21"
        Me.Label21.Text = "Bimestre 5"
        Me.txtBimestre5.Location = New System.Drawing.Point(652, 310)
        Me.txtBimestre5.Size = New System.Drawing.Size(100, 20)
        Me.txtBimestre5.Name = "txtBimestre5"
        Me.Label22.Location = New System.Drawing.Point(760, 292)
        Me.Label22.Size = New System.Drawing.Size(100, 18)
        Me.Label22.Name = "Label22"
        Me.Label22.Text = "Bimestre 6"
        Me.txtBimestre6.Location = New System.Drawing.Point(760, 310)
        Me.txtBimestre6.Size = New System.Drawing.Size(100, 20)
        Me.txtBimestre6.Name = "txtBimestre6"
        Me.pnlbotonesB1.Location = New System.Drawing.Point(4, 358)
        Me.pnlbotonesB1.Size = New System.Drawing.Size(300, 32)
        Me.pnlbotonesB1.Name = "pnlbotonesB1"
        Me.btnEditarBimestral.Location = New System.Drawing.Point(0, 4)
        Me.btnEditarBimestral.Size = New System.Drawing.Size(90, 24)
        Me.btnEditarBimestral.Name = "btnEditarBimestral"
        Me.btnEditarBimestral.Text = "Editar"
        Me.btnAgregarBimestral.Location = New System.Drawing.Point(96, 4)
        Me.btnAgregarBimestral.Size = New System.Drawing.Size(90, 24)
        Me.btnAgregarBimestral.Name = "btnAgregarBimestral"
        Me.btnAgregarBimestral.Text = "Agregar"
        Me.btnBorrarBimiestral.Location = New System.Drawing.Point(192, 4)
        Me.btnBorrarBimiestral.Size = New System.Drawing.Size(90, 24)
        Me.btnBorrarBimiestral.Name = "btnBorrarBimiestral"
        Me.btnBorrarBimiestral.Text = "Borrar"
        Me.pnlbotonesB2.Location = New System.Drawing.Point(4, 358)
        Me.pnlbotonesB2.Size = New System.Drawing.Size(300, 32)
        Me.pnlbotonesB2.Name = "pnlbotonesB2"
        Me.btnAceptarBimestral.Location = New System.Drawing.Point(0, 4)
        Me.btnAceptarBimestral.Size = New System.Drawing.Size(90, 24)
        Me.btnAceptarBimestral.Name = "btnAceptarBimestral"
        Me.btnAceptarBimestral.Text = "Grabar"
        Me.btnCancelarBimestral.Location = New System.Drawing.Point(96, 4)
        Me.btnCancelarBimestral.Size = New System.Drawing.Size(90, 24)
        Me.btnCancelarBimestral.Name = "btnCancelarBimestral"
        Me.btnCancelarBimestral.Text = "Cancelar"
        Me.dgMensual.Location = New System.Drawing.Point(4, 4)
        Me.dgMensual.Size = New System.Drawing.Size(880, 352)
        Me.dgMensual.Name = "dgMensual"
        Me.DataGridTableStyle3.DataGrid = Me.dgMensual
        Me.DataGridTableStyle3.MappingName = ""
        Me.dgMensual.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle3})
        Me.dgMensual.CaptionVisible = False
        Me.dgMensual.ReadOnly = True
        Me.Label23.Location = New System.Drawing.Point(4, 268)
        Me.Label23.Size = New System.Drawing.Size(118, 18)
        Me.Label23.Name = "Label23"
        Me.Label23.Text = "Clave"
        Me.txtClaveMensual.Location = New System.Drawing.Point(4, 286)
        Me.txtClaveMensual.Size = New System.Drawing.Size(118, 20)
        Me.txtClaveMensual.Name = "txtClaveMensual"
        Me.Label24.Location = New System.Drawing.Point(128, 268)
        Me.Label24.Size = New System.Drawing.Size(118, 18)
        Me.Label24.Name = "Label24"
        Me.Label24.Text = "Concepto"
        Me.txtConceptoMensual.Location = New System.Drawing.Point(128, 286)
        Me.txtConceptoMensual.Size = New System.Drawing.Size(118, 20)
        Me.txtConceptoMensual.Name = "txtConceptoMensual"
        Me.Label25.Location = New System.Drawing.Point(252, 268)
        Me.Label25.Size = New System.Drawing.Size(118, 18)
        Me.Label25.Name = "Label25"
        Me.Label25.Text = "Enero"
        Me.txtEnero.Location = New System.Drawing.Point(252, 286)
        Me.txtEnero.Size = New System.Drawing.Size(118, 20)
        Me.txtEnero.Name = "txtEnero"
        Me.Label26.Location = New System.Drawing.Point(376, 268)
        Me.Label26.Size = New System.Drawing.Size(118, 18)
        Me.Label26.Name = "Label26"
        Me.Label26.Text = "Febrero"
        Me.txtFebrero.Location = New System.Drawing.Point(376, 286)
        Me.txtFebrero.Size = New System.Drawing.Size(118, 20)
        Me.txtFebrero.Name = "txtFebrero"
        Me.Label27.Location = New System.Drawing.Point(500, 268)
        Me.Label27.Size = New System.Drawing.Size(118, 18)
        Me.Label27.Name = "Label27"
        Me.Label27.Text = "Marzo"
        Me.txtMarzo.Location = New System.Drawing.Point(500, 286)
        Me.txtMarzo.Size = New System.Drawing.Size(118, 20)
        Me.txtMarzo.Name = "txtMarzo"
        Me.Label28.Location = New System.Drawing.Point(624, 268)
        Me.Label28.Size = New System.Drawing.Size(118, 18)
        Me.Label28.Name = "Label28"
        Me.Label28.Text = "Abril"
        Me.txtAbril.Location = New System.Drawing.Point(624, 286)
        Me.txtAbril.Size = New System.Drawing.Size(118, 20)
        Me.txtAbril.Name = "txtAbril"
        Me.Label29.Location = New System.Drawing.Point(748, 268)
        Me.Label29.Size = New System.Drawing.Size(118, 18)
        Me.Label29.Name = "Label29"
        Me.Label29.Text = "Mayo"
        Me.txtMayo.Location = New System.Drawing.Point(748, 286)
        Me.txtMayo.Size = New System.Drawing.Size(118, 20)
        Me.txtMayo.Name = "txtMayo"
        Me.Label30.Location = New System.Drawing.Point(4, 310)
        Me.Label30.Size = New System.Drawing.Size(118, 18)
        Me.Label30.Name = "Label30"
        Me.Label30.Text = "Junio"
        Me.txtJunio.Location = New System.Drawing.Point(4, 328)
        Me.txtJunio.Size = New System.Drawing.Size(118, 20)
        Me.txtJunio.Name = "txtJunio"
        Me.Label31.Location = New System.Drawing.Point(128, 310)
        Me.Label31.Size = New System.Drawing.Size(118, 18)
        Me.Label31.Name = "Label31"
        Me.Label31.Text = "Julio"
        Me.txtJulio.Location = New System.Drawing.Point(128, 328)
        Me.txtJulio.Size = New System.Drawing.Size(118, 20)
        Me.txtJulio.Name = "txtJulio"
        Me.Label32.Location = New System.Drawing.Point(252, 310)
        Me.Label32.Size = New System.Drawing.Size(118, 18)
        Me.Label32.Name = "Label32"
        Me.Label32.Text = "Agosto"
        Me.txtAgosto.Location = New System.Drawing.Point(252, 328)
        Me.txtAgosto.Size = New System.Drawing.Size(118, 20)
        Me.txtAgosto.Name = "txtAgosto"
        Me.Label33.Location = New System.Drawing.Point(376, 310)
        Me.Label33.Size = New System.Drawing.Size(118, 18)
        Me.Label33.Name = "Label33"
        Me.Label33.Text = "Septiembre"
        Me.txtSeptiembre.Location = New System.Drawing.Point(376, 328)
        Me.txtSeptiembre.Size = New System.Drawing.Size(118, 20)
        Me.txtSeptiembre.Name = "txtSeptiembre"
        Me.Label34.Location = New System.Drawing.Point(500, 310)
        Me.Label34.Size = New System.Drawing.Size(118, 18)
        Me.Label34.Name = "Label34"
        Me.Label34.Text = "Octubre"
        Me.txtOctubre.Location = New System.Drawing.Point(500, 328)
        Me.txtOctubre.Size = New System.Drawing.Size(118, 20)
        Me.txtOctubre.Name = "txtOctubre"
        Me.Label35.Location = New System.Drawing.Point(624, 310)
        Me.Label35.Size = New System.Drawing.Size(118, 18)
        Me.Label35.Name = "Label35"
        Me.Label35.Text = "Noviembre"
        Me.txtNoviembre.Location = New System.Drawing.Point(624, 328)
        Me.txtNoviembre.Size = New System.Drawing.Size(118, 20)
        Me.txtNoviembre.Name = "txtNoviembre"
        Me.Label36.Location = New System.Drawing.Point(748, 310)
        Me.Label36.Size = New System.Drawing.Size(118, 18)
        Me.Label36.Name = "Label36"
        Me.Label36.Text = "Diciembre"
        Me.txtDiciembre.Location = New System.Drawing.Point(748, 328)
        Me.txtDiciembre.Size = New System.Drawing.Size(118, 20)
        Me.txtDiciembre.Name = "txtDiciembre"
        Me.pnlbotonesM1.Location = New System.Drawing.Point(4, 358)
        Me.pnlbotonesM1.Size = New System.Drawing.Size(300, 32)
        Me.pnlbotonesM1.Name = "pnlbotonesM1"
        Me.btnEditarMensual.Location = New System.Drawing.Point(0, 4)
        Me.btnEditarMensual.Size = New System.Drawing.Size(90, 24)
        Me.btnEditarMensual.Name = "btnEditarMensual"
        Me.btnEditarMensual.Text = "Editar"
        Me.btnAgregarMensual.Location = New System.Drawing.Point(96, 4)
        Me.btnAgregarMensual.Size = New System.Drawing.Size(90, 24)
        Me.btnAgregarMensual.Name = "btnAgregarMensual"
        Me.btnAgregarMensual.Text = "Agregar"
        Me.btnBorrarMensual.Location = New System.Drawing.Point(192, 4)
        Me.btnBorrarMensual.Size = New System.Drawing.Size(90, 24)
        Me.btnBorrarMensual.Name = "btnBorrarMensual"
        Me.btnBorrarMensual.Text = "Borrar"
        Me.pnlbotonesM2.Location = New System.Drawing.Point(4, 358)
        Me.pnlbotonesM2.Size = New System.Drawing.Size(300, 32)
        Me.pnlbotonesM2.Name = "pnlbotonesM2"
        Me.btnGrabarMensual.Location = New System.Drawing.Point(0, 4)
        Me.btnGrabarMensual.Size = New System.Drawing.Size(90, 24)
        Me.btnGrabarMensual.Name = "btnGrabarMensual"
        Me.btnGrabarMensual.Text = "Grabar"
        Me.btnCancelarMensual.Location = New System.Drawing.Point(96, 4)
        Me.btnCancelarMensual.Size = New System.Drawing.Size(90, 24)
        Me.btnCancelarMensual.Name = "btnCancelarMensual"
        Me.btnCancelarMensual.Text = "Cancelar"
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Label37)
        Me.Panel1.Controls.Add(Me.cmbEmpresa)
        Me.Panel1.Controls.Add(Me.Label39)
        Me.Panel1.Controls.Add(Me.cmbOperacion)
        Me.Panel1.Controls.Add(Me.lblAnio)
        Me.Panel1.Controls.Add(Me.txtAnio)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.txtClave)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.lblNombre)
        Me.Panel1.Controls.Add(Me.btnAceptar)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.lblFechaAlta)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.lblFechaIngreso)
        Me.Panel1.Controls.Add(Me.Label38)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.lblClaveCompania)
        Me.Panel1.Controls.Add(Me.lblDescCompania)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.lblClaveSucursal)
        Me.Panel1.Controls.Add(Me.lblDescSucursal)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.lblClaveDepto)
        Me.Panel1.Controls.Add(Me.lblDescDepto)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.lblClavePuesto)
        Me.Panel1.Controls.Add(Me.lblDescPuesto)
        Me.Panel1.Controls.Add(Me.picFoto)
        Me.Panel1.Controls.Add(Me.picEstatusInactivo)
        Me.Panel4.Controls.Add(Me.btnImprimir)
        Me.Panel4.Controls.Add(Me.btnExportar)
        Me.Panel4.Controls.Add(Me.btnSalir)
        Me.Panel2.Controls.Add(Me.tapAcumulados)
        Me.tpAnual.Controls.Add(Me.dgAnual)
        Me.tpAnual.Controls.Add(Me.lblEditarClave)
        Me.tpAnual.Controls.Add(Me.txtEditarClave)
        Me.tpAnual.Controls.Add(Me.Label10)
        Me.tpAnual.Controls.Add(Me.txtEditarConcepto)
        Me.tpAnual.Controls.Add(Me.Label11)
        Me.tpAnual.Controls.Add(Me.txtEditarAnual)
        Me.tpAnual.Controls.Add(Me.Label12)
        Me.tpAnual.Controls.Add(Me.txtEditarAguinaldo)
        Me.tpAnual.Controls.Add(Me.Label13)
        Me.tpAnual.Controls.Add(Me.txtEditarPTU)
        Me.tpAnual.Controls.Add(Me.Label14)
        Me.tpAnual.Controls.Add(Me.txtEditarFiniquito)
        Me.tpAnual.Controls.Add(Me.pnlBotones1)
        Me.pnlBotones1.Controls.Add(Me.btnEditarAnual)
        Me.pnlBotones1.Controls.Add(Me.btnAgregar)
        Me.pnlBotones1.Controls.Add(Me.btnBorrarAnual)
        Me.tpAnual.Controls.Add(Me.pnlBotones2)
        Me.pnlBotones2.Controls.Add(Me.btnGrabar)
        Me.pnlBotones2.Controls.Add(Me.btnCancelar)
        Me.tpBimestral.Controls.Add(Me.dgBimestral)
        Me.tpBimestral.Controls.Add(Me.Label15)
        Me.tpBimestral.Controls.Add(Me.txtClaveBimestre)
        Me.tpBimestral.Controls.Add(Me.Label16)
        Me.tpBimestral.Controls.Add(Me.txtConceptoBimestre)
        Me.tpBimestral.Controls.Add(Me.Label17)
        Me.tpBimestral.Controls.Add(Me.txtBimestre1)
        Me.tpBimestral.Controls.Add(Me.Label18)
        Me.tpBimestral.Controls.Add(Me.txtBimestre2)
        Me.tpBimestral.Controls.Add(Me.Label19)
        Me.tpBimestral.Controls.Add(Me.txtBimestre3)
        Me.tpBimestral.Controls.Add(Me.Label20)
        Me.tpBimestral.Controls.Add(Me.txtBimestre4)
        Me.tpBimestral.Controls.Add(Me.Label21)
        Me.tpBimestral.Controls.Add(Me.txtBimestre5)
        Me.tpBimestral.Controls.Add(Me.Label22)
        Me.tpBimestral.Controls.Add(Me.txtBimestre6)
        Me.tpBimestral.Controls.Add(Me.pnlbotonesB1)
        Me.pnlbotonesB1.Controls.Add(Me.btnEditarBimestral)
        Me.pnlbotonesB1.Controls.Add(Me.btnAgregarBimestral)
        Me.pnlbotonesB1.Controls.Add(Me.btnBorrarBimiestral)
        Me.tpBimestral.Controls.Add(Me.pnlbotonesB2)
        Me.pnlbotonesB2.Controls.Add(Me.btnAceptarBimestral)
        Me.pnlbotonesB2.Controls.Add(Me.btnCancelarBimestral)
        Me.tpMensual.Controls.Add(Me.dgMensual)
        Me.tpMensual.Controls.Add(Me.Label23)
        Me.tpMensual.Controls.Add(Me.txtClaveMensual)
        Me.tpMensual.Controls.Add(Me.Label24)
        Me.tpMensual.Controls.Add(Me.txtConceptoMensual)
        Me.tpMensual.Controls.Add(Me.Label25)
        Me.tpMensual.Controls.Add(Me.txtEnero)
        Me.tpMensual.Controls.Add(Me.Label26)
        Me.tpMensual.Controls.Add(Me.txtFebrero)
        Me.tpMensual.Controls.Add(Me.Label27)
        Me.tpMensual.Controls.Add(Me.txtMarzo)
        Me.tpMensual.Controls.Add(Me.Label28)
        Me.tpMensual.Controls.Add(Me.txtAbril)
        Me.tpMensual.Controls.Add(Me.Label29)
        Me.tpMensual.Controls.Add(Me.txtMayo)
        Me.tpMensual.Controls.Add(Me.Label30)
        Me.tpMensual.Controls.Add(Me.txtJunio)
        Me.tpMensual.Controls.Add(Me.Label31)
        Me.tpMensual.Controls.Add(Me.txtJulio)
        Me.tpMensual.Controls.Add(Me.Label32)
        Me.tpMensual.Controls.Add(Me.txtAgosto)
        Me.tpMensual.Controls.Add(Me.Label33)
        Me.tpMensual.Controls.Add(Me.txtSeptiembre)
        Me.tpMensual.Controls.Add(Me.Label34)
        Me.tpMensual.Controls.Add(Me.txtOctubre)
        Me.tpMensual.Controls.Add(Me.Label35)
        Me.tpMensual.Controls.Add(Me.txtNoviembre)
        Me.tpMensual.Controls.Add(Me.Label36)
        Me.tpMensual.Controls.Add(Me.txtDiciembre)
        Me.tpMensual.Controls.Add(Me.pnlbotonesM1)
        Me.pnlbotonesM1.Controls.Add(Me.btnEditarMensual)
        Me.pnlbotonesM1.Controls.Add(Me.btnAgregarMensual)
        Me.pnlbotonesM1.Controls.Add(Me.btnBorrarMensual)
        Me.tpMensual.Controls.Add(Me.pnlbotonesM2)
        Me.pnlbotonesM2.Controls.Add(Me.btnGrabarMensual)
        Me.pnlbotonesM2.Controls.Add(Me.btnCancelarMensual)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel1)
        Me.Panel3.Name = "Panel3"
        Me.ClientSize = New System.Drawing.Size(900, 630)
        Me.KeyPreview = True
        Me.Name = "NC300010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Acumulados del trabajador"
    End Sub
#End Region

End Class
End Namespace
