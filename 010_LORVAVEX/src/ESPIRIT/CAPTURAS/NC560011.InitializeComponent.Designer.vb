Namespace ESPIRIT.CAPTURAS
Partial Class NC560011
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The layout of the company capture. No file of the first commit holds it (this piece stood empty): the
    ''' controls are the ones the pieces declare, each on the tab its data belongs to, and the combos hold
    ''' the items the code selects by position or by text.
    ''' </summary>
    Private Sub InitializeComponent()
        TabPage3 = New System.Windows.Forms.TabPage
        Panel5 = New System.Windows.Forms.Panel
        cmbBanco = New System.Windows.Forms.ComboBox
        Label21 = New System.Windows.Forms.Label
        txtNumContrato = New System.Windows.Forms.TextBox
        txtClaveBanco = New System.Windows.Forms.TextBox
        Label23 = New System.Windows.Forms.Label
        Label24 = New System.Windows.Forms.Label
        txtNumCliente = New System.Windows.Forms.TextBox
        txtClaveSucursal = New System.Windows.Forms.TextBox
        Label25 = New System.Windows.Forms.Label
        Label26 = New System.Windows.Forms.Label
        txtOficinaGestora = New System.Windows.Forms.TextBox
        Label27 = New System.Windows.Forms.Label
        txtCuentaCargo = New System.Windows.Forms.TextBox
        Label28 = New System.Windows.Forms.Label
        txtSucursalKit = New System.Windows.Forms.TextBox
        Label29 = New System.Windows.Forms.Label
        txtProdNomina = New System.Windows.Forms.TextBox
        txtProdVales = New System.Windows.Forms.TextBox
        Label30 = New System.Windows.Forms.Label
        Label31 = New System.Windows.Forms.Label
        chkPreferencia = New System.Windows.Forms.CheckBox
        TabPage4 = New System.Windows.Forms.TabPage
        Panel6 = New System.Windows.Forms.Panel
        txtCtaIva = New System.Windows.Forms.TextBox
        Label33 = New System.Windows.Forms.Label
        txtCtaConcentradora = New System.Windows.Forms.TextBox
        Label32 = New System.Windows.Forms.Label
        txtiva = New System.Windows.Forms.TextBox
        Label34 = New System.Windows.Forms.Label
        TabPage5 = New System.Windows.Forms.TabPage
        Panel7 = New System.Windows.Forms.Panel
        txtsubcontratoFA = New System.Windows.Forms.TextBox
        Label36 = New System.Windows.Forms.Label
        txtContratoFA = New System.Windows.Forms.TextBox
        Label37 = New System.Windows.Forms.Label
        cmbBancoFA = New System.Windows.Forms.ComboBox
        Label35 = New System.Windows.Forms.Label
        txtPrefijo = New System.Windows.Forms.TextBox
        txtNombreCorto = New System.Windows.Forms.TextBox
        Label39 = New System.Windows.Forms.Label
        Label38 = New System.Windows.Forms.Label
        Label40 = New System.Windows.Forms.Label
        cmbReplica = New System.Windows.Forms.ComboBox
        TabPage6 = New System.Windows.Forms.TabPage
        GroupBox1 = New System.Windows.Forms.GroupBox
        chkVieCC = New System.Windows.Forms.CheckBox
        chkJueCC = New System.Windows.Forms.CheckBox
        chkMieCC = New System.Windows.Forms.CheckBox
        chkMarCC = New System.Windows.Forms.CheckBox
        chkLunCC = New System.Windows.Forms.CheckBox
        Label43 = New System.Windows.Forms.Label
        chkAplicaFinSem = New System.Windows.Forms.CheckBox
        chkAplicaDiaSig = New System.Windows.Forms.CheckBox
        Label42 = New System.Windows.Forms.Label
        Label41 = New System.Windows.Forms.Label
        chkAplicarCC = New System.Windows.Forms.CheckBox
        dtpHoraFinal = New System.Windows.Forms.DateTimePicker
        dtpHoraInicio = New System.Windows.Forms.DateTimePicker
        chkDomCC = New System.Windows.Forms.CheckBox
        chkSabCC = New System.Windows.Forms.CheckBox
        chkClaveAuto = New System.Windows.Forms.CheckBox
        Label44 = New System.Windows.Forms.Label
        txtActividad = New System.Windows.Forms.TextBox
        Label45 = New System.Windows.Forms.Label
        cmbOrigenRecursos = New System.Windows.Forms.ComboBox
        Label46 = New System.Windows.Forms.Label
        cmbRegimenFiscal = New System.Windows.Forms.ComboBox
        chkAplicaCRP = New System.Windows.Forms.CheckBox
        chkPrevisionFiscal = New System.Windows.Forms.CheckBox
        chkAplicaUma = New System.Windows.Forms.CheckBox
        chkSegmento = New System.Windows.Forms.CheckBox
        chkAplicaEmpleados = New System.Windows.Forms.CheckBox
        chkAplicaDevISR = New System.Windows.Forms.CheckBox
        GroupBox2 = New System.Windows.Forms.GroupBox
        Label47 = New System.Windows.Forms.Label
        NumDigitos = New System.Windows.Forms.NumericUpDown
        chkRespetarCve = New System.Windows.Forms.CheckBox
        chkRellenar = New System.Windows.Forms.CheckBox
        cmbBloqBaja = New System.Windows.Forms.ComboBox
        Label49 = New System.Windows.Forms.Label
        Label48 = New System.Windows.Forms.Label
        txtComMan = New System.Windows.Forms.TextBox
        chkAplicaCobroSUBS = New System.Windows.Forms.CheckBox
        sbpEsc = New System.Windows.Forms.StatusBarPanel
        sbpMensaje = New System.Windows.Forms.StatusBarPanel
        Panel2 = New System.Windows.Forms.Panel
        btnCerrar = New System.Windows.Forms.Button
        staBar = New System.Windows.Forms.StatusBar
        Panel3 = New System.Windows.Forms.Panel
        Label1 = New System.Windows.Forms.Label
        LinkLabel1 = New System.Windows.Forms.LinkLabel
        btnAceptar = New System.Windows.Forms.Button
        TabControl1 = New System.Windows.Forms.TabControl
        TabPage1 = New System.Windows.Forms.TabPage
        TabPage2 = New System.Windows.Forms.TabPage
        Panel1 = New System.Windows.Forms.Panel
        txtDescripcion = New System.Windows.Forms.TextBox
        txtCveEmpresa = New System.Windows.Forms.TextBox
        Label3 = New System.Windows.Forms.Label
        Label2 = New System.Windows.Forms.Label
        Label10 = New System.Windows.Forms.Label
        Label4 = New System.Windows.Forms.Label
        Label5 = New System.Windows.Forms.Label
        Label6 = New System.Windows.Forms.Label
        Label7 = New System.Windows.Forms.Label
        Label8 = New System.Windows.Forms.Label
        Label9 = New System.Windows.Forms.Label
        Label11 = New System.Windows.Forms.Label
        Label12 = New System.Windows.Forms.Label
        Label13 = New System.Windows.Forms.Label
        txtRfc = New System.Windows.Forms.TextBox
        txtCalle = New System.Windows.Forms.TextBox
        txtColonia = New System.Windows.Forms.TextBox
        txtPoblacion = New System.Windows.Forms.TextBox
        txtMunicipio = New System.Windows.Forms.TextBox
        txtEstado = New System.Windows.Forms.TextBox
        txtCp = New System.Windows.Forms.TextBox
        txtTelefono1 = New System.Windows.Forms.TextBox
        txtTelefono2 = New System.Windows.Forms.TextBox
        txtTelefono3 = New System.Windows.Forms.TextBox
        Panel4 = New System.Windows.Forms.Panel
        Label14 = New System.Windows.Forms.Label
        Label15 = New System.Windows.Forms.Label
        Label16 = New System.Windows.Forms.Label
        Label17 = New System.Windows.Forms.Label
        Label18 = New System.Windows.Forms.Label
        Label19 = New System.Windows.Forms.Label
        txtRepresentante = New System.Windows.Forms.TextBox
        txtOcupacion = New System.Windows.Forms.TextBox
        txtRegFonacot = New System.Windows.Forms.TextBox
        txtRegInfonavit = New System.Windows.Forms.TextBox
        txtRegSiem = New System.Windows.Forms.TextBox
        txtRegEstatal = New System.Windows.Forms.TextBox
        btnLogo = New System.Windows.Forms.Button
        Label20 = New System.Windows.Forms.Label
        cmbPerfiles = New System.Windows.Forms.ComboBox
        Label22 = New System.Windows.Forms.Label
        cmbGrupos = New System.Windows.Forms.ComboBox
        SuspendLayout()
        Name = "NC560011"
        Text = "Catálogo de Empresas"
        ClientSize = New System.Drawing.Size(900, 560)
        KeyPreview = True
        staBar.ShowPanels = True
        sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {sbpEsc, sbpMensaje})
        sbpEsc.Text = "Esc = Salir"
        Dim pnlLayoutHeader As New System.Windows.Forms.Panel With {.Dock = System.Windows.Forms.DockStyle.Top}
        Dim pnlLayoutButtons As New System.Windows.Forms.FlowLayoutPanel With {.Dock = System.Windows.Forms.DockStyle.Bottom, .Height = 34}
        LinkLabel1.Text = "Ayuda"
        LinkLabel1.Location = New System.Drawing.Point(140, 10)
        LinkLabel1.AutoSize = True
        pnlLayoutHeader.Controls.Add(LinkLabel1)
        pnlLayoutHeader.Controls.Add(New System.Windows.Forms.Label With {.Text = "Descripcion", .Location = New System.Drawing.Point(460, 13), .AutoSize = True})
        txtDescripcion.Location = New System.Drawing.Point(590, 10)
        txtDescripcion.Size = New System.Drawing.Size(260, 20)
        pnlLayoutHeader.Controls.Add(txtDescripcion)
        pnlLayoutHeader.Controls.Add(New System.Windows.Forms.Label With {.Text = "Empresa", .Location = New System.Drawing.Point(10, 41), .AutoSize = True})
        txtCveEmpresa.Location = New System.Drawing.Point(140, 38)
        txtCveEmpresa.Size = New System.Drawing.Size(260, 20)
        pnlLayoutHeader.Controls.Add(txtCveEmpresa)
        pnlLayoutHeader.Height = 70
        btnCerrar.Text = "Cerrar"
        btnCerrar.AutoSize = True
        pnlLayoutButtons.Controls.Add(btnCerrar)
        btnAceptar.Text = "Aceptar"
        btnAceptar.AutoSize = True
        pnlLayoutButtons.Controls.Add(btnAceptar)
        btnLogo.Text = "Logotipo"
        btnLogo.AutoSize = True
        pnlLayoutButtons.Controls.Add(btnLogo)
        TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        TabPage1.Text = "General"
        TabPage1.AutoScroll = True
        TabControl1.TabPages.Add(TabPage1)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "RFC", .Location = New System.Drawing.Point(10, 13), .AutoSize = True})
        txtRfc.Location = New System.Drawing.Point(140, 10)
        txtRfc.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtRfc)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Calle", .Location = New System.Drawing.Point(460, 13), .AutoSize = True})
        txtCalle.Location = New System.Drawing.Point(590, 10)
        txtCalle.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtCalle)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Colonia", .Location = New System.Drawing.Point(10, 41), .AutoSize = True})
        txtColonia.Location = New System.Drawing.Point(140, 38)
        txtColonia.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtColonia)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Poblacion", .Location = New System.Drawing.Point(460, 41), .AutoSize = True})
        txtPoblacion.Location = New System.Drawing.Point(590, 38)
        txtPoblacion.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtPoblacion)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Municipio", .Location = New System.Drawing.Point(10, 69), .AutoSize = True})
        txtMunicipio.Location = New System.Drawing.Point(140, 66)
        txtMunicipio.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtMunicipio)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Estado", .Location = New System.Drawing.Point(460, 69), .AutoSize = True})
        txtEstado.Location = New System.Drawing.Point(590, 66)
        txtEstado.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtEstado)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "C.P.", .Location = New System.Drawing.Point(10, 97), .AutoSize = True})
        txtCp.Location = New System.Drawing.Point(140, 94)
        txtCp.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtCp)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Telefono1", .Location = New System.Drawing.Point(460, 97), .AutoSize = True})
        txtTelefono1.Location = New System.Drawing.Point(590, 94)
        txtTelefono1.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtTelefono1)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Telefono2", .Location = New System.Drawing.Point(10, 125), .AutoSize = True})
        txtTelefono2.Location = New System.Drawing.Point(140, 122)
        txtTelefono2.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtTelefono2)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Telefono3", .Location = New System.Drawing.Point(460, 125), .AutoSize = True})
        txtTelefono3.Location = New System.Drawing.Point(590, 122)
        txtTelefono3.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtTelefono3)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Perfiles", .Location = New System.Drawing.Point(10, 153), .AutoSize = True})
        cmbPerfiles.Location = New System.Drawing.Point(140, 150)
        cmbPerfiles.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(cmbPerfiles)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Grupos", .Location = New System.Drawing.Point(460, 153), .AutoSize = True})
        cmbGrupos.Location = New System.Drawing.Point(590, 150)
        cmbGrupos.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(cmbGrupos)
        TabPage2.Text = "Registros"
        TabPage2.AutoScroll = True
        TabControl1.TabPages.Add(TabPage2)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "Representante", .Location = New System.Drawing.Point(10, 13), .AutoSize = True})
        txtRepresentante.Location = New System.Drawing.Point(140, 10)
        txtRepresentante.Size = New System.Drawing.Size(260, 20)
        TabPage2.Controls.Add(txtRepresentante)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "Ocupacion", .Location = New System.Drawing.Point(460, 13), .AutoSize = True})
        txtOcupacion.Location = New System.Drawing.Point(590, 10)
        txtOcupacion.Size = New System.Drawing.Size(260, 20)
        TabPage2.Controls.Add(txtOcupacion)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "Reg Fonacot", .Location = New System.Drawing.Point(10, 41), .AutoSize = True})
        txtRegFonacot.Location = New System.Drawing.Point(140, 38)
        txtRegFonacot.Size = New System.Drawing.Size(260, 20)
        TabPage2.Controls.Add(txtRegFonacot)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "Reg Infonavit", .Location = New System.Drawing.Point(460, 41), .AutoSize = True})
        txtRegInfonavit.Location = New System.Drawing.Point(590, 38)
        txtRegInfonavit.Size = New System.Drawing.Size(260, 20)
        TabPage2.Controls.Add(txtRegInfonavit)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "Reg Siem", .Location = New System.Drawing.Point(10, 69), .AutoSize = True})
        txtRegSiem.Location = New System.Drawing.Point(140, 66)
        txtRegSiem.Size = New System.Drawing.Size(260, 20)
        TabPage2.Controls.Add(txtRegSiem)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "Reg Estatal", .Location = New System.Drawing.Point(460, 69), .AutoSize = True})
        txtRegEstatal.Location = New System.Drawing.Point(590, 66)
        txtRegEstatal.Size = New System.Drawing.Size(260, 20)
        TabPage2.Controls.Add(txtRegEstatal)
        TabPage3.Text = "Banco"
        TabPage3.AutoScroll = True
        TabControl1.TabPages.Add(TabPage3)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Banco", .Location = New System.Drawing.Point(10, 13), .AutoSize = True})
        cmbBanco.Location = New System.Drawing.Point(140, 10)
        cmbBanco.Size = New System.Drawing.Size(260, 20)
        TabPage3.Controls.Add(cmbBanco)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Num Contrato", .Location = New System.Drawing.Point(460, 13), .AutoSize = True})
        txtNumContrato.Location = New System.Drawing.Point(590, 10)
        txtNumContrato.Size = New System.Drawing.Size(260, 20)
        TabPage3.Controls.Add(txtNumContrato)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Clave Banco", .Location = New System.Drawing.Point(10, 41), .AutoSize = True})
        txtClaveBanco.Location = New System.Drawing.Point(140, 38)
        txtClaveBanco.Size = New System.Drawing.Size(260, 20)
        TabPage3.Controls.Add(txtClaveBanco)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Num Cliente", .Location = New System.Drawing.Point(460, 41), .AutoSize = True})
        txtNumCliente.Location = New System.Drawing.Point(590, 38)
        txtNumCliente.Size = New System.Drawing.Size(260, 20)
        TabPage3.Controls.Add(txtNumCliente)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Clave Sucursal", .Location = New System.Drawing.Point(10, 69), .AutoSize = True})
        txtClaveSucursal.Location = New System.Drawing.Point(140, 66)
        txtClaveSucursal.Size = New System.Drawing.Size(260, 20)
        TabPage3.Controls.Add(txtClaveSucursal)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Oficina Gestora", .Location = New System.Drawing.Point(460, 69), .AutoSize = True})
        txtOficinaGestora.Location = New System.Drawing.Point(590, 66)
        txtOficinaGestora.Size = New System.Drawing.Size(260, 20)
        TabPage3.Controls.Add(txtOficinaGestora)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Cuenta Cargo", .Location = New System.Drawing.Point(10, 97), .AutoSize = True})
        txtCuentaCargo.Location = New System.Drawing.Point(140, 94)
        txtCuentaCargo.Size = New System.Drawing.Size(260, 20)
        TabPage3.Controls.Add(txtCuentaCargo)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Sucursal Kit", .Location = New System.Drawing.Point(460, 97), .AutoSize = True})
        txtSucursalKit.Location = New System.Drawing.Point(590, 94)
        txtSucursalKit.Size = New System.Drawing.Size(260, 20)
        TabPage3.Controls.Add(txtSucursalKit)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Prod Nomina", .Location = New System.Drawing.Point(10, 125), .AutoSize = True})
        txtProdNomina.Location = New System.Drawing.Point(140, 122)
        txtProdNomina.Size = New System.Drawing.Size(260, 20)
        TabPage3.Controls.Add(txtProdNomina)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Prod Vales", .Location = New System.Drawing.Point(460, 125), .AutoSize = True})
        txtProdVales.Location = New System.Drawing.Point(590, 122)
        txtProdVales.Size = New System.Drawing.Size(260, 20)
        TabPage3.Controls.Add(txtProdVales)
        chkPreferencia.Text = "Dar preferencia"
        chkPreferencia.Location = New System.Drawing.Point(140, 150)
        chkPreferencia.AutoSize = True
        TabPage3.Controls.Add(chkPreferencia)
        TabPage4.Text = "Cuentas"
        TabPage4.AutoScroll = True
        TabControl1.TabPages.Add(TabPage4)
        TabPage4.Controls.Add(New System.Windows.Forms.Label With {.Text = "Cuenta IVA", .Location = New System.Drawing.Point(10, 13), .AutoSize = True})
        txtCtaIva.Location = New System.Drawing.Point(140, 10)
        txtCtaIva.Size = New System.Drawing.Size(260, 20)
        TabPage4.Controls.Add(txtCtaIva)
        TabPage4.Controls.Add(New System.Windows.Forms.Label With {.Text = "Cta Concentradora", .Location = New System.Drawing.Point(460, 13), .AutoSize = True})
        txtCtaConcentradora.Location = New System.Drawing.Point(590, 10)
        txtCtaConcentradora.Size = New System.Drawing.Size(260, 20)
        TabPage4.Controls.Add(txtCtaConcentradora)
        TabPage4.Controls.Add(New System.Windows.Forms.Label With {.Text = "IVA", .Location = New System.Drawing.Point(10, 41), .AutoSize = True})
        txtiva.Location = New System.Drawing.Point(140, 38)
        txtiva.Size = New System.Drawing.Size(260, 20)
        txtiva.Text = "0"
        TabPage4.Controls.Add(txtiva)
        TabPage5.Text = "Fondo de ahorro"
        TabPage5.AutoScroll = True
        TabControl1.TabPages.Add(TabPage5)
        TabPage5.Controls.Add(New System.Windows.Forms.Label With {.Text = "Subcontrato FA", .Location = New System.Drawing.Point(10, 13), .AutoSize = True})
        txtsubcontratoFA.Location = New System.Drawing.Point(140, 10)
        txtsubcontratoFA.Size = New System.Drawing.Size(260, 20)
        TabPage5.Controls.Add(txtsubcontratoFA)
        TabPage5.Controls.Add(New System.Windows.Forms.Label With {.Text = "Contrato FA", .Location = New System.Drawing.Point(460, 13), .AutoSize = True})
        txtContratoFA.Location = New System.Drawing.Point(590, 10)
        txtContratoFA.Size = New System.Drawing.Size(260, 20)
        TabPage5.Controls.Add(txtContratoFA)
        TabPage5.Controls.Add(New System.Windows.Forms.Label With {.Text = "Banco FA", .Location = New System.Drawing.Point(10, 41), .AutoSize = True})
        cmbBancoFA.Location = New System.Drawing.Point(140, 38)
        cmbBancoFA.Size = New System.Drawing.Size(260, 20)
        TabPage5.Controls.Add(cmbBancoFA)
        TabPage5.Controls.Add(New System.Windows.Forms.Label With {.Text = "Prefijo", .Location = New System.Drawing.Point(460, 41), .AutoSize = True})
        txtPrefijo.Location = New System.Drawing.Point(590, 38)
        txtPrefijo.Size = New System.Drawing.Size(260, 20)
        TabPage5.Controls.Add(txtPrefijo)
        TabPage5.Controls.Add(New System.Windows.Forms.Label With {.Text = "Nombre Corto", .Location = New System.Drawing.Point(10, 69), .AutoSize = True})
        txtNombreCorto.Location = New System.Drawing.Point(140, 66)
        txtNombreCorto.Size = New System.Drawing.Size(260, 20)
        TabPage5.Controls.Add(txtNombreCorto)
        TabPage5.Controls.Add(New System.Windows.Forms.Label With {.Text = "Replica catálogos", .Location = New System.Drawing.Point(460, 69), .AutoSize = True})
        cmbReplica.Location = New System.Drawing.Point(590, 66)
        cmbReplica.Size = New System.Drawing.Size(260, 20)
        cmbReplica.Items.AddRange(New Object() {"NO", "SI"})
        cmbReplica.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage5.Controls.Add(cmbReplica)
        TabPage6.Text = "Configuración"
        TabPage6.AutoScroll = True
        TabControl1.TabPages.Add(TabPage6)
        chkVieCC.Text = "Vie"
        chkVieCC.Location = New System.Drawing.Point(140, 10)
        chkVieCC.AutoSize = True
        TabPage6.Controls.Add(chkVieCC)
        chkJueCC.Text = "Jue"
        chkJueCC.Location = New System.Drawing.Point(590, 10)
        chkJueCC.AutoSize = True
        TabPage6.Controls.Add(chkJueCC)
        chkMieCC.Text = "Mie"
        chkMieCC.Location = New System.Drawing.Point(140, 38)
        chkMieCC.AutoSize = True
        TabPage6.Controls.Add(chkMieCC)
        chkMarCC.Text = "Mar"
        chkMarCC.Location = New System.Drawing.Point(590, 38)
        chkMarCC.AutoSize = True
        TabPage6.Controls.Add(chkMarCC)
        chkLunCC.Text = "Lun"
        chkLunCC.Location = New System.Drawing.Point(140, 66)
        chkLunCC.AutoSize = True
        TabPage6.Controls.Add(chkLunCC)
        chkAplicaFinSem.Text = "Aplica fin de semana"
        chkAplicaFinSem.Location = New System.Drawing.Point(590, 66)
        chkAplicaFinSem.AutoSize = True
        TabPage6.Controls.Add(chkAplicaFinSem)
        chkAplicaDiaSig.Text = "Aplica día siguiente"
        chkAplicaDiaSig.Location = New System.Drawing.Point(140, 94)
        chkAplicaDiaSig.AutoSize = True
        TabPage6.Controls.Add(chkAplicaDiaSig)
        chkAplicarCC.Text = "Aplicar horario de cambios"
        chkAplicarCC.Location = New System.Drawing.Point(590, 94)
        chkAplicarCC.AutoSize = True
        TabPage6.Controls.Add(chkAplicarCC)
        TabPage6.Controls.Add(New System.Windows.Forms.Label With {.Text = "Hora final", .Location = New System.Drawing.Point(10, 125), .AutoSize = True})
        dtpHoraFinal.Location = New System.Drawing.Point(140, 122)
        dtpHoraFinal.Size = New System.Drawing.Size(260, 20)
        dtpHoraFinal.Format = System.Windows.Forms.DateTimePickerFormat.Time
        TabPage6.Controls.Add(dtpHoraFinal)
        TabPage6.Controls.Add(New System.Windows.Forms.Label With {.Text = "Hora inicial", .Location = New System.Drawing.Point(460, 125), .AutoSize = True})
        dtpHoraInicio.Location = New System.Drawing.Point(590, 122)
        dtpHoraInicio.Size = New System.Drawing.Size(260, 20)
        dtpHoraInicio.Format = System.Windows.Forms.DateTimePickerFormat.Time
        TabPage6.Controls.Add(dtpHoraInicio)
        chkDomCC.Text = "Dom"
        chkDomCC.Location = New System.Drawing.Point(140, 150)
        chkDomCC.AutoSize = True
        TabPage6.Controls.Add(chkDomCC)
        chkSabCC.Text = "Sab"
        chkSabCC.Location = New System.Drawing.Point(590, 150)
        chkSabCC.AutoSize = True
        TabPage6.Controls.Add(chkSabCC)
        chkClaveAuto.Text = "Clave de trabajador automática"
        chkClaveAuto.Location = New System.Drawing.Point(140, 178)
        chkClaveAuto.AutoSize = True
        TabPage6.Controls.Add(chkClaveAuto)
        TabPage6.Controls.Add(New System.Windows.Forms.Label With {.Text = "Actividad", .Location = New System.Drawing.Point(460, 181), .AutoSize = True})
        txtActividad.Location = New System.Drawing.Point(590, 178)
        txtActividad.Size = New System.Drawing.Size(260, 20)
        TabPage6.Controls.Add(txtActividad)
        TabPage6.Controls.Add(New System.Windows.Forms.Label With {.Text = "Origen Recursos", .Location = New System.Drawing.Point(10, 209), .AutoSize = True})
        cmbOrigenRecursos.Location = New System.Drawing.Point(140, 206)
        cmbOrigenRecursos.Size = New System.Drawing.Size(260, 20)
        TabPage6.Controls.Add(cmbOrigenRecursos)
        TabPage6.Controls.Add(New System.Windows.Forms.Label With {.Text = "Regimen Fiscal", .Location = New System.Drawing.Point(460, 209), .AutoSize = True})
        cmbRegimenFiscal.Location = New System.Drawing.Point(590, 206)
        cmbRegimenFiscal.Size = New System.Drawing.Size(260, 20)
        TabPage6.Controls.Add(cmbRegimenFiscal)
        chkAplicaCRP.Text = "Aplica CRP"
        chkAplicaCRP.Location = New System.Drawing.Point(140, 234)
        chkAplicaCRP.AutoSize = True
        TabPage6.Controls.Add(chkAplicaCRP)
        chkPrevisionFiscal.Text = "Previsión social fiscal"
        chkPrevisionFiscal.Location = New System.Drawing.Point(590, 234)
        chkPrevisionFiscal.AutoSize = True
        TabPage6.Controls.Add(chkPrevisionFiscal)
        chkAplicaUma.Text = "Aplica UMA"
        chkAplicaUma.Location = New System.Drawing.Point(140, 262)
        chkAplicaUma.AutoSize = True
        TabPage6.Controls.Add(chkAplicaUma)
        chkSegmento.Text = "Aplica segmento"
        chkSegmento.Location = New System.Drawing.Point(590, 262)
        chkSegmento.AutoSize = True
        TabPage6.Controls.Add(chkSegmento)
        chkAplicaEmpleados.Text = "Aplica empleados"
        chkAplicaEmpleados.Location = New System.Drawing.Point(140, 290)
        chkAplicaEmpleados.AutoSize = True
        TabPage6.Controls.Add(chkAplicaEmpleados)
        chkAplicaDevISR.Text = "Aplica devolución ISR"
        chkAplicaDevISR.Location = New System.Drawing.Point(590, 290)
        chkAplicaDevISR.AutoSize = True
        TabPage6.Controls.Add(chkAplicaDevISR)
        TabPage6.Controls.Add(New System.Windows.Forms.Label With {.Text = "Dígitos de la clave", .Location = New System.Drawing.Point(10, 321), .AutoSize = True})
        NumDigitos.Location = New System.Drawing.Point(140, 318)
        NumDigitos.Size = New System.Drawing.Size(260, 20)
        NumDigitos.Maximum = 100000
        TabPage6.Controls.Add(NumDigitos)
        chkRespetarCve.Text = "Respetar clave asignada"
        chkRespetarCve.Location = New System.Drawing.Point(590, 318)
        chkRespetarCve.AutoSize = True
        TabPage6.Controls.Add(chkRespetarCve)
        chkRellenar.Text = "Ceros a la izquierda"
        chkRellenar.Location = New System.Drawing.Point(140, 346)
        chkRellenar.AutoSize = True
        TabPage6.Controls.Add(chkRellenar)
        TabPage6.Controls.Add(New System.Windows.Forms.Label With {.Text = "Bloquear baja", .Location = New System.Drawing.Point(460, 349), .AutoSize = True})
        cmbBloqBaja.Location = New System.Drawing.Point(590, 346)
        cmbBloqBaja.Size = New System.Drawing.Size(260, 20)
        cmbBloqBaja.Items.AddRange(New Object() {"NO", "SI"})
        cmbBloqBaja.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage6.Controls.Add(cmbBloqBaja)
        TabPage6.Controls.Add(New System.Windows.Forms.Label With {.Text = "Comisión", .Location = New System.Drawing.Point(10, 377), .AutoSize = True})
        txtComMan.Location = New System.Drawing.Point(140, 374)
        txtComMan.Size = New System.Drawing.Size(260, 20)
        TabPage6.Controls.Add(txtComMan)
        chkAplicaCobroSUBS.Text = "Aplica cobro subsidio"
        chkAplicaCobroSUBS.Location = New System.Drawing.Point(590, 374)
        chkAplicaCobroSUBS.AutoSize = True
        TabPage6.Controls.Add(chkAplicaCobroSUBS)
        Controls.Add(TabControl1)
        Controls.Add(pnlLayoutHeader)
        Controls.Add(pnlLayoutButtons)
        Controls.Add(staBar)
        ResumeLayout(False)
    End Sub
End Class
End Namespace
