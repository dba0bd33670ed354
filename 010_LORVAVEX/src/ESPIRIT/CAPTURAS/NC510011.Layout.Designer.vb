Namespace ESPIRIT.CAPTURAS
Partial Class NC510011
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The layout of the concept capture. No file of the first commit holds it: the controls are the ones
    ''' the pieces declare, each on the tab its data belongs to, and the combos hold the items the code
    ''' selects by position or by text (SI/NO, the concept types, the ISR rules).
    ''' </summary>
    Private Sub InitializeComponent()
        txtClave = New System.Windows.Forms.TextBox
        Panel4 = New System.Windows.Forms.Panel
        btnAceptar = New System.Windows.Forms.Button
        tcConceptos = New System.Windows.Forms.TabControl
        TabPage1 = New System.Windows.Forms.TabPage
        TabPage2 = New System.Windows.Forms.TabPage
        GroupBox1 = New System.Windows.Forms.GroupBox
        cmbVariabilidad = New System.Windows.Forms.ComboBox
        Label17 = New System.Windows.Forms.Label
        txtOrden = New System.Windows.Forms.TextBox
        Label16 = New System.Windows.Forms.Label
        Label5 = New System.Windows.Forms.Label
        cmbVigente = New System.Windows.Forms.ComboBox
        Label6 = New System.Windows.Forms.Label
        cmbFrecuencia = New System.Windows.Forms.ComboBox
        Label8 = New System.Windows.Forms.Label
        cmbCalculoISPT = New System.Windows.Forms.ComboBox
        cmbTipo = New System.Windows.Forms.ComboBox
        Label4 = New System.Windows.Forms.Label
        Label15 = New System.Windows.Forms.Label
        cmbFiniquitos = New System.Windows.Forms.ComboBox
        GroupBox3 = New System.Windows.Forms.GroupBox
        txtCap3 = New System.Windows.Forms.TextBox
        Label14 = New System.Windows.Forms.Label
        txtCap2 = New System.Windows.Forms.TextBox
        Label13 = New System.Windows.Forms.Label
        txtCap1 = New System.Windows.Forms.TextBox
        Label12 = New System.Windows.Forms.Label
        GroupBox2 = New System.Windows.Forms.GroupBox
        cmbAplicaFiniquito = New System.Windows.Forms.ComboBox
        Label22 = New System.Windows.Forms.Label
        cmbOperacion = New System.Windows.Forms.ComboBox
        Label11 = New System.Windows.Forms.Label
        cmbAplicaSaldos = New System.Windows.Forms.ComboBox
        Label10 = New System.Windows.Forms.Label
        GroupBox5 = New System.Windows.Forms.GroupBox
        txtCredito = New System.Windows.Forms.TextBox
        txtCargo = New System.Windows.Forms.TextBox
        Label19 = New System.Windows.Forms.Label
        Label18 = New System.Windows.Forms.Label
        GroupBox4 = New System.Windows.Forms.GroupBox
        cmbImpresion = New System.Windows.Forms.ComboBox
        cmbTotaliza = New System.Windows.Forms.ComboBox
        Label9 = New System.Windows.Forms.Label
        Label7 = New System.Windows.Forms.Label
        GroupBox7 = New System.Windows.Forms.GroupBox
        Label23 = New System.Windows.Forms.Label
        cmbSeccionDEM = New System.Windows.Forms.ComboBox
        Label24 = New System.Windows.Forms.Label
        cmbRubro = New System.Windows.Forms.ComboBox
        GroupBox8 = New System.Windows.Forms.GroupBox
        Label25 = New System.Windows.Forms.Label
        cmbEGPGrupo = New System.Windows.Forms.ComboBox
        GroupBox9 = New System.Windows.Forms.GroupBox
        Label26 = New System.Windows.Forms.Label
        cmbGastosAuse = New System.Windows.Forms.ComboBox
        Label27 = New System.Windows.Forms.Label
        cmbAplicaPSN = New System.Windows.Forms.ComboBox
        GroupBox10 = New System.Windows.Forms.GroupBox
        txtRefCruzada = New System.Windows.Forms.TextBox
        GroupBox11 = New System.Windows.Forms.GroupBox
        Label28 = New System.Windows.Forms.Label
        cmbMostrarCapturas = New System.Windows.Forms.ComboBox
        cmbAplicaIETU = New System.Windows.Forms.ComboBox
        Label29 = New System.Windows.Forms.Label
        GroupBox12 = New System.Windows.Forms.GroupBox
        cmbReferenciaSAT = New System.Windows.Forms.ComboBox
        Label34 = New System.Windows.Forms.Label
        Label33 = New System.Windows.Forms.Label
        Label32 = New System.Windows.Forms.Label
        Label31 = New System.Windows.Forms.Label
        Label30 = New System.Windows.Forms.Label
        cmbAplicaFondoAhorro = New System.Windows.Forms.ComboBox
        cmbAplicaEspecial = New System.Windows.Forms.ComboBox
        cmbAplicaNomina = New System.Windows.Forms.ComboBox
        cmbAplicaPtu = New System.Windows.Forms.ComboBox
        cmbAplicaAguinaldo = New System.Windows.Forms.ComboBox
        GroupBox6 = New System.Windows.Forms.GroupBox
        txtEXsm = New System.Windows.Forms.TextBox
        txtEXpesos = New System.Windows.Forms.TextBox
        Label21 = New System.Windows.Forms.Label
        Label20 = New System.Windows.Forms.Label
        TabPage3 = New System.Windows.Forms.TabPage
        txtCriterio = New System.Windows.Forms.TextBox
        GroupBox13 = New System.Windows.Forms.GroupBox
        cmbRecSIN = New System.Windows.Forms.ComboBox
        cmbRecPA = New System.Windows.Forms.ComboBox
        cmbRecNom = New System.Windows.Forms.ComboBox
        Label37 = New System.Windows.Forms.Label
        Label36 = New System.Windows.Forms.Label
        Label35 = New System.Windows.Forms.Label
        Label38 = New System.Windows.Forms.Label
        cmbCategoria = New System.Windows.Forms.ComboBox
        chkAplicaDepto = New System.Windows.Forms.CheckBox
        Label40 = New System.Windows.Forms.Label
        Label39 = New System.Windows.Forms.Label
        txtAuxiliar2 = New System.Windows.Forms.TextBox
        txtAuxiliar1 = New System.Windows.Forms.TextBox
        chkDesglozar = New System.Windows.Forms.CheckBox
        LinkLabel1 = New System.Windows.Forms.LinkLabel
        cmbClase = New System.Windows.Forms.ComboBox
        Label41 = New System.Windows.Forms.Label
        cmbPSFiscal = New System.Windows.Forms.ComboBox
        Label42 = New System.Windows.Forms.Label
        cmbAplicaUMA = New System.Windows.Forms.ComboBox
        Label43 = New System.Windows.Forms.Label
        txtTopeCap1 = New System.Windows.Forms.TextBox
        Label44 = New System.Windows.Forms.Label
        txtTopeCap3 = New System.Windows.Forms.TextBox
        txtTopeCap2 = New System.Windows.Forms.TextBox
        GroupBox14 = New System.Windows.Forms.GroupBox
        cmbSegmento = New System.Windows.Forms.ComboBox
        GroupBox15 = New System.Windows.Forms.GroupBox
        cmbRefNeg = New System.Windows.Forms.ComboBox
        cmbExentoUma = New System.Windows.Forms.ComboBox
        Label45 = New System.Windows.Forms.Label
        Label47 = New System.Windows.Forms.Label
        Label46 = New System.Windows.Forms.Label
        cmbAplicaEspecial2 = New System.Windows.Forms.ComboBox
        cmbAplicaCont = New System.Windows.Forms.ComboBox
        GroupBox16 = New System.Windows.Forms.GroupBox
        cmbAtfin = New System.Windows.Forms.ComboBox
        cmbAtnom = New System.Windows.Forms.ComboBox
        Label49 = New System.Windows.Forms.Label
        Label48 = New System.Windows.Forms.Label
        chkAplicaPoliza = New System.Windows.Forms.CheckBox
        sbpEsc = New System.Windows.Forms.StatusBarPanel
        sbpMensaje = New System.Windows.Forms.StatusBarPanel
        Panel2 = New System.Windows.Forms.Panel
        btnCerrar = New System.Windows.Forms.Button
        staBar = New System.Windows.Forms.StatusBar
        Panel3 = New System.Windows.Forms.Panel
        Label1 = New System.Windows.Forms.Label
        Panel1 = New System.Windows.Forms.Panel
        Label2 = New System.Windows.Forms.Label
        Label3 = New System.Windows.Forms.Label
        txtDescripcion = New System.Windows.Forms.TextBox
        SuspendLayout()
        Name = "NC510011"
        Text = "Catálogo de Conceptos"
        ClientSize = New System.Drawing.Size(900, 560)
        KeyPreview = True
        staBar.ShowPanels = True
        sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {sbpEsc, sbpMensaje})
        sbpEsc.Text = "Esc = Salir"
        Dim pnlLayoutHeader As New System.Windows.Forms.Panel With {.Dock = System.Windows.Forms.DockStyle.Top}
        Dim pnlLayoutButtons As New System.Windows.Forms.FlowLayoutPanel With {.Dock = System.Windows.Forms.DockStyle.Bottom, .Height = 34}
        pnlLayoutHeader.Controls.Add(New System.Windows.Forms.Label With {.Text = "Clave", .Location = New System.Drawing.Point(10, 13), .AutoSize = True})
        txtClave.Location = New System.Drawing.Point(140, 10)
        txtClave.Size = New System.Drawing.Size(260, 20)
        pnlLayoutHeader.Controls.Add(txtClave)
        LinkLabel1.Text = "Ayuda"
        LinkLabel1.Location = New System.Drawing.Point(590, 10)
        LinkLabel1.AutoSize = True
        pnlLayoutHeader.Controls.Add(LinkLabel1)
        pnlLayoutHeader.Controls.Add(New System.Windows.Forms.Label With {.Text = "Descripcion", .Location = New System.Drawing.Point(10, 41), .AutoSize = True})
        txtDescripcion.Location = New System.Drawing.Point(140, 38)
        txtDescripcion.Size = New System.Drawing.Size(260, 20)
        pnlLayoutHeader.Controls.Add(txtDescripcion)
        pnlLayoutHeader.Height = 70
        btnAceptar.Text = "Aceptar"
        btnAceptar.AutoSize = True
        pnlLayoutButtons.Controls.Add(btnAceptar)
        btnCerrar.Text = "Cerrar"
        btnCerrar.AutoSize = True
        pnlLayoutButtons.Controls.Add(btnCerrar)
        tcConceptos.Dock = System.Windows.Forms.DockStyle.Fill
        TabPage1.Text = "General"
        TabPage1.AutoScroll = True
        tcConceptos.TabPages.Add(TabPage1)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Variabilidad", .Location = New System.Drawing.Point(10, 13), .AutoSize = True})
        cmbVariabilidad.Location = New System.Drawing.Point(140, 10)
        cmbVariabilidad.Size = New System.Drawing.Size(260, 20)
        cmbVariabilidad.Items.AddRange(New Object() {"NO", "SI"})
        cmbVariabilidad.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage1.Controls.Add(cmbVariabilidad)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Orden", .Location = New System.Drawing.Point(460, 13), .AutoSize = True})
        txtOrden.Location = New System.Drawing.Point(590, 10)
        txtOrden.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtOrden)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Vigente", .Location = New System.Drawing.Point(10, 41), .AutoSize = True})
        cmbVigente.Location = New System.Drawing.Point(140, 38)
        cmbVigente.Size = New System.Drawing.Size(260, 20)
        cmbVigente.Items.AddRange(New Object() {"NO", "SI"})
        cmbVigente.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage1.Controls.Add(cmbVigente)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Frecuencia", .Location = New System.Drawing.Point(460, 41), .AutoSize = True})
        cmbFrecuencia.Location = New System.Drawing.Point(590, 38)
        cmbFrecuencia.Size = New System.Drawing.Size(260, 20)
        cmbFrecuencia.Items.AddRange(New Object() {"A", "B", "C", "D", "E"})
        cmbFrecuencia.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage1.Controls.Add(cmbFrecuencia)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Cálculo ISPT", .Location = New System.Drawing.Point(10, 69), .AutoSize = True})
        cmbCalculoISPT.Location = New System.Drawing.Point(140, 66)
        cmbCalculoISPT.Size = New System.Drawing.Size(260, 20)
        cmbCalculoISPT.Items.AddRange(New Object() {"REGLAMENTO ANTERIOR", "REGLAMENTO NUEVO", "LEY DE LOS HIJOS", "NO APLICA"})
        cmbCalculoISPT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage1.Controls.Add(cmbCalculoISPT)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Tipo", .Location = New System.Drawing.Point(460, 69), .AutoSize = True})
        cmbTipo.Location = New System.Drawing.Point(590, 66)
        cmbTipo.Size = New System.Drawing.Size(260, 20)
        cmbTipo.Items.AddRange(New Object() {"PERCEPCION", "DEDUCCION", "CONCEPTO"})
        cmbTipo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage1.Controls.Add(cmbTipo)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Finiquitos", .Location = New System.Drawing.Point(10, 97), .AutoSize = True})
        cmbFiniquitos.Location = New System.Drawing.Point(140, 94)
        cmbFiniquitos.Size = New System.Drawing.Size(260, 20)
        cmbFiniquitos.Items.AddRange(New Object() {"NO", "SI"})
        cmbFiniquitos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage1.Controls.Add(cmbFiniquitos)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Cap3", .Location = New System.Drawing.Point(460, 97), .AutoSize = True})
        txtCap3.Location = New System.Drawing.Point(590, 94)
        txtCap3.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtCap3)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Cap2", .Location = New System.Drawing.Point(10, 125), .AutoSize = True})
        txtCap2.Location = New System.Drawing.Point(140, 122)
        txtCap2.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtCap2)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Cap1", .Location = New System.Drawing.Point(460, 125), .AutoSize = True})
        txtCap1.Location = New System.Drawing.Point(590, 122)
        txtCap1.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtCap1)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Aplica Finiquito", .Location = New System.Drawing.Point(10, 153), .AutoSize = True})
        cmbAplicaFiniquito.Location = New System.Drawing.Point(140, 150)
        cmbAplicaFiniquito.Size = New System.Drawing.Size(260, 20)
        cmbAplicaFiniquito.Items.AddRange(New Object() {"0", "1", "2", "3"})
        cmbAplicaFiniquito.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage1.Controls.Add(cmbAplicaFiniquito)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Operación saldo", .Location = New System.Drawing.Point(460, 153), .AutoSize = True})
        cmbOperacion.Location = New System.Drawing.Point(590, 150)
        cmbOperacion.Size = New System.Drawing.Size(260, 20)
        cmbOperacion.Items.AddRange(New Object() {"RESTA", "SUMA"})
        cmbOperacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage1.Controls.Add(cmbOperacion)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Aplica Saldos", .Location = New System.Drawing.Point(10, 181), .AutoSize = True})
        cmbAplicaSaldos.Location = New System.Drawing.Point(140, 178)
        cmbAplicaSaldos.Size = New System.Drawing.Size(260, 20)
        cmbAplicaSaldos.Items.AddRange(New Object() {"NO", "SI"})
        cmbAplicaSaldos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage1.Controls.Add(cmbAplicaSaldos)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Cuenta crédito", .Location = New System.Drawing.Point(460, 181), .AutoSize = True})
        txtCredito.Location = New System.Drawing.Point(590, 178)
        txtCredito.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtCredito)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Cuenta cargo", .Location = New System.Drawing.Point(10, 209), .AutoSize = True})
        txtCargo.Location = New System.Drawing.Point(140, 206)
        txtCargo.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtCargo)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Impresion", .Location = New System.Drawing.Point(460, 209), .AutoSize = True})
        cmbImpresion.Location = New System.Drawing.Point(590, 206)
        cmbImpresion.Size = New System.Drawing.Size(260, 20)
        cmbImpresion.Items.AddRange(New Object() {"NO", "SI"})
        cmbImpresion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage1.Controls.Add(cmbImpresion)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Totaliza", .Location = New System.Drawing.Point(10, 237), .AutoSize = True})
        cmbTotaliza.Location = New System.Drawing.Point(140, 234)
        cmbTotaliza.Size = New System.Drawing.Size(260, 20)
        cmbTotaliza.Items.AddRange(New Object() {"NO", "SI"})
        cmbTotaliza.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage1.Controls.Add(cmbTotaliza)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Exento SM", .Location = New System.Drawing.Point(460, 237), .AutoSize = True})
        txtEXsm.Location = New System.Drawing.Point(590, 234)
        txtEXsm.Size = New System.Drawing.Size(260, 20)
        txtEXsm.Text = "0"
        TabPage1.Controls.Add(txtEXsm)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Exento pesos", .Location = New System.Drawing.Point(10, 265), .AutoSize = True})
        txtEXpesos.Location = New System.Drawing.Point(140, 262)
        txtEXpesos.Size = New System.Drawing.Size(260, 20)
        txtEXpesos.Text = "0"
        TabPage1.Controls.Add(txtEXpesos)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Tope Cap1", .Location = New System.Drawing.Point(460, 265), .AutoSize = True})
        txtTopeCap1.Location = New System.Drawing.Point(590, 262)
        txtTopeCap1.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtTopeCap1)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Tope Cap3", .Location = New System.Drawing.Point(10, 293), .AutoSize = True})
        txtTopeCap3.Location = New System.Drawing.Point(140, 290)
        txtTopeCap3.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtTopeCap3)
        TabPage1.Controls.Add(New System.Windows.Forms.Label With {.Text = "Tope Cap2", .Location = New System.Drawing.Point(460, 293), .AutoSize = True})
        txtTopeCap2.Location = New System.Drawing.Point(590, 290)
        txtTopeCap2.Size = New System.Drawing.Size(260, 20)
        TabPage1.Controls.Add(txtTopeCap2)
        TabPage2.Text = "Aplicación"
        TabPage2.AutoScroll = True
        tcConceptos.TabPages.Add(TabPage2)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "Renglón DEM", .Location = New System.Drawing.Point(10, 13), .AutoSize = True})
        cmbSeccionDEM.Location = New System.Drawing.Point(140, 10)
        cmbSeccionDEM.Size = New System.Drawing.Size(260, 20)
        TabPage2.Controls.Add(cmbSeccionDEM)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "Rubro DEM", .Location = New System.Drawing.Point(460, 13), .AutoSize = True})
        cmbRubro.Location = New System.Drawing.Point(590, 10)
        cmbRubro.Size = New System.Drawing.Size(260, 20)
        cmbRubro.Items.AddRange(New Object() {"GRAVADO", "EXENTO"})
        cmbRubro.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage2.Controls.Add(cmbRubro)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "Grupo EGP", .Location = New System.Drawing.Point(10, 41), .AutoSize = True})
        cmbEGPGrupo.Location = New System.Drawing.Point(140, 38)
        cmbEGPGrupo.Size = New System.Drawing.Size(260, 20)
        cmbEGPGrupo.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5"})
        cmbEGPGrupo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage2.Controls.Add(cmbEGPGrupo)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "Gastos ausentismo", .Location = New System.Drawing.Point(460, 41), .AutoSize = True})
        cmbGastosAuse.Location = New System.Drawing.Point(590, 38)
        cmbGastosAuse.Size = New System.Drawing.Size(260, 20)
        cmbGastosAuse.Items.AddRange(New Object() {"NO", "SI"})
        cmbGastosAuse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage2.Controls.Add(cmbGastosAuse)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "Aplica 2% SN", .Location = New System.Drawing.Point(10, 69), .AutoSize = True})
        cmbAplicaPSN.Location = New System.Drawing.Point(140, 66)
        cmbAplicaPSN.Size = New System.Drawing.Size(260, 20)
        cmbAplicaPSN.Items.AddRange(New Object() {"NO", "SI"})
        cmbAplicaPSN.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage2.Controls.Add(cmbAplicaPSN)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "Ref. cruzada", .Location = New System.Drawing.Point(460, 69), .AutoSize = True})
        txtRefCruzada.Location = New System.Drawing.Point(590, 66)
        txtRefCruzada.Size = New System.Drawing.Size(260, 20)
        TabPage2.Controls.Add(txtRefCruzada)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "Capturas en ceros", .Location = New System.Drawing.Point(10, 97), .AutoSize = True})
        cmbMostrarCapturas.Location = New System.Drawing.Point(140, 94)
        cmbMostrarCapturas.Size = New System.Drawing.Size(260, 20)
        cmbMostrarCapturas.Items.AddRange(New Object() {"NO", "SI"})
        cmbMostrarCapturas.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage2.Controls.Add(cmbMostrarCapturas)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "Aplica IETU", .Location = New System.Drawing.Point(460, 97), .AutoSize = True})
        cmbAplicaIETU.Location = New System.Drawing.Point(590, 94)
        cmbAplicaIETU.Size = New System.Drawing.Size(260, 20)
        cmbAplicaIETU.Items.AddRange(New Object() {"NO", "SI"})
        cmbAplicaIETU.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage2.Controls.Add(cmbAplicaIETU)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "Aplica Fondo Ahorro", .Location = New System.Drawing.Point(10, 125), .AutoSize = True})
        cmbAplicaFondoAhorro.Location = New System.Drawing.Point(140, 122)
        cmbAplicaFondoAhorro.Size = New System.Drawing.Size(260, 20)
        cmbAplicaFondoAhorro.Items.AddRange(New Object() {"NO", "SI"})
        cmbAplicaFondoAhorro.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage2.Controls.Add(cmbAplicaFondoAhorro)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "Aplica Especial", .Location = New System.Drawing.Point(460, 125), .AutoSize = True})
        cmbAplicaEspecial.Location = New System.Drawing.Point(590, 122)
        cmbAplicaEspecial.Size = New System.Drawing.Size(260, 20)
        cmbAplicaEspecial.Items.AddRange(New Object() {"NO", "SI"})
        cmbAplicaEspecial.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage2.Controls.Add(cmbAplicaEspecial)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "Aplica Nomina", .Location = New System.Drawing.Point(10, 153), .AutoSize = True})
        cmbAplicaNomina.Location = New System.Drawing.Point(140, 150)
        cmbAplicaNomina.Size = New System.Drawing.Size(260, 20)
        cmbAplicaNomina.Items.AddRange(New Object() {"NO", "SI"})
        cmbAplicaNomina.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage2.Controls.Add(cmbAplicaNomina)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "Aplica Ptu", .Location = New System.Drawing.Point(460, 153), .AutoSize = True})
        cmbAplicaPtu.Location = New System.Drawing.Point(590, 150)
        cmbAplicaPtu.Size = New System.Drawing.Size(260, 20)
        cmbAplicaPtu.Items.AddRange(New Object() {"NO", "SI"})
        cmbAplicaPtu.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage2.Controls.Add(cmbAplicaPtu)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "Aplica Aguinaldo", .Location = New System.Drawing.Point(10, 181), .AutoSize = True})
        cmbAplicaAguinaldo.Location = New System.Drawing.Point(140, 178)
        cmbAplicaAguinaldo.Size = New System.Drawing.Size(260, 20)
        cmbAplicaAguinaldo.Items.AddRange(New Object() {"NO", "SI"})
        cmbAplicaAguinaldo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage2.Controls.Add(cmbAplicaAguinaldo)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "Segmento finiquito", .Location = New System.Drawing.Point(460, 181), .AutoSize = True})
        cmbSegmento.Location = New System.Drawing.Point(590, 178)
        cmbSegmento.Size = New System.Drawing.Size(260, 20)
        cmbSegmento.Items.AddRange(New Object() {"0", "1", "2", "3"})
        cmbSegmento.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage2.Controls.Add(cmbSegmento)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "Aplica Especial2", .Location = New System.Drawing.Point(10, 209), .AutoSize = True})
        cmbAplicaEspecial2.Location = New System.Drawing.Point(140, 206)
        cmbAplicaEspecial2.Size = New System.Drawing.Size(260, 20)
        cmbAplicaEspecial2.Items.AddRange(New Object() {"NO", "SI"})
        cmbAplicaEspecial2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage2.Controls.Add(cmbAplicaEspecial2)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "Aplica contingencia", .Location = New System.Drawing.Point(460, 209), .AutoSize = True})
        cmbAplicaCont.Location = New System.Drawing.Point(590, 206)
        cmbAplicaCont.Size = New System.Drawing.Size(260, 20)
        cmbAplicaCont.Items.AddRange(New Object() {"NO", "SI"})
        cmbAplicaCont.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage2.Controls.Add(cmbAplicaCont)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "AT finiquito", .Location = New System.Drawing.Point(10, 237), .AutoSize = True})
        cmbAtfin.Location = New System.Drawing.Point(140, 234)
        cmbAtfin.Size = New System.Drawing.Size(260, 20)
        cmbAtfin.Items.AddRange(New Object() {"SI", "NO"})
        cmbAtfin.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage2.Controls.Add(cmbAtfin)
        TabPage2.Controls.Add(New System.Windows.Forms.Label With {.Text = "AT nómina", .Location = New System.Drawing.Point(460, 237), .AutoSize = True})
        cmbAtnom.Location = New System.Drawing.Point(590, 234)
        cmbAtnom.Size = New System.Drawing.Size(260, 20)
        cmbAtnom.Items.AddRange(New Object() {"SI", "NO"})
        cmbAtnom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage2.Controls.Add(cmbAtnom)
        TabPage3.Text = "Recibos y SAT"
        TabPage3.AutoScroll = True
        tcConceptos.TabPages.Add(TabPage3)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Referencia SAT", .Location = New System.Drawing.Point(10, 13), .AutoSize = True})
        cmbReferenciaSAT.Location = New System.Drawing.Point(140, 10)
        cmbReferenciaSAT.Size = New System.Drawing.Size(260, 20)
        TabPage3.Controls.Add(cmbReferenciaSAT)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Criterio", .Location = New System.Drawing.Point(460, 13), .AutoSize = True})
        txtCriterio.Location = New System.Drawing.Point(590, 10)
        txtCriterio.Size = New System.Drawing.Size(260, 20)
        TabPage3.Controls.Add(txtCriterio)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Recibo sindicato", .Location = New System.Drawing.Point(10, 41), .AutoSize = True})
        cmbRecSIN.Location = New System.Drawing.Point(140, 38)
        cmbRecSIN.Size = New System.Drawing.Size(260, 20)
        cmbRecSIN.Items.AddRange(New Object() {"NO", "SI"})
        cmbRecSIN.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage3.Controls.Add(cmbRecSIN)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Recibo pensión", .Location = New System.Drawing.Point(460, 41), .AutoSize = True})
        cmbRecPA.Location = New System.Drawing.Point(590, 38)
        cmbRecPA.Size = New System.Drawing.Size(260, 20)
        cmbRecPA.Items.AddRange(New Object() {"NO", "SI"})
        cmbRecPA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage3.Controls.Add(cmbRecPA)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Recibo nómina", .Location = New System.Drawing.Point(10, 69), .AutoSize = True})
        cmbRecNom.Location = New System.Drawing.Point(140, 66)
        cmbRecNom.Size = New System.Drawing.Size(260, 20)
        cmbRecNom.Items.AddRange(New Object() {"NO", "SI"})
        cmbRecNom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage3.Controls.Add(cmbRecNom)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Categoria", .Location = New System.Drawing.Point(460, 69), .AutoSize = True})
        cmbCategoria.Location = New System.Drawing.Point(590, 66)
        cmbCategoria.Size = New System.Drawing.Size(260, 20)
        cmbCategoria.Items.AddRange(New Object() {"GENERAL"})
        cmbCategoria.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage3.Controls.Add(cmbCategoria)
        chkAplicaDepto.Text = "Aplica por departamento"
        chkAplicaDepto.Location = New System.Drawing.Point(140, 94)
        chkAplicaDepto.AutoSize = True
        TabPage3.Controls.Add(chkAplicaDepto)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Auxiliar2", .Location = New System.Drawing.Point(460, 97), .AutoSize = True})
        txtAuxiliar2.Location = New System.Drawing.Point(590, 94)
        txtAuxiliar2.Size = New System.Drawing.Size(260, 20)
        TabPage3.Controls.Add(txtAuxiliar2)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Auxiliar1", .Location = New System.Drawing.Point(10, 125), .AutoSize = True})
        txtAuxiliar1.Location = New System.Drawing.Point(140, 122)
        txtAuxiliar1.Size = New System.Drawing.Size(260, 20)
        TabPage3.Controls.Add(txtAuxiliar1)
        chkDesglozar.Text = "Desglosar"
        chkDesglozar.Location = New System.Drawing.Point(590, 122)
        chkDesglozar.AutoSize = True
        TabPage3.Controls.Add(chkDesglozar)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Clase", .Location = New System.Drawing.Point(10, 153), .AutoSize = True})
        cmbClase.Location = New System.Drawing.Point(140, 150)
        cmbClase.Size = New System.Drawing.Size(260, 20)
        cmbClase.Items.AddRange(New Object() {"NORMAL", "AJUSTE"})
        cmbClase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage3.Controls.Add(cmbClase)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "PS fiscal", .Location = New System.Drawing.Point(460, 153), .AutoSize = True})
        cmbPSFiscal.Location = New System.Drawing.Point(590, 150)
        cmbPSFiscal.Size = New System.Drawing.Size(260, 20)
        cmbPSFiscal.Items.AddRange(New Object() {"NO", "SI"})
        cmbPSFiscal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage3.Controls.Add(cmbPSFiscal)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Aplica UMA", .Location = New System.Drawing.Point(10, 181), .AutoSize = True})
        cmbAplicaUMA.Location = New System.Drawing.Point(140, 178)
        cmbAplicaUMA.Size = New System.Drawing.Size(260, 20)
        cmbAplicaUMA.Items.AddRange(New Object() {"NO", "SI"})
        cmbAplicaUMA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage3.Controls.Add(cmbAplicaUMA)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Ref. negativa", .Location = New System.Drawing.Point(460, 181), .AutoSize = True})
        cmbRefNeg.Location = New System.Drawing.Point(590, 178)
        cmbRefNeg.Size = New System.Drawing.Size(260, 20)
        TabPage3.Controls.Add(cmbRefNeg)
        TabPage3.Controls.Add(New System.Windows.Forms.Label With {.Text = "Exento UMA", .Location = New System.Drawing.Point(10, 209), .AutoSize = True})
        cmbExentoUma.Location = New System.Drawing.Point(140, 206)
        cmbExentoUma.Size = New System.Drawing.Size(260, 20)
        cmbExentoUma.Items.AddRange(New Object() {"NO", "SI"})
        cmbExentoUma.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        TabPage3.Controls.Add(cmbExentoUma)
        chkAplicaPoliza.Text = "Aplica póliza"
        chkAplicaPoliza.Location = New System.Drawing.Point(590, 206)
        chkAplicaPoliza.AutoSize = True
        TabPage3.Controls.Add(chkAplicaPoliza)
        Controls.Add(tcConceptos)
        Controls.Add(pnlLayoutHeader)
        Controls.Add(pnlLayoutButtons)
        Controls.Add(staBar)
        ResumeLayout(False)
    End Sub
End Class
End Namespace
