Namespace ESPIRIT.CAPTURAS
Partial Class NC410012
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The layout of the parameters capture. No file of the first commit holds it (the ZALBENO piece holds
    ''' four of its controls): the controls are the ones the pieces declare, each on the tab its parameters
    ''' belong to, and the combos hold the items the code selects by position or by text.
    ''' </summary>
    Private Sub InitializeComponent()
        Label75 = New System.Windows.Forms.Label
        GroupBox8 = New System.Windows.Forms.GroupBox
        Label76 = New System.Windows.Forms.Label
        cmbFiniBaja = New System.Windows.Forms.ComboBox
        Label1 = New System.Windows.Forms.Label
        Panel3 = New System.Windows.Forms.Panel
        btnGrabar = New System.Windows.Forms.Button
        btnCancelar = New System.Windows.Forms.Button
        Panel4 = New System.Windows.Forms.Panel
        staBar = New System.Windows.Forms.StatusBar
        sbpEsc = New System.Windows.Forms.StatusBarPanel
        sbpMensaje = New System.Windows.Forms.StatusBarPanel
        TabControl1 = New System.Windows.Forms.TabControl
        TabPage1 = New System.Windows.Forms.TabPage
        txt2pSn = New System.Windows.Forms.TextBox
        Label18 = New System.Windows.Forms.Label
        txtPolizaInfonavit = New System.Windows.Forms.TextBox
        Label15 = New System.Windows.Forms.Label
        cmbDestoComedor = New System.Windows.Forms.ComboBox
        cmbPrimaDomAuto = New System.Windows.Forms.ComboBox
        Label12 = New System.Windows.Forms.Label
        Panel1 = New System.Windows.Forms.Panel
        txtPremioAsistenciaCc = New System.Windows.Forms.TextBox
        txtPremioAsistenciaPc = New System.Windows.Forms.TextBox
        txtPremioAsistenciaCs = New System.Windows.Forms.TextBox
        txtPremioAsistenciaPs = New System.Windows.Forms.TextBox
        Label33 = New System.Windows.Forms.Label
        Label32 = New System.Windows.Forms.Label
        Label31 = New System.Windows.Forms.Label
        Label30 = New System.Windows.Forms.Label
        txtPremioPuntualidadCc = New System.Windows.Forms.TextBox
        txtPremioPuntualidadPc = New System.Windows.Forms.TextBox
        txtPremioPuntualidadCs = New System.Windows.Forms.TextBox
        Label29 = New System.Windows.Forms.Label
        Label28 = New System.Windows.Forms.Label
        Label27 = New System.Windows.Forms.Label
        txtFondoAhorroCc = New System.Windows.Forms.TextBox
        txtFondoAhorroCs = New System.Windows.Forms.TextBox
        Label26 = New System.Windows.Forms.Label
        Label2 = New System.Windows.Forms.Label
        txtSeguroVidaSindicato = New System.Windows.Forms.TextBox
        Label25 = New System.Windows.Forms.Label
        Label24 = New System.Windows.Forms.Label
        txtAlimentos = New System.Windows.Forms.TextBox
        Label19 = New System.Windows.Forms.Label
        txtCuartosExtras = New System.Windows.Forms.TextBox
        Label17 = New System.Windows.Forms.Label
        txtFactorSubcidio = New System.Windows.Forms.TextBox
        Label16 = New System.Windows.Forms.Label
        txtPremioPuntualidadPs = New System.Windows.Forms.TextBox
        Label14 = New System.Windows.Forms.Label
        txtPrimaDominical = New System.Windows.Forms.TextBox
        Label13 = New System.Windows.Forms.Label
        txtValesDespensaCc = New System.Windows.Forms.TextBox
        Label56 = New System.Windows.Forms.Label
        Label57 = New System.Windows.Forms.Label
        txtPremioPunt = New System.Windows.Forms.TextBox
        txtPremioAsis = New System.Windows.Forms.TextBox
        txtValesDespensaPc = New System.Windows.Forms.TextBox
        txtValesDespensaCs = New System.Windows.Forms.TextBox
        Label11 = New System.Windows.Forms.Label
        Label10 = New System.Windows.Forms.Label
        Label9 = New System.Windows.Forms.Label
        txtValesDespensaPs = New System.Windows.Forms.TextBox
        Label8 = New System.Windows.Forms.Label
        txtFondoAhorroPc = New System.Windows.Forms.TextBox
        Label7 = New System.Windows.Forms.Label
        txtFondoAhorroPs = New System.Windows.Forms.TextBox
        Label6 = New System.Windows.Forms.Label
        txtInscripcionSindical = New System.Windows.Forms.TextBox
        Label5 = New System.Windows.Forms.Label
        txtCuotaSindicalC = New System.Windows.Forms.TextBox
        Label4 = New System.Windows.Forms.Label
        txtClaveSindicalizado = New System.Windows.Forms.TextBox
        Label3 = New System.Windows.Forms.Label
        TabPage2 = New System.Windows.Forms.TabPage
        Label34 = New System.Windows.Forms.Label
        Label35 = New System.Windows.Forms.Label
        txtConceptoPrevisionSocial = New System.Windows.Forms.TextBox
        Label23 = New System.Windows.Forms.Label
        txtConceptos2PSN = New System.Windows.Forms.TextBox
        txtNoPagaFondoPuesto = New System.Windows.Forms.TextBox
        Label21 = New System.Windows.Forms.Label
        txtNoPagaFondoDepto = New System.Windows.Forms.TextBox
        Label20 = New System.Windows.Forms.Label
        pnlLlave = New System.Windows.Forms.Panel
        lblNombreCompania = New System.Windows.Forms.Label
        txtNoPagaPrimaDominicalPuesto = New System.Windows.Forms.TextBox
        Label41 = New System.Windows.Forms.Label
        txtNoPagaPrimaDominicalDepto = New System.Windows.Forms.TextBox
        Label42 = New System.Windows.Forms.Label
        txtNoPagaPrimaDominicalTipoTrabajador = New System.Windows.Forms.TextBox
        Label43 = New System.Windows.Forms.Label
        txtConceptosIETU = New System.Windows.Forms.TextBox
        Label44 = New System.Windows.Forms.Label
        TabPage3 = New System.Windows.Forms.TabPage
        Label45 = New System.Windows.Forms.Label
        txtFormulario = New System.Windows.Forms.TextBox
        txtTipoCambio = New System.Windows.Forms.TextBox
        Label46 = New System.Windows.Forms.Label
        Panel6 = New System.Windows.Forms.Panel
        Label47 = New System.Windows.Forms.Label
        Panel7 = New System.Windows.Forms.Panel
        cmbTipoPrimaVacacional = New System.Windows.Forms.ComboBox
        txtValorIETU = New System.Windows.Forms.TextBox
        Label48 = New System.Windows.Forms.Label
        Label49 = New System.Windows.Forms.Label
        txtDiasProyecta = New System.Windows.Forms.TextBox
        Label50 = New System.Windows.Forms.Label
        Label51 = New System.Windows.Forms.Label
        txtDiasAplicar = New System.Windows.Forms.TextBox
        txtTipoTrabajador = New System.Windows.Forms.TextBox
        Label53 = New System.Windows.Forms.Label
        cmbISPTproy = New System.Windows.Forms.ComboBox
        Label54 = New System.Windows.Forms.Label
        Label55 = New System.Windows.Forms.Label
        txtComplementoImporte = New System.Windows.Forms.TextBox
        cmbComplementoPTU = New System.Windows.Forms.ComboBox
        lblCveEmpresa = New System.Windows.Forms.Label
        cmbSucursales = New System.Windows.Forms.ComboBox
        cmbModoOperacion = New System.Windows.Forms.ComboBox
        Label58 = New System.Windows.Forms.Label
        GroupBox2 = New System.Windows.Forms.GroupBox
        cmbPagoVigencia = New System.Windows.Forms.ComboBox
        Label52 = New System.Windows.Forms.Label
        cmbPagoConfianza = New System.Windows.Forms.ComboBox
        Label40 = New System.Windows.Forms.Label
        GroupBox1 = New System.Windows.Forms.GroupBox
        cmbIncapacidades = New System.Windows.Forms.ComboBox
        Label39 = New System.Windows.Forms.Label
        cmbVacaciones = New System.Windows.Forms.ComboBox
        Label38 = New System.Windows.Forms.Label
        cmbAusentismos = New System.Windows.Forms.ComboBox
        Label37 = New System.Windows.Forms.Label
        GroupBox3 = New System.Windows.Forms.GroupBox
        txtPorceSocio = New System.Windows.Forms.TextBox
        cmbAplicaSocio = New System.Windows.Forms.ComboBox
        Label59 = New System.Windows.Forms.Label
        Label36 = New System.Windows.Forms.Label
        cmbPagoSindicalizado = New System.Windows.Forms.ComboBox
        Label60 = New System.Windows.Forms.Label
        GroupBox4 = New System.Windows.Forms.GroupBox
        cmbAplicaVacS = New System.Windows.Forms.ComboBox
        cmbAplicaVacC = New System.Windows.Forms.ComboBox
        Label62 = New System.Windows.Forms.Label
        Label61 = New System.Windows.Forms.Label
        txtCuotaSindicalP = New System.Windows.Forms.TextBox
        Label63 = New System.Windows.Forms.Label
        txtSeguroVidaConfianza = New System.Windows.Forms.TextBox
        Label64 = New System.Windows.Forms.Label
        LinkLabel1 = New System.Windows.Forms.LinkLabel
        Label65 = New System.Windows.Forms.Label
        cmbValesFPago = New System.Windows.Forms.ComboBox
        cmbSubIncap = New System.Windows.Forms.ComboBox
        Label66 = New System.Windows.Forms.Label
        chkAplicaIntegridad = New System.Windows.Forms.CheckBox
        Panel5 = New System.Windows.Forms.Panel
        Panel10 = New System.Windows.Forms.Panel
        Panel2 = New System.Windows.Forms.Panel
        GroupBox5 = New System.Windows.Forms.GroupBox
        cmbFPPrima = New System.Windows.Forms.ComboBox
        Label67 = New System.Windows.Forms.Label
        chkAplicaConSN = New System.Windows.Forms.CheckBox
        cmbParametro = New System.Windows.Forms.ComboBox
        cmbEjercicio = New System.Windows.Forms.ComboBox
        Label68 = New System.Windows.Forms.Label
        Label22 = New System.Windows.Forms.Label
        TabPage4 = New System.Windows.Forms.TabPage
        gbProyeccion = New System.Windows.Forms.GroupBox
        cmbNomina = New System.Windows.Forms.ComboBox
        Label73 = New System.Windows.Forms.Label
        ndStaffing = New System.Windows.Forms.NumericUpDown
        chkStaffing = New System.Windows.Forms.CheckBox
        Label69 = New System.Windows.Forms.Label
        ndDias = New System.Windows.Forms.NumericUpDown
        txtSalMin = New System.Windows.Forms.TextBox
        Label72 = New System.Windows.Forms.Label
        txtAumento = New System.Windows.Forms.TextBox
        cmbPersonal = New System.Windows.Forms.ComboBox
        Label70 = New System.Windows.Forms.Label
        Label71 = New System.Windows.Forms.Label
        chkAplicaUMA = New System.Windows.Forms.CheckBox
        GroupBox6 = New System.Windows.Forms.GroupBox
        txtAumentoUMA = New System.Windows.Forms.TextBox
        Label74 = New System.Windows.Forms.Label
        GroupBox7 = New System.Windows.Forms.GroupBox
        cmbTipoContrato = New System.Windows.Forms.ComboBox
        SuspendLayout()
        Name = "NC410012"
        Text = "Parámetros"
        ClientSize = New System.Drawing.Size(900, 600)
        KeyPreview = True
        staBar.ShowPanels = True
        sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {sbpEsc, sbpMensaje})
        sbpEsc.Text = "Esc = Salir"
        Dim pnlLayoutHeader As New System.Windows.Forms.Panel With {.Dock = System.Windows.Forms.DockStyle.Top}
        Dim pnlLayoutButtons As New System.Windows.Forms.FlowLayoutPanel With {.Dock = System.Windows.Forms.DockStyle.Bottom, .Height = 34}
        pnlLayoutHeader.Controls.Add(New System.Windows.Forms.Label With {.Text = "Nombre", .Location = New System.Drawing.Point(10, 13), .AutoSize = True})
        lblNombreCompania.Location = New System.Drawing.Point(140, 10)
        lblNombreCompania.Size = New System.Drawing.Size(260, 20)
        lblNombreCompania.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        pnlLayoutHeader.Controls.Add(lblNombreCompania)
        pnlLayoutHeader.Controls.Add(New System.Windows.Forms.Label With {.Text = "Empresa", .Location = New System.Drawing.Point(460, 13), .AutoSize = True})
        lblCveEmpresa.Location = New System.Drawing.Point(590, 10)
        lblCveEmpresa.Size = New System.Drawing.Size(260, 20)
        lblCveEmpresa.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        pnlLayoutHeader.Controls.Add(lblCveEmpresa)
        pnlLayoutHeader.Controls.Add(New System.Windows.Forms.Label With {.Text = "Sucursal", .Location = New System.Drawing.Point(10, 41), .AutoSize = True})
        cmbSucursales.Location = New System.Drawing.Point(140, 38)
        cmbSucursales.Size = New System.Drawing.Size(260, 20)
        cmbSucursales.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        pnlLayoutHeader.Controls.Add(cmbSucursales)
        LinkLabel1.Text = "Ayuda"
        LinkLabel1.Location = New System.Drawing.Point(590, 38)
        LinkLabel1.AutoSize = True
        pnlLayoutHeader.Controls.Add(LinkLabel1)
        pnlLayoutHeader.Controls.Add(New System.Windows.Forms.Label With {.Text = "Parámetros", .Location = New System.Drawing.Point(10, 69), .AutoSize = True})
        cmbParametro.Location = New System.Drawing.Point(140, 66)
        cmbParametro.Size = New System.Drawing.Size(260, 20)
        cmbParametro.Items.AddRange(New Object() {"SISTEMA", "PROYECCION"})
        cmbParametro.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        pnlLayoutHeader.Controls.Add(cmbParametro)
        Label68.Text = "Ejercicio"
        Label68.Location = New System.Drawing.Point(460, 69)
        Label68.AutoSize = True
        pnlLayoutHeader.Controls.Add(Label68)
        cmbEjercicio.Location = New System.Drawing.Point(590, 66)
        cmbEjercicio.Size = New System.Drawing.Size(260, 20)
        pnlLayoutHeader.Controls.Add(cmbEjercicio)
        pnlLayoutHeader.Height = 98
        btnGrabar.Text = "Grabar"
        btnGrabar.AutoSize = True
        pnlLayoutButtons.Controls.Add(btnGrabar)
        btnCancelar.Text = "Cancelar"
        btnCancelar.AutoSize = True
        pnlLayoutButtons.Controls.Add(btnCancelar)
        TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        TabPage1.Text = "Prestaciones"
        TabPage1.AutoScroll = True
        TabControl1.TabPages.Add(TabPage1)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Poliza Infonavit", .Location = New System.Drawing.Point(10, 13), .AutoSize = True})
        txtPolizaInfonavit.Location = New System.Drawing.Point(140, 10)
        txtPolizaInfonavit.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtPolizaInfonavit)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Desto Comedor", .Location = New System.Drawing.Point(460, 13), .AutoSize = True})
        cmbDestoComedor.Location = New System.Drawing.Point(590, 10)
        cmbDestoComedor.Size = New System.Drawing.Size(260, 20)
        cmbDestoComedor.Items.AddRange(New Object() {"NO", "SI"})
        cmbDestoComedor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage1.Controls.Add(cmbDestoComedor)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Prima Dom Auto", .Location = New System.Drawing.Point(10, 41), .AutoSize = True})
        cmbPrimaDomAuto.Location = New System.Drawing.Point(140, 38)
        cmbPrimaDomAuto.Size = New System.Drawing.Size(260, 20)
        cmbPrimaDomAuto.Items.AddRange(New Object() {"NO", "SI"})
        cmbPrimaDomAuto.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage1.Controls.Add(cmbPrimaDomAuto)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Premio Asistencia Cc", .Location = New System.Drawing.Point(460, 41), .AutoSize = True})
        txtPremioAsistenciaCc.Location = New System.Drawing.Point(590, 38)
        txtPremioAsistenciaCc.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtPremioAsistenciaCc)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Premio Asistencia Pc", .Location = New System.Drawing.Point(10, 69), .AutoSize = True})
        txtPremioAsistenciaPc.Location = New System.Drawing.Point(140, 66)
        txtPremioAsistenciaPc.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtPremioAsistenciaPc)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Premio Asistencia Cs", .Location = New System.Drawing.Point(460, 69), .AutoSize = True})
        txtPremioAsistenciaCs.Location = New System.Drawing.Point(590, 66)
        txtPremioAsistenciaCs.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtPremioAsistenciaCs)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Premio Asistencia Ps", .Location = New System.Drawing.Point(10, 97), .AutoSize = True})
        txtPremioAsistenciaPs.Location = New System.Drawing.Point(140, 94)
        txtPremioAsistenciaPs.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtPremioAsistenciaPs)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Premio Puntualidad Cc", .Location = New System.Drawing.Point(460, 97), .AutoSize = True})
        txtPremioPuntualidadCc.Location = New System.Drawing.Point(590, 94)
        txtPremioPuntualidadCc.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtPremioPuntualidadCc)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Premio Puntualidad Pc", .Location = New System.Drawing.Point(10, 125), .AutoSize = True})
        txtPremioPuntualidadPc.Location = New System.Drawing.Point(140, 122)
        txtPremioPuntualidadPc.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtPremioPuntualidadPc)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Premio Puntualidad Cs", .Location = New System.Drawing.Point(460, 125), .AutoSize = True})
        txtPremioPuntualidadCs.Location = New System.Drawing.Point(590, 122)
        txtPremioPuntualidadCs.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtPremioPuntualidadCs)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Fondo ahorro cuota confianza", .Location = New System.Drawing.Point(10, 153), .AutoSize = True})
        txtFondoAhorroCc.Location = New System.Drawing.Point(140, 150)
        txtFondoAhorroCc.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtFondoAhorroCc)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Fondo ahorro cuota sindical.", .Location = New System.Drawing.Point(460, 153), .AutoSize = True})
        txtFondoAhorroCs.Location = New System.Drawing.Point(590, 150)
        txtFondoAhorroCs.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtFondoAhorroCs)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Seguro Vida Sindicato", .Location = New System.Drawing.Point(10, 181), .AutoSize = True})
        txtSeguroVidaSindicato.Location = New System.Drawing.Point(140, 178)
        txtSeguroVidaSindicato.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtSeguroVidaSindicato)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Alimentos", .Location = New System.Drawing.Point(460, 181), .AutoSize = True})
        txtAlimentos.Location = New System.Drawing.Point(590, 178)
        txtAlimentos.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtAlimentos)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Cuartos Extras", .Location = New System.Drawing.Point(10, 209), .AutoSize = True})
        txtCuartosExtras.Location = New System.Drawing.Point(140, 206)
        txtCuartosExtras.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtCuartosExtras)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Premio Puntualidad Ps", .Location = New System.Drawing.Point(460, 209), .AutoSize = True})
        txtPremioPuntualidadPs.Location = New System.Drawing.Point(590, 206)
        txtPremioPuntualidadPs.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtPremioPuntualidadPs)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Prima Dominical", .Location = New System.Drawing.Point(10, 237), .AutoSize = True})
        txtPrimaDominical.Location = New System.Drawing.Point(140, 234)
        txtPrimaDominical.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtPrimaDominical)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Vales despensa cuota confianza", .Location = New System.Drawing.Point(460, 237), .AutoSize = True})
        txtValesDespensaCc.Location = New System.Drawing.Point(590, 234)
        txtValesDespensaCc.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtValesDespensaCc)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Trab. premio puntualidad", .Location = New System.Drawing.Point(10, 265), .AutoSize = True})
        txtPremioPunt.Location = New System.Drawing.Point(140, 262)
        txtPremioPunt.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtPremioPunt)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Trab. premio asistencia", .Location = New System.Drawing.Point(460, 265), .AutoSize = True})
        txtPremioAsis.Location = New System.Drawing.Point(590, 262)
        txtPremioAsis.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtPremioAsis)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Vales despensa % confianza", .Location = New System.Drawing.Point(10, 293), .AutoSize = True})
        txtValesDespensaPc.Location = New System.Drawing.Point(140, 290)
        txtValesDespensaPc.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtValesDespensaPc)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Vales despensa cuota sindical.", .Location = New System.Drawing.Point(460, 293), .AutoSize = True})
        txtValesDespensaCs.Location = New System.Drawing.Point(590, 290)
        txtValesDespensaCs.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtValesDespensaCs)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Vales despensa % sindical.", .Location = New System.Drawing.Point(10, 321), .AutoSize = True})
        txtValesDespensaPs.Location = New System.Drawing.Point(140, 318)
        txtValesDespensaPs.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtValesDespensaPs)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Fondo ahorro % confianza", .Location = New System.Drawing.Point(460, 321), .AutoSize = True})
        txtFondoAhorroPc.Location = New System.Drawing.Point(590, 318)
        txtFondoAhorroPc.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtFondoAhorroPc)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Fondo ahorro % sindical.", .Location = New System.Drawing.Point(10, 349), .AutoSize = True})
        txtFondoAhorroPs.Location = New System.Drawing.Point(140, 346)
        txtFondoAhorroPs.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtFondoAhorroPs)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Inscripcion Sindical", .Location = New System.Drawing.Point(460, 349), .AutoSize = True})
        txtInscripcionSindical.Location = New System.Drawing.Point(590, 346)
        txtInscripcionSindical.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtInscripcionSindical)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Cuota sindical monto", .Location = New System.Drawing.Point(10, 377), .AutoSize = True})
        txtCuotaSindicalC.Location = New System.Drawing.Point(140, 374)
        txtCuotaSindicalC.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtCuotaSindicalC)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Clave Sindicalizado", .Location = New System.Drawing.Point(460, 377), .AutoSize = True})
        txtClaveSindicalizado.Location = New System.Drawing.Point(590, 374)
        txtClaveSindicalizado.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtClaveSindicalizado)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Cuota sindical %", .Location = New System.Drawing.Point(10, 405), .AutoSize = True})
        txtCuotaSindicalP.Location = New System.Drawing.Point(140, 402)
        txtCuotaSindicalP.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtCuotaSindicalP)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Seguro Vida Confianza", .Location = New System.Drawing.Point(460, 405), .AutoSize = True})
        txtSeguroVidaConfianza.Location = New System.Drawing.Point(590, 402)
        txtSeguroVidaConfianza.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtSeguroVidaConfianza)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Vales forma de pago", .Location = New System.Drawing.Point(10, 433), .AutoSize = True})
        cmbValesFPago.Location = New System.Drawing.Point(140, 430)
        cmbValesFPago.Size = New System.Drawing.Size(260, 20)
        cmbValesFPago.Items.AddRange(New Object() {"0", "1", "2"})
        cmbValesFPago.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage1.Controls.Add(cmbValesFPago)
        TabPage2.Text = "Conceptos"
        TabPage2.AutoScroll = True
        TabControl1.TabPages.Add(TabPage2)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "2% sobre nómina", .Location = New System.Drawing.Point(10, 13), .AutoSize = True})
        txt2pSn.Location = New System.Drawing.Point(140, 10)
        txt2pSn.Size = New System.Drawing.Size(260, 20)
        TabPage2.Controls.Add(txt2pSn)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "Concepto Prevision Social", .Location = New System.Drawing.Point(460, 13), .AutoSize = True})
        txtConceptoPrevisionSocial.Location = New System.Drawing.Point(590, 10)
        txtConceptoPrevisionSocial.Size = New System.Drawing.Size(260, 20)
        TabPage2.Controls.Add(txtConceptoPrevisionSocial)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "Conceptos2PSN", .Location = New System.Drawing.Point(10, 41), .AutoSize = True})
        txtConceptos2PSN.Location = New System.Drawing.Point(140, 38)
        txtConceptos2PSN.Size = New System.Drawing.Size(260, 20)
        TabPage2.Controls.Add(txtConceptos2PSN)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "No Paga Fondo Puesto", .Location = New System.Drawing.Point(460, 41), .AutoSize = True})
        txtNoPagaFondoPuesto.Location = New System.Drawing.Point(590, 38)
        txtNoPagaFondoPuesto.Size = New System.Drawing.Size(260, 20)
        TabPage2.Controls.Add(txtNoPagaFondoPuesto)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "No Paga Fondo Depto", .Location = New System.Drawing.Point(10, 69), .AutoSize = True})
        txtNoPagaFondoDepto.Location = New System.Drawing.Point(140, 66)
        txtNoPagaFondoDepto.Size = New System.Drawing.Size(260, 20)
        TabPage2.Controls.Add(txtNoPagaFondoDepto)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "No Paga Prima Dominical Puesto", .Location = New System.Drawing.Point(460, 69), .AutoSize = True})
        txtNoPagaPrimaDominicalPuesto.Location = New System.Drawing.Point(590, 66)
        txtNoPagaPrimaDominicalPuesto.Size = New System.Drawing.Size(260, 20)
        TabPage2.Controls.Add(txtNoPagaPrimaDominicalPuesto)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "No Paga Prima Dominical Depto", .Location = New System.Drawing.Point(10, 97), .AutoSize = True})
        txtNoPagaPrimaDominicalDepto.Location = New System.Drawing.Point(140, 94)
        txtNoPagaPrimaDominicalDepto.Size = New System.Drawing.Size(260, 20)
        TabPage2.Controls.Add(txtNoPagaPrimaDominicalDepto)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "No Paga Prima Dominical Tipo Trabajador", .Location = New System.Drawing.Point(460, 97), .AutoSize = True})
        txtNoPagaPrimaDominicalTipoTrabajador.Location = New System.Drawing.Point(590, 94)
        txtNoPagaPrimaDominicalTipoTrabajador.Size = New System.Drawing.Size(260, 20)
        TabPage2.Controls.Add(txtNoPagaPrimaDominicalTipoTrabajador)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "Conceptos IETU", .Location = New System.Drawing.Point(10, 125), .AutoSize = True})
        txtConceptosIETU.Location = New System.Drawing.Point(140, 122)
        txtConceptosIETU.Size = New System.Drawing.Size(260, 20)
        TabPage2.Controls.Add(txtConceptosIETU)
        chkAplicaConSN.Text = "Aplica conceptos 2% SN"
        chkAplicaConSN.Location = New System.Drawing.Point(590, 122)
        chkAplicaConSN.AutoSize = True
        TabPage2.Controls.Add(chkAplicaConSN)
        TabPage3.Text = "Cálculo"
        TabPage3.AutoScroll = True
        TabControl1.TabPages.Add(TabPage3)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Finiquito en baja", .Location = New System.Drawing.Point(10, 13), .AutoSize = True})
        cmbFiniBaja.Location = New System.Drawing.Point(140, 10)
        cmbFiniBaja.Size = New System.Drawing.Size(260, 20)
        cmbFiniBaja.Items.AddRange(New Object() {"NO", "SI"})
        cmbFiniBaja.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage3.Controls.Add(cmbFiniBaja)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Factor Subcidio", .Location = New System.Drawing.Point(460, 13), .AutoSize = True})
        txtFactorSubcidio.Location = New System.Drawing.Point(590, 10)
        txtFactorSubcidio.Size = New System.Drawing.Size(260, 20)
        TabPage3.Controls.Add(txtFactorSubcidio)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Formulario", .Location = New System.Drawing.Point(10, 41), .AutoSize = True})
        txtFormulario.Location = New System.Drawing.Point(140, 38)
        txtFormulario.Size = New System.Drawing.Size(260, 20)
        TabPage3.Controls.Add(txtFormulario)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Tipo Cambio", .Location = New System.Drawing.Point(460, 41), .AutoSize = True})
        txtTipoCambio.Location = New System.Drawing.Point(590, 38)
        txtTipoCambio.Size = New System.Drawing.Size(260, 20)
        txtTipoCambio.Text = "0"
        TabPage3.Controls.Add(txtTipoCambio)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Tipo Prima Vacacional", .Location = New System.Drawing.Point(10, 69), .AutoSize = True})
        cmbTipoPrimaVacacional.Location = New System.Drawing.Point(140, 66)
        cmbTipoPrimaVacacional.Size = New System.Drawing.Size(260, 20)
        cmbTipoPrimaVacacional.Items.AddRange(New Object() {"P", "A", "C"})
        cmbTipoPrimaVacacional.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage3.Controls.Add(cmbTipoPrimaVacacional)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Valor IETU", .Location = New System.Drawing.Point(460, 69), .AutoSize = True})
        txtValorIETU.Location = New System.Drawing.Point(590, 66)
        txtValorIETU.Size = New System.Drawing.Size(260, 20)
        TabPage3.Controls.Add(txtValorIETU)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Dias Proyecta", .Location = New System.Drawing.Point(10, 97), .AutoSize = True})
        txtDiasProyecta.Location = New System.Drawing.Point(140, 94)
        txtDiasProyecta.Size = New System.Drawing.Size(260, 20)
        txtDiasProyecta.Text = "0"
        TabPage3.Controls.Add(txtDiasProyecta)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Dias Aplicar", .Location = New System.Drawing.Point(460, 97), .AutoSize = True})
        txtDiasAplicar.Location = New System.Drawing.Point(590, 94)
        txtDiasAplicar.Size = New System.Drawing.Size(260, 20)
        TabPage3.Controls.Add(txtDiasAplicar)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Tipo Trabajador", .Location = New System.Drawing.Point(10, 125), .AutoSize = True})
        txtTipoTrabajador.Location = New System.Drawing.Point(140, 122)
        txtTipoTrabajador.Size = New System.Drawing.Size(260, 20)
        TabPage3.Controls.Add(txtTipoTrabajador)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "ISPT proyectado", .Location = New System.Drawing.Point(460, 125), .AutoSize = True})
        cmbISPTproy.Location = New System.Drawing.Point(590, 122)
        cmbISPTproy.Size = New System.Drawing.Size(260, 20)
        TabPage3.Controls.Add(cmbISPTproy)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Complemento Importe", .Location = New System.Drawing.Point(10, 153), .AutoSize = True})
        txtComplementoImporte.Location = New System.Drawing.Point(140, 150)
        txtComplementoImporte.Size = New System.Drawing.Size(260, 20)
        txtComplementoImporte.Text = "0"
        TabPage3.Controls.Add(txtComplementoImporte)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Complemento PTU", .Location = New System.Drawing.Point(460, 153), .AutoSize = True})
        cmbComplementoPTU.Location = New System.Drawing.Point(590, 150)
        cmbComplementoPTU.Size = New System.Drawing.Size(260, 20)
        cmbComplementoPTU.Items.AddRange(New Object() {"NO", "SI"})
        cmbComplementoPTU.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage3.Controls.Add(cmbComplementoPTU)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Modo Operacion", .Location = New System.Drawing.Point(10, 181), .AutoSize = True})
        cmbModoOperacion.Location = New System.Drawing.Point(140, 178)
        cmbModoOperacion.Size = New System.Drawing.Size(260, 20)
        TabPage3.Controls.Add(cmbModoOperacion)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Pago Vigencia", .Location = New System.Drawing.Point(460, 181), .AutoSize = True})
        cmbPagoVigencia.Location = New System.Drawing.Point(590, 178)
        cmbPagoVigencia.Size = New System.Drawing.Size(260, 20)
        cmbPagoVigencia.Items.AddRange(New Object() {"SI", "NO"})
        cmbPagoVigencia.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage3.Controls.Add(cmbPagoVigencia)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Pago Confianza", .Location = New System.Drawing.Point(10, 209), .AutoSize = True})
        cmbPagoConfianza.Location = New System.Drawing.Point(140, 206)
        cmbPagoConfianza.Size = New System.Drawing.Size(260, 20)
        cmbPagoConfianza.Items.AddRange(New Object() {"NO", "SI"})
        cmbPagoConfianza.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage3.Controls.Add(cmbPagoConfianza)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Incapacidades", .Location = New System.Drawing.Point(460, 209), .AutoSize = True})
        cmbIncapacidades.Location = New System.Drawing.Point(590, 206)
        cmbIncapacidades.Size = New System.Drawing.Size(260, 20)
        cmbIncapacidades.Items.AddRange(New Object() {"ANTICIPADO", "PERIODO"})
        cmbIncapacidades.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage3.Controls.Add(cmbIncapacidades)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Vacaciones", .Location = New System.Drawing.Point(10, 237), .AutoSize = True})
        cmbVacaciones.Location = New System.Drawing.Point(140, 234)
        cmbVacaciones.Size = New System.Drawing.Size(260, 20)
        cmbVacaciones.Items.AddRange(New Object() {"ANTICIPADO", "PERIODO"})
        cmbVacaciones.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage3.Controls.Add(cmbVacaciones)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Ausentismos", .Location = New System.Drawing.Point(460, 237), .AutoSize = True})
        cmbAusentismos.Location = New System.Drawing.Point(590, 234)
        cmbAusentismos.Size = New System.Drawing.Size(260, 20)
        cmbAusentismos.Items.AddRange(New Object() {"ANTICIPADO", "PERIODO"})
        cmbAusentismos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage3.Controls.Add(cmbAusentismos)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Porce Socio", .Location = New System.Drawing.Point(10, 265), .AutoSize = True})
        txtPorceSocio.Location = New System.Drawing.Point(140, 262)
        txtPorceSocio.Size = New System.Drawing.Size(260, 20)
        TabPage3.Controls.Add(txtPorceSocio)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Aplica Socio", .Location = New System.Drawing.Point(460, 265), .AutoSize = True})
        cmbAplicaSocio.Location = New System.Drawing.Point(590, 262)
        cmbAplicaSocio.Size = New System.Drawing.Size(260, 20)
        cmbAplicaSocio.Items.AddRange(New Object() {"NO", "SI"})
        cmbAplicaSocio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage3.Controls.Add(cmbAplicaSocio)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Pago Sindicalizado", .Location = New System.Drawing.Point(10, 293), .AutoSize = True})
        cmbPagoSindicalizado.Location = New System.Drawing.Point(140, 290)
        cmbPagoSindicalizado.Size = New System.Drawing.Size(260, 20)
        cmbPagoSindicalizado.Items.AddRange(New Object() {"NO", "SI"})
        cmbPagoSindicalizado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage3.Controls.Add(cmbPagoSindicalizado)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Aplica Vac S", .Location = New System.Drawing.Point(460, 293), .AutoSize = True})
        cmbAplicaVacS.Location = New System.Drawing.Point(590, 290)
        cmbAplicaVacS.Size = New System.Drawing.Size(260, 20)
        cmbAplicaVacS.Items.AddRange(New Object() {"NO", "SI"})
        cmbAplicaVacS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage3.Controls.Add(cmbAplicaVacS)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Aplica Vac C", .Location = New System.Drawing.Point(10, 321), .AutoSize = True})
        cmbAplicaVacC.Location = New System.Drawing.Point(140, 318)
        cmbAplicaVacC.Size = New System.Drawing.Size(260, 20)
        cmbAplicaVacC.Items.AddRange(New Object() {"NO", "SI"})
        cmbAplicaVacC.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage3.Controls.Add(cmbAplicaVacC)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Subsidio incapacidad", .Location = New System.Drawing.Point(460, 321), .AutoSize = True})
        cmbSubIncap.Location = New System.Drawing.Point(590, 318)
        cmbSubIncap.Size = New System.Drawing.Size(260, 20)
        cmbSubIncap.Items.AddRange(New Object() {"NO", "SI"})
        cmbSubIncap.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage3.Controls.Add(cmbSubIncap)
        chkAplicaIntegridad.Text = "Aplica integridad"
        chkAplicaIntegridad.Location = New System.Drawing.Point(140, 346)
        chkAplicaIntegridad.AutoSize = True
        TabPage3.Controls.Add(chkAplicaIntegridad)
        Label67.Text = "Frecuencia prima vac."
        Label67.Location = New System.Drawing.Point(460, 349)
        Label67.AutoSize = True
        TabPage3.Controls.Add(Label67)
        cmbFPPrima.Location = New System.Drawing.Point(590, 346)
        cmbFPPrima.Size = New System.Drawing.Size(260, 20)
        cmbFPPrima.Items.AddRange(New Object() {"PA", "IM", "FM"})
        cmbFPPrima.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage3.Controls.Add(cmbFPPrima)
        TabPage4.Text = "Proyección"
        TabPage4.AutoScroll = True
        TabControl1.TabPages.Add(TabPage4)
        TabPage4.Controls.Add(New System.Windows.Forms.Label With {.Text = "Tipo de nómina", .Location = New System.Drawing.Point(10, 13), .AutoSize = True})
        cmbNomina.Location = New System.Drawing.Point(140, 10)
        cmbNomina.Size = New System.Drawing.Size(260, 20)
        TabPage4.Controls.Add(cmbNomina)
        TabPage4.Controls.Add(New System.Windows.Forms.Label With {.Text = "Staffing", .Location = New System.Drawing.Point(460, 13), .AutoSize = True})
        ndStaffing.Location = New System.Drawing.Point(590, 10)
        ndStaffing.Size = New System.Drawing.Size(260, 20)
        ndStaffing.Maximum = 100000
        TabPage4.Controls.Add(ndStaffing)
        chkStaffing.Text = "Aplica staffing"
        chkStaffing.Location = New System.Drawing.Point(140, 38)
        chkStaffing.AutoSize = True
        TabPage4.Controls.Add(chkStaffing)
        TabPage4.Controls.Add(New System.Windows.Forms.Label With {.Text = "Días de pago", .Location = New System.Drawing.Point(460, 41), .AutoSize = True})
        ndDias.Location = New System.Drawing.Point(590, 38)
        ndDias.Size = New System.Drawing.Size(260, 20)
        ndDias.Maximum = 100000
        TabPage4.Controls.Add(ndDias)
        TabPage4.Controls.Add(New System.Windows.Forms.Label With {.Text = "Salario mínimo", .Location = New System.Drawing.Point(10, 69), .AutoSize = True})
        txtSalMin.Location = New System.Drawing.Point(140, 66)
        txtSalMin.Size = New System.Drawing.Size(260, 20)
        TabPage4.Controls.Add(txtSalMin)
        TabPage4.Controls.Add(New System.Windows.Forms.Label With {.Text = "Aumento", .Location = New System.Drawing.Point(460, 69), .AutoSize = True})
        txtAumento.Location = New System.Drawing.Point(590, 66)
        txtAumento.Size = New System.Drawing.Size(260, 20)
        txtAumento.Text = "0"
        TabPage4.Controls.Add(txtAumento)
        TabPage4.Controls.Add(New System.Windows.Forms.Label With {.Text = "Personal", .Location = New System.Drawing.Point(10, 97), .AutoSize = True})
        cmbPersonal.Location = New System.Drawing.Point(140, 94)
        cmbPersonal.Size = New System.Drawing.Size(260, 20)
        cmbPersonal.Items.AddRange(New Object() {"TODOS", "SINDICALIZADO", "CONFIANZA"})
        cmbPersonal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage4.Controls.Add(cmbPersonal)
        chkAplicaUMA.Text = "Aplica UMA"
        chkAplicaUMA.Location = New System.Drawing.Point(590, 94)
        chkAplicaUMA.AutoSize = True
        TabPage4.Controls.Add(chkAplicaUMA)
        TabPage4.Controls.Add(New System.Windows.Forms.Label With {.Text = "Aumento UMA", .Location = New System.Drawing.Point(10, 125), .AutoSize = True})
        txtAumentoUMA.Location = New System.Drawing.Point(140, 122)
        txtAumentoUMA.Size = New System.Drawing.Size(260, 20)
        txtAumentoUMA.Text = "0"
        TabPage4.Controls.Add(txtAumentoUMA)
        TabPage4.Controls.Add(New System.Windows.Forms.Label With {.Text = "Tipo Contrato", .Location = New System.Drawing.Point(460, 125), .AutoSize = True})
        cmbTipoContrato.Location = New System.Drawing.Point(590, 122)
        cmbTipoContrato.Size = New System.Drawing.Size(260, 20)
        cmbTipoContrato.Items.AddRange(New Object() {"Todos", "PERMANENTE", "TEMPORAL"})
        cmbTipoContrato.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage4.Controls.Add(cmbTipoContrato)
        Controls.Add(TabControl1)
        Controls.Add(pnlLayoutHeader)
        Controls.Add(pnlLayoutButtons)
        Controls.Add(staBar)
        ResumeLayout(False)
    End Sub
End Class
End Namespace
