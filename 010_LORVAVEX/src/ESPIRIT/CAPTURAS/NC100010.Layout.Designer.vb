Namespace ESPIRIT.CAPTURAS
Partial Class NC100010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The layout of the employee capture. No file of the first commit holds it (nor the ZALBENO piece, which holds
    ''' its field resets and clock settings): the controls are the ones the pieces declare, each on the tab its data
    ''' belongs to, and the combos hold the items the code selects by position or by text.
    ''' </summary>
    Private Sub InitializeComponent()
        txtSueldoMensual = New System.Windows.Forms.TextBox
        Label104 = New System.Windows.Forms.Label
        lblFecAntiguedad = New System.Windows.Forms.Label
        GroupBox2 = New System.Windows.Forms.GroupBox
        Label105 = New System.Windows.Forms.Label
        txtCLABE = New System.Windows.Forms.TextBox
        cmbJornada = New System.Windows.Forms.ComboBox
        Label106 = New System.Windows.Forms.Label
        Label107 = New System.Windows.Forms.Label
        cmbRegimen = New System.Windows.Forms.ComboBox
        Label108 = New System.Windows.Forms.Label
        Label109 = New System.Windows.Forms.Label
        cmbEmpresa = New System.Windows.Forms.ComboBox
        chkReqPersonal = New System.Windows.Forms.CheckBox
        btnImp1 = New System.Windows.Forms.Button
        btnImp18 = New System.Windows.Forms.Button
        btnImp17 = New System.Windows.Forms.Button
        btnImp16 = New System.Windows.Forms.Button
        btnImp15 = New System.Windows.Forms.Button
        btnImp14 = New System.Windows.Forms.Button
        btnImp13 = New System.Windows.Forms.Button
        btnImp12 = New System.Windows.Forms.Button
        btnImp11 = New System.Windows.Forms.Button
        btnImp10 = New System.Windows.Forms.Button
        btnImp9 = New System.Windows.Forms.Button
        btnImp8 = New System.Windows.Forms.Button
        btnImp7 = New System.Windows.Forms.Button
        btnImp6 = New System.Windows.Forms.Button
        btnImp5 = New System.Windows.Forms.Button
        btnImp4 = New System.Windows.Forms.Button
        btnImp3 = New System.Windows.Forms.Button
        btnImp2 = New System.Windows.Forms.Button
        Label110 = New System.Windows.Forms.Label
        txtTurnoActual = New System.Windows.Forms.TextBox
        Panel7 = New System.Windows.Forms.Panel
        Panel6 = New System.Windows.Forms.Panel
        chkResAnt = New System.Windows.Forms.CheckBox
        mskFechaAntiguedad = New System.Windows.Forms.MaskedTextBox
        pnlTitulo = New System.Windows.Forms.Panel
        lblTitulo = New System.Windows.Forms.Label
        Label1 = New System.Windows.Forms.Label
        Label2 = New System.Windows.Forms.Label
        Label3 = New System.Windows.Forms.Label
        Label4 = New System.Windows.Forms.Label
        picFoto = New System.Windows.Forms.PictureBox
        btnFoto = New System.Windows.Forms.Button
        StatusBar1 = New System.Windows.Forms.StatusBar
        sbpEsc = New System.Windows.Forms.StatusBarPanel
        sbpMensajes = New System.Windows.Forms.StatusBarPanel
        pnlOpciones = New System.Windows.Forms.Panel
        btnGrabar = New System.Windows.Forms.Button
        btnCancelar = New System.Windows.Forms.Button
        txtClaveTrabajador = New System.Windows.Forms.TextBox
        txtPaterno = New System.Windows.Forms.TextBox
        txtMaterno = New System.Windows.Forms.TextBox
        txtNombre = New System.Windows.Forms.TextBox
        pnlEncabezado = New System.Windows.Forms.Panel
        tabDatos = New System.Windows.Forms.TabControl
        tpGeneral = New System.Windows.Forms.TabPage
        Label7 = New System.Windows.Forms.Label
        Label8 = New System.Windows.Forms.Label
        Label9 = New System.Windows.Forms.Label
        Label10 = New System.Windows.Forms.Label
        Label12 = New System.Windows.Forms.Label
        txtCompania = New System.Windows.Forms.TextBox
        txtSucursal = New System.Windows.Forms.TextBox
        txtDepto = New System.Windows.Forms.TextBox
        txtPuesto = New System.Windows.Forms.TextBox
        lblCompania = New System.Windows.Forms.Label
        lblSucursal = New System.Windows.Forms.Label
        lblDepto = New System.Windows.Forms.Label
        lblPuesto = New System.Windows.Forms.Label
        Label11 = New System.Windows.Forms.Label
        Label13 = New System.Windows.Forms.Label
        Label14 = New System.Windows.Forms.Label
        pnlLinea1 = New System.Windows.Forms.Panel
        Label15 = New System.Windows.Forms.Label
        Label16 = New System.Windows.Forms.Label
        Label17 = New System.Windows.Forms.Label
        Label24 = New System.Windows.Forms.Label
        txtSueldoDiario = New System.Windows.Forms.TextBox
        txtSueldoIntegrado = New System.Windows.Forms.TextBox
        txtSueldoVariable = New System.Windows.Forms.TextBox
        txtSueldoInfonavit = New System.Windows.Forms.TextBox
        lblClaveFactor = New System.Windows.Forms.Label
        lblTipoTrabajador = New System.Windows.Forms.Label
        lblClaveCentro = New System.Windows.Forms.Label
        lblDescTipoFactor = New System.Windows.Forms.Label
        lblDescTipoTrabajador = New System.Windows.Forms.Label
        lblDescCentro = New System.Windows.Forms.Label
        lblFactor = New System.Windows.Forms.Label
        tpRh = New System.Windows.Forms.TabPage
        Label18 = New System.Windows.Forms.Label
        Label19 = New System.Windows.Forms.Label
        Label20 = New System.Windows.Forms.Label
        Label21 = New System.Windows.Forms.Label
        Label22 = New System.Windows.Forms.Label
        ofdFotografia = New System.Windows.Forms.OpenFileDialog
        Label23 = New System.Windows.Forms.Label
        Label25 = New System.Windows.Forms.Label
        Panel1 = New System.Windows.Forms.Panel
        Label26 = New System.Windows.Forms.Label
        Label27 = New System.Windows.Forms.Label
        Label28 = New System.Windows.Forms.Label
        Label29 = New System.Windows.Forms.Label
        Label30 = New System.Windows.Forms.Label
        Label31 = New System.Windows.Forms.Label
        Label32 = New System.Windows.Forms.Label
        Label33 = New System.Windows.Forms.Label
        txtTelefono = New System.Windows.Forms.TextBox
        Label63 = New System.Windows.Forms.Label
        Label64 = New System.Windows.Forms.Label
        Label65 = New System.Windows.Forms.Label
        Label66 = New System.Windows.Forms.Label
        Label67 = New System.Windows.Forms.Label
        txtCredito = New System.Windows.Forms.TextBox
        txtValorCredito = New System.Windows.Forms.TextBox
        txtValorBimestre = New System.Windows.Forms.TextBox
        cmbTipoCredito = New System.Windows.Forms.ComboBox
        txtAportacionAdicional = New System.Windows.Forms.TextBox
        cmbTipoContrato = New System.Windows.Forms.ComboBox
        lnkAyuda = New System.Windows.Forms.LinkLabel
        tpNotas = New System.Windows.Forms.TabPage
        mskFechaAlta = New System.Windows.Forms.MaskedTextBox
        mskFechaIngreso = New System.Windows.Forms.MaskedTextBox
        mskFechaInicioCredito = New System.Windows.Forms.MaskedTextBox
        mskFechaOtorgaCredito = New System.Windows.Forms.MaskedTextBox
        mskTarjetaSalud = New System.Windows.Forms.MaskedTextBox
        mskFM3 = New System.Windows.Forms.MaskedTextBox
        tpAfiliatorios = New System.Windows.Forms.TabPage
        tpAusentismos = New System.Windows.Forms.TabPage
        lblFechaIngreso = New System.Windows.Forms.Label
        lblFechaAlta = New System.Windows.Forms.Label
        pnlContrato = New System.Windows.Forms.Panel
        pnlLine8 = New System.Windows.Forms.Panel
        Label5 = New System.Windows.Forms.Label
        Label6 = New System.Windows.Forms.Label
        Label68 = New System.Windows.Forms.Label
        Label69 = New System.Windows.Forms.Label
        Label70 = New System.Windows.Forms.Label
        lblContratoInicio = New System.Windows.Forms.Label
        lblContratoFin = New System.Windows.Forms.Label
        lblConratoDuracion = New System.Windows.Forms.Label
        pnlLine9 = New System.Windows.Forms.Panel
        lblContratoDias = New System.Windows.Forms.Label
        pnlLine10 = New System.Windows.Forms.Panel
        picContrato = New System.Windows.Forms.PictureBox
        mskFechaModificacion = New System.Windows.Forms.MaskedTextBox
        lblModificacion = New System.Windows.Forms.Label
        tpPension = New System.Windows.Forms.TabPage
        Label71 = New System.Windows.Forms.Label
        Label72 = New System.Windows.Forms.Label
        Label73 = New System.Windows.Forms.Label
        Label74 = New System.Windows.Forms.Label
        Label75 = New System.Windows.Forms.Label
        Label76 = New System.Windows.Forms.Label
        txtOficioPension = New System.Windows.Forms.TextBox
        mskInicioPension = New System.Windows.Forms.MaskedTextBox
        mskOtorgaPension = New System.Windows.Forms.MaskedTextBox
        txtValorPension = New System.Windows.Forms.TextBox
        cmbTipoPension = New System.Windows.Forms.ComboBox
        cmbTratamientoPension = New System.Windows.Forms.ComboBox
        lblCambioPuesto = New System.Windows.Forms.Label
        cmbCambioPuesto = New System.Windows.Forms.ComboBox
        picEstatusInactivo = New System.Windows.Forms.PictureBox
        picEstatusActivo = New System.Windows.Forms.PictureBox
        pnlAnexos = New System.Windows.Forms.Panel
        btnHistorial = New System.Windows.Forms.Button
        Label77 = New System.Windows.Forms.Label
        cmbCarrera = New System.Windows.Forms.ComboBox
        Label78 = New System.Windows.Forms.Label
        txtCelular = New System.Windows.Forms.TextBox
        Label79 = New System.Windows.Forms.Label
        txtOtroTel = New System.Windows.Forms.TextBox
        Label80 = New System.Windows.Forms.Label
        cmbtiposan = New System.Windows.Forms.ComboBox
        tpRequisitos = New System.Windows.Forms.TabPage
        cbActa = New System.Windows.Forms.CheckBox
        cbComprobante = New System.Windows.Forms.CheckBox
        cbConstancia = New System.Windows.Forms.CheckBox
        cbImss = New System.Windows.Forms.CheckBox
        cbCurp = New System.Windows.Forms.CheckBox
        cbRfc = New System.Windows.Forms.CheckBox
        cbFotos = New System.Windows.Forms.CheckBox
        cbTarjeta = New System.Windows.Forms.CheckBox
        cbCroc = New System.Windows.Forms.CheckBox
        cbAntecedentes = New System.Windows.Forms.CheckBox
        cbCartilla = New System.Windows.Forms.CheckBox
        cbLicencia = New System.Windows.Forms.CheckBox
        cbCredencial = New System.Windows.Forms.CheckBox
        Label81 = New System.Windows.Forms.Label
        cmbrequerido1 = New System.Windows.Forms.ComboBox
        cmbrequerido2 = New System.Windows.Forms.ComboBox
        cmbrequerido3 = New System.Windows.Forms.ComboBox
        cmbrequerido4 = New System.Windows.Forms.ComboBox
        cmbrequerido5 = New System.Windows.Forms.ComboBox
        Label82 = New System.Windows.Forms.Label
        txtPuntuacion = New System.Windows.Forms.TextBox
        tpBeneficiarios = New System.Windows.Forms.TabPage
        Label83 = New System.Windows.Forms.Label
        txtbeneficiario1 = New System.Windows.Forms.TextBox
        Label84 = New System.Windows.Forms.Label
        txtporcentaje1 = New System.Windows.Forms.TextBox
        txtporcentaje2 = New System.Windows.Forms.TextBox
        Label85 = New System.Windows.Forms.Label
        txtbeneficiario2 = New System.Windows.Forms.TextBox
        Label86 = New System.Windows.Forms.Label
        txtporcentaje3 = New System.Windows.Forms.TextBox
        Label87 = New System.Windows.Forms.Label
        txtbeneficiario3 = New System.Windows.Forms.TextBox
        Label88 = New System.Windows.Forms.Label
        txtporcentaje4 = New System.Windows.Forms.TextBox
        Label89 = New System.Windows.Forms.Label
        txtbeneficiario4 = New System.Windows.Forms.TextBox
        Label90 = New System.Windows.Forms.Label
        cbRetencion = New System.Windows.Forms.CheckBox
        cbLaborales = New System.Windows.Forms.CheckBox
        cmbrequerido6 = New System.Windows.Forms.ComboBox
        cbNogravidez = New System.Windows.Forms.CheckBox
        cbInduccion = New System.Windows.Forms.CheckBox
        cbPoliza = New System.Windows.Forms.CheckBox
        Label91 = New System.Windows.Forms.Label
        mskFM2 = New System.Windows.Forms.MaskedTextBox
        Label92 = New System.Windows.Forms.Label
        cmbdesplazado = New System.Windows.Forms.ComboBox
        btnGenerarRfc = New System.Windows.Forms.Button
        btnExtras = New System.Windows.Forms.Button
        btnInventarioRh = New System.Windows.Forms.Button
        Label93 = New System.Windows.Forms.Label
        cmbOmiteCalculo = New System.Windows.Forms.ComboBox
        Label94 = New System.Windows.Forms.Label
        lblAntFactor = New System.Windows.Forms.Label
        tpReloj = New System.Windows.Forms.TabPage
        Label95 = New System.Windows.Forms.Label
        cmbSupervisores = New System.Windows.Forms.ComboBox
        txtTurno = New System.Windows.Forms.TextBox
        Label36 = New System.Windows.Forms.Label
        cmbDescanso1 = New System.Windows.Forms.ComboBox
        cmbDescanso2 = New System.Windows.Forms.ComboBox
        Label42 = New System.Windows.Forms.Label
        Label43 = New System.Windows.Forms.Label
        ckbPagarPrimaDominical = New System.Windows.Forms.CheckBox
        ckbPagarFestivosTrabajados = New System.Windows.Forms.CheckBox
        ckbHorarioFlexible = New System.Windows.Forms.CheckBox
        ckbPagarHorasExtras = New System.Windows.Forms.CheckBox
        ckbRequiereChecar = New System.Windows.Forms.CheckBox
        ckbPermitirChecar = New System.Windows.Forms.CheckBox
        tpMovInfonavit = New System.Windows.Forms.TabPage
        Label96 = New System.Windows.Forms.Label
        txtLocalidad = New System.Windows.Forms.TextBox
        Label97 = New System.Windows.Forms.Label
        cmbBanco = New System.Windows.Forms.ComboBox
        tpResguardos = New System.Windows.Forms.TabPage
        GroupBox1 = New System.Windows.Forms.GroupBox
        Label98 = New System.Windows.Forms.Label
        txtVig_tarjeta = New System.Windows.Forms.TextBox
        Label99 = New System.Windows.Forms.Label
        cmbInstitutos = New System.Windows.Forms.ComboBox
        Label100 = New System.Windows.Forms.Label
        cmbEstadoNivel = New System.Windows.Forms.ComboBox
        Label101 = New System.Windows.Forms.Label
        txtNumTarjeta = New System.Windows.Forms.TextBox
        Label102 = New System.Windows.Forms.Label
        txtCorreoElectronico = New System.Windows.Forms.TextBox
        Label103 = New System.Windows.Forms.Label
        FontDialog1 = New System.Windows.Forms.FontDialog
        mskFechaBaja = New System.Windows.Forms.MaskedTextBox
        Panel5 = New System.Windows.Forms.Panel
        btnFile1 = New System.Windows.Forms.Button
        btnFile2 = New System.Windows.Forms.Button
        btnFile3 = New System.Windows.Forms.Button
        btnFile4 = New System.Windows.Forms.Button
        btnFile5 = New System.Windows.Forms.Button
        btnFile6 = New System.Windows.Forms.Button
        btnFile7 = New System.Windows.Forms.Button
        btnFile8 = New System.Windows.Forms.Button
        btnFile9 = New System.Windows.Forms.Button
        btnFile10 = New System.Windows.Forms.Button
        btnFile11 = New System.Windows.Forms.Button
        btnFile12 = New System.Windows.Forms.Button
        btnFile13 = New System.Windows.Forms.Button
        btnFile14 = New System.Windows.Forms.Button
        btnFile15 = New System.Windows.Forms.Button
        btnFile16 = New System.Windows.Forms.Button
        btnFile17 = New System.Windows.Forms.Button
        btnFile18 = New System.Windows.Forms.Button
        txtCalle = New System.Windows.Forms.TextBox
        txtColonia = New System.Windows.Forms.TextBox
        cmbEstado = New System.Windows.Forms.ComboBox
        txtNumero = New System.Windows.Forms.TextBox
        txtMunicipio = New System.Windows.Forms.TextBox
        txtCP = New System.Windows.Forms.TextBox
        dtpFechaNacimiento = New System.Windows.Forms.DateTimePicker
        cmbLugarNacimiento = New System.Windows.Forms.ComboBox
        txtPadre = New System.Windows.Forms.TextBox
        txtMadre = New System.Windows.Forms.TextBox
        cmbSexo = New System.Windows.Forms.ComboBox
        cmbEstadoCivil = New System.Windows.Forms.ComboBox
        txtNacionalidad = New System.Windows.Forms.TextBox
        cmbEscolaridad = New System.Windows.Forms.ComboBox
        tpNomina = New System.Windows.Forms.TabPage
        Label34 = New System.Windows.Forms.Label
        Label35 = New System.Windows.Forms.Label
        Label37 = New System.Windows.Forms.Label
        Label38 = New System.Windows.Forms.Label
        Label39 = New System.Windows.Forms.Label
        Label40 = New System.Windows.Forms.Label
        Label41 = New System.Windows.Forms.Label
        Label44 = New System.Windows.Forms.Label
        txtRFC = New System.Windows.Forms.TextBox
        cmbTipoNomina = New System.Windows.Forms.ComboBox
        cmbTipoPago = New System.Windows.Forms.ComboBox
        txtComisiones = New System.Windows.Forms.TextBox
        txtCuentaBanco = New System.Windows.Forms.TextBox
        cmbCuotaSindical = New System.Windows.Forms.ComboBox
        txtControlInterno = New System.Windows.Forms.TextBox
        tpExtras = New System.Windows.Forms.TabPage
        Label45 = New System.Windows.Forms.Label
        cmbCalcularNomina = New System.Windows.Forms.ComboBox
        Label46 = New System.Windows.Forms.Label
        Label47 = New System.Windows.Forms.Label
        Label48 = New System.Windows.Forms.Label
        Label49 = New System.Windows.Forms.Label
        Label50 = New System.Windows.Forms.Label
        pnlLinea4 = New System.Windows.Forms.Panel
        pnlLinea5 = New System.Windows.Forms.Panel
        Label51 = New System.Windows.Forms.Label
        Label52 = New System.Windows.Forms.Label
        cmbInduccion = New System.Windows.Forms.ComboBox
        txtLocker = New System.Windows.Forms.TextBox
        txtReferencia = New System.Windows.Forms.TextBox
        txtNombreAccidente = New System.Windows.Forms.TextBox
        txtTelefonoAccidente = New System.Windows.Forms.TextBox
        cmbDerechoPTU = New System.Windows.Forms.ComboBox
        tpImssInfonavit = New System.Windows.Forms.TabPage
        pnlLinea6 = New System.Windows.Forms.Panel
        Panel2 = New System.Windows.Forms.Panel
        Label53 = New System.Windows.Forms.Label
        Label54 = New System.Windows.Forms.Label
        Label55 = New System.Windows.Forms.Label
        Label56 = New System.Windows.Forms.Label
        Label57 = New System.Windows.Forms.Label
        Label58 = New System.Windows.Forms.Label
        Label60 = New System.Windows.Forms.Label
        Label61 = New System.Windows.Forms.Label
        Panel3 = New System.Windows.Forms.Panel
        Panel4 = New System.Windows.Forms.Panel
        Label59 = New System.Windows.Forms.Label
        txtAfiliacion = New System.Windows.Forms.TextBox
        txtCurp = New System.Windows.Forms.TextBox
        txtAfore = New System.Windows.Forms.TextBox
        cmbSemanaReducida = New System.Windows.Forms.ComboBox
        txtUnidadMedica = New System.Windows.Forms.TextBox
        Label62 = New System.Windows.Forms.Label
        SuspendLayout()
        Name = "NC100010"
        Text = "Captura de Trabajadores"
        ClientSize = New System.Drawing.Size(980, 640)
        KeyPreview = True
        StatusBar1.ShowPanels = True
        sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        sbpMensajes.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        StatusBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {sbpEsc, sbpMensajes})
        sbpEsc.Text = "Esc = Salir"
        Dim pnlLayoutHeader As New System.Windows.Forms.Panel With {.Dock = System.Windows.Forms.DockStyle.Top}
        Dim pnlLayoutButtons As New System.Windows.Forms.FlowLayoutPanel With {.Dock = System.Windows.Forms.DockStyle.Bottom, .Height = 34}
        Label108.Text = "Tiene notas"
        Label108.Location = New System.Drawing.Point(10, 10)
        Label108.AutoSize = True
        pnlLayoutHeader.Controls.Add(Label108)
        Label109.Text = "Empresa"
        Label109.Location = New System.Drawing.Point(336, 13)
        Label109.AutoSize = True
        pnlLayoutHeader.Controls.Add(Label109)
        cmbEmpresa.Location = New System.Drawing.Point(466, 10)
        cmbEmpresa.Size = New System.Drawing.Size(176, 20)
        pnlLayoutHeader.Controls.Add(cmbEmpresa)
        chkReqPersonal.Text = "Requisición de personal"
        chkReqPersonal.Location = New System.Drawing.Point(792, 10)
        chkReqPersonal.AutoSize = True
        pnlLayoutHeader.Controls.Add(chkReqPersonal)
        pnlLayoutHeader.Controls.Add(New System.Windows.Forms.Label With {.Text = "Titulo", .Location = New System.Drawing.Point(10, 41), .AutoSize = True})
        lblTitulo.Location = New System.Drawing.Point(140, 38)
        lblTitulo.Size = New System.Drawing.Size(176, 20)
        lblTitulo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        pnlLayoutHeader.Controls.Add(lblTitulo)
        picFoto.Location = New System.Drawing.Point(532, 38)
        picFoto.Size = New System.Drawing.Size(100, 100)
        picFoto.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        pnlLayoutHeader.Controls.Add(picFoto)
        btnFoto.Text = "Fotografía"
        btnFoto.Location = New System.Drawing.Point(792, 38)
        btnFoto.AutoSize = True
        pnlLayoutHeader.Controls.Add(btnFoto)
        pnlLayoutHeader.Controls.Add(New System.Windows.Forms.Label With {.Text = "Clave", .Location = New System.Drawing.Point(10, 69), .AutoSize = True})
        txtClaveTrabajador.Location = New System.Drawing.Point(140, 66)
        txtClaveTrabajador.Size = New System.Drawing.Size(176, 20)
        pnlLayoutHeader.Controls.Add(txtClaveTrabajador)
        pnlLayoutHeader.Controls.Add(New System.Windows.Forms.Label With {.Text = "Paterno", .Location = New System.Drawing.Point(336, 69), .AutoSize = True})
        txtPaterno.Location = New System.Drawing.Point(466, 66)
        txtPaterno.Size = New System.Drawing.Size(176, 20)
        pnlLayoutHeader.Controls.Add(txtPaterno)
        pnlLayoutHeader.Controls.Add(New System.Windows.Forms.Label With {.Text = "Materno", .Location = New System.Drawing.Point(662, 69), .AutoSize = True})
        txtMaterno.Location = New System.Drawing.Point(792, 66)
        txtMaterno.Size = New System.Drawing.Size(176, 20)
        pnlLayoutHeader.Controls.Add(txtMaterno)
        pnlLayoutHeader.Controls.Add(New System.Windows.Forms.Label With {.Text = "Nombre", .Location = New System.Drawing.Point(10, 97), .AutoSize = True})
        txtNombre.Location = New System.Drawing.Point(140, 94)
        txtNombre.Size = New System.Drawing.Size(176, 20)
        pnlLayoutHeader.Controls.Add(txtNombre)
        lnkAyuda.Text = "Ayuda"
        lnkAyuda.Location = New System.Drawing.Point(466, 94)
        lnkAyuda.AutoSize = True
        pnlLayoutHeader.Controls.Add(lnkAyuda)
        picEstatusInactivo.Location = New System.Drawing.Point(858, 94)
        picEstatusInactivo.Size = New System.Drawing.Size(100, 100)
        picEstatusInactivo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        pnlLayoutHeader.Controls.Add(picEstatusInactivo)
        picEstatusActivo.Location = New System.Drawing.Point(206, 122)
        picEstatusActivo.Size = New System.Drawing.Size(100, 100)
        picEstatusActivo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        pnlLayoutHeader.Controls.Add(picEstatusActivo)
        btnHistorial.Text = "Historial"
        btnHistorial.Location = New System.Drawing.Point(466, 122)
        btnHistorial.AutoSize = True
        pnlLayoutHeader.Controls.Add(btnHistorial)
        pnlLayoutHeader.Height = 154
        btnGrabar.Text = "Grabar"
        btnGrabar.AutoSize = True
        pnlLayoutButtons.Controls.Add(btnGrabar)
        btnCancelar.Text = "Cancelar"
        btnCancelar.AutoSize = True
        pnlLayoutButtons.Controls.Add(btnCancelar)
        tabDatos.Dock = System.Windows.Forms.DockStyle.Fill
        tpGeneral.Text = "General"
        tpGeneral.AutoScroll = True
        tabDatos.TabPages.Add(tpGeneral)
        tpGeneral.Controls.Add(New System.Windows.Forms.Label With {.Text = "Sueldo Mensual", .Location = New System.Drawing.Point(10, 13), .AutoSize = True})
        txtSueldoMensual.Location = New System.Drawing.Point(140, 10)
        txtSueldoMensual.Size = New System.Drawing.Size(176, 20)
        tpGeneral.Controls.Add(txtSueldoMensual)
        chkResAnt.Text = "Respetar antigüedad"
        chkResAnt.Location = New System.Drawing.Point(466, 10)
        chkResAnt.AutoSize = True
        tpGeneral.Controls.Add(chkResAnt)
        lblFecAntiguedad.Text = "Fecha antigüedad"
        lblFecAntiguedad.Location = New System.Drawing.Point(662, 13)
        lblFecAntiguedad.AutoSize = True
        tpGeneral.Controls.Add(lblFecAntiguedad)
        mskFechaAntiguedad.Location = New System.Drawing.Point(792, 10)
        mskFechaAntiguedad.Size = New System.Drawing.Size(176, 20)
        mskFechaAntiguedad.Mask = "00/00/0000"
        tpGeneral.Controls.Add(mskFechaAntiguedad)
        tpGeneral.Controls.Add(New System.Windows.Forms.Label With {.Text = "Compania", .Location = New System.Drawing.Point(10, 41), .AutoSize = True})
        txtCompania.Location = New System.Drawing.Point(140, 38)
        txtCompania.Size = New System.Drawing.Size(176, 20)
        tpGeneral.Controls.Add(txtCompania)
        tpGeneral.Controls.Add(New System.Windows.Forms.Label With {.Text = "Sucursal", .Location = New System.Drawing.Point(336, 41), .AutoSize = True})
        txtSucursal.Location = New System.Drawing.Point(466, 38)
        txtSucursal.Size = New System.Drawing.Size(176, 20)
        tpGeneral.Controls.Add(txtSucursal)
        tpGeneral.Controls.Add(New System.Windows.Forms.Label With {.Text = "Depto", .Location = New System.Drawing.Point(662, 41), .AutoSize = True})
        txtDepto.Location = New System.Drawing.Point(792, 38)
        txtDepto.Size = New System.Drawing.Size(176, 20)
        tpGeneral.Controls.Add(txtDepto)
        tpGeneral.Controls.Add(New System.Windows.Forms.Label With {.Text = "Puesto", .Location = New System.Drawing.Point(10, 69), .AutoSize = True})
        txtPuesto.Location = New System.Drawing.Point(140, 66)
        txtPuesto.Size = New System.Drawing.Size(176, 20)
        tpGeneral.Controls.Add(txtPuesto)
        tpGeneral.Controls.Add(New System.Windows.Forms.Label With {.Text = "Nombre empresa", .Location = New System.Drawing.Point(336, 69), .AutoSize = True})
        lblCompania.Location = New System.Drawing.Point(466, 66)
        lblCompania.Size = New System.Drawing.Size(176, 20)
        lblCompania.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        tpGeneral.Controls.Add(lblCompania)
        tpGeneral.Controls.Add(New System.Windows.Forms.Label With {.Text = "Nombre sucursal", .Location = New System.Drawing.Point(662, 69), .AutoSize = True})
        lblSucursal.Location = New System.Drawing.Point(792, 66)
        lblSucursal.Size = New System.Drawing.Size(176, 20)
        lblSucursal.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        tpGeneral.Controls.Add(lblSucursal)
        tpGeneral.Controls.Add(New System.Windows.Forms.Label With {.Text = "Nombre depto.", .Location = New System.Drawing.Point(10, 97), .AutoSize = True})
        lblDepto.Location = New System.Drawing.Point(140, 94)
        lblDepto.Size = New System.Drawing.Size(176, 20)
        lblDepto.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        tpGeneral.Controls.Add(lblDepto)
        tpGeneral.Controls.Add(New System.Windows.Forms.Label With {.Text = "Nombre puesto", .Location = New System.Drawing.Point(336, 97), .AutoSize = True})
        lblPuesto.Location = New System.Drawing.Point(466, 94)
        lblPuesto.Size = New System.Drawing.Size(176, 20)
        lblPuesto.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        tpGeneral.Controls.Add(lblPuesto)
        tpGeneral.Controls.Add(New System.Windows.Forms.Label With {.Text = "Sueldo Diario", .Location = New System.Drawing.Point(662, 97), .AutoSize = True})
        txtSueldoDiario.Location = New System.Drawing.Point(792, 94)
        txtSueldoDiario.Size = New System.Drawing.Size(176, 20)
        tpGeneral.Controls.Add(txtSueldoDiario)
        tpGeneral.Controls.Add(New System.Windows.Forms.Label With {.Text = "Sueldo Integrado", .Location = New System.Drawing.Point(10, 125), .AutoSize = True})
        txtSueldoIntegrado.Location = New System.Drawing.Point(140, 122)
        txtSueldoIntegrado.Size = New System.Drawing.Size(176, 20)
        tpGeneral.Controls.Add(txtSueldoIntegrado)
        tpGeneral.Controls.Add(New System.Windows.Forms.Label With {.Text = "Sueldo Variable", .Location = New System.Drawing.Point(336, 125), .AutoSize = True})
        txtSueldoVariable.Location = New System.Drawing.Point(466, 122)
        txtSueldoVariable.Size = New System.Drawing.Size(176, 20)
        tpGeneral.Controls.Add(txtSueldoVariable)
        tpGeneral.Controls.Add(New System.Windows.Forms.Label With {.Text = "Sueldo Infonavit", .Location = New System.Drawing.Point(662, 125), .AutoSize = True})
        txtSueldoInfonavit.Location = New System.Drawing.Point(792, 122)
        txtSueldoInfonavit.Size = New System.Drawing.Size(176, 20)
        tpGeneral.Controls.Add(txtSueldoInfonavit)
        tpGeneral.Controls.Add(New System.Windows.Forms.Label With {.Text = "Tipo factor", .Location = New System.Drawing.Point(10, 153), .AutoSize = True})
        lblClaveFactor.Location = New System.Drawing.Point(140, 150)
        lblClaveFactor.Size = New System.Drawing.Size(176, 20)
        lblClaveFactor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        tpGeneral.Controls.Add(lblClaveFactor)
        tpGeneral.Controls.Add(New System.Windows.Forms.Label With {.Text = "Tipo trabajador", .Location = New System.Drawing.Point(336, 153), .AutoSize = True})
        lblTipoTrabajador.Location = New System.Drawing.Point(466, 150)
        lblTipoTrabajador.Size = New System.Drawing.Size(176, 20)
        lblTipoTrabajador.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        tpGeneral.Controls.Add(lblTipoTrabajador)
        tpGeneral.Controls.Add(New System.Windows.Forms.Label With {.Text = "Centro de costo", .Location = New System.Drawing.Point(662, 153), .AutoSize = True})
        lblClaveCentro.Location = New System.Drawing.Point(792, 150)
        lblClaveCentro.Size = New System.Drawing.Size(176, 20)
        lblClaveCentro.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        tpGeneral.Controls.Add(lblClaveCentro)
        tpGeneral.Controls.Add(New System.Windows.Forms.Label With {.Text = "Descripción factor", .Location = New System.Drawing.Point(10, 181), .AutoSize = True})
        lblDescTipoFactor.Location = New System.Drawing.Point(140, 178)
        lblDescTipoFactor.Size = New System.Drawing.Size(176, 20)
        lblDescTipoFactor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        tpGeneral.Controls.Add(lblDescTipoFactor)
        tpGeneral.Controls.Add(New System.Windows.Forms.Label With {.Text = "Descripción tipo", .Location = New System.Drawing.Point(336, 181), .AutoSize = True})
        lblDescTipoTrabajador.Location = New System.Drawing.Point(466, 178)
        lblDescTipoTrabajador.Size = New System.Drawing.Size(176, 20)
        lblDescTipoTrabajador.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        tpGeneral.Controls.Add(lblDescTipoTrabajador)
        tpGeneral.Controls.Add(New System.Windows.Forms.Label With {.Text = "Descripción centro", .Location = New System.Drawing.Point(662, 181), .AutoSize = True})
        lblDescCentro.Location = New System.Drawing.Point(792, 178)
        lblDescCentro.Size = New System.Drawing.Size(176, 20)
        lblDescCentro.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        tpGeneral.Controls.Add(lblDescCentro)
        tpGeneral.Controls.Add(New System.Windows.Forms.Label With {.Text = "Factor", .Location = New System.Drawing.Point(10, 209), .AutoSize = True})
        lblFactor.Location = New System.Drawing.Point(140, 206)
        lblFactor.Size = New System.Drawing.Size(176, 20)
        lblFactor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        tpGeneral.Controls.Add(lblFactor)
        lblFechaAlta.Text = "Fecha alta"
        lblFechaAlta.Location = New System.Drawing.Point(336, 209)
        lblFechaAlta.AutoSize = True
        tpGeneral.Controls.Add(lblFechaAlta)
        mskFechaAlta.Location = New System.Drawing.Point(466, 206)
        mskFechaAlta.Size = New System.Drawing.Size(176, 20)
        mskFechaAlta.Mask = "00/00/0000"
        tpGeneral.Controls.Add(mskFechaAlta)
        lblFechaIngreso.Text = "Fecha reingreso"
        lblFechaIngreso.Location = New System.Drawing.Point(662, 209)
        lblFechaIngreso.AutoSize = True
        tpGeneral.Controls.Add(lblFechaIngreso)
        mskFechaIngreso.Location = New System.Drawing.Point(792, 206)
        mskFechaIngreso.Size = New System.Drawing.Size(176, 20)
        mskFechaIngreso.Mask = "00/00/0000"
        tpGeneral.Controls.Add(mskFechaIngreso)
        tpGeneral.Controls.Add(New System.Windows.Forms.Label With {.Text = "Inicio contrato", .Location = New System.Drawing.Point(10, 237), .AutoSize = True})
        lblContratoInicio.Location = New System.Drawing.Point(140, 234)
        lblContratoInicio.Size = New System.Drawing.Size(176, 20)
        lblContratoInicio.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        tpGeneral.Controls.Add(lblContratoInicio)
        tpGeneral.Controls.Add(New System.Windows.Forms.Label With {.Text = "Fin contrato", .Location = New System.Drawing.Point(336, 237), .AutoSize = True})
        lblContratoFin.Location = New System.Drawing.Point(466, 234)
        lblContratoFin.Size = New System.Drawing.Size(176, 20)
        lblContratoFin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        tpGeneral.Controls.Add(lblContratoFin)
        tpGeneral.Controls.Add(New System.Windows.Forms.Label With {.Text = "Duración", .Location = New System.Drawing.Point(662, 237), .AutoSize = True})
        lblConratoDuracion.Location = New System.Drawing.Point(792, 234)
        lblConratoDuracion.Size = New System.Drawing.Size(176, 20)
        lblConratoDuracion.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        tpGeneral.Controls.Add(lblConratoDuracion)
        tpGeneral.Controls.Add(New System.Windows.Forms.Label With {.Text = "Días transcurridos", .Location = New System.Drawing.Point(10, 265), .AutoSize = True})
        lblContratoDias.Location = New System.Drawing.Point(140, 262)
        lblContratoDias.Size = New System.Drawing.Size(176, 20)
        lblContratoDias.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        tpGeneral.Controls.Add(lblContratoDias)
        picContrato.Location = New System.Drawing.Point(532, 262)
        picContrato.Size = New System.Drawing.Size(100, 100)
        picContrato.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        tpGeneral.Controls.Add(picContrato)
        lblModificacion.Text = "Fecha modificación"
        lblModificacion.Location = New System.Drawing.Point(662, 265)
        lblModificacion.AutoSize = True
        lblModificacion.Visible = False
        tpGeneral.Controls.Add(lblModificacion)
        mskFechaModificacion.Location = New System.Drawing.Point(792, 262)
        mskFechaModificacion.Size = New System.Drawing.Size(176, 20)
        mskFechaModificacion.Mask = "00/00/0000"
        mskFechaModificacion.Visible = False
        tpGeneral.Controls.Add(mskFechaModificacion)
        lblCambioPuesto.Text = "Causa del cambio"
        lblCambioPuesto.Location = New System.Drawing.Point(10, 293)
        lblCambioPuesto.AutoSize = True
        lblCambioPuesto.Visible = False
        tpGeneral.Controls.Add(lblCambioPuesto)
        cmbCambioPuesto.Location = New System.Drawing.Point(140, 290)
        cmbCambioPuesto.Size = New System.Drawing.Size(176, 20)
        cmbCambioPuesto.Visible = False
        tpGeneral.Controls.Add(cmbCambioPuesto)
        tpGeneral.Controls.Add(New System.Windows.Forms.Label With {.Text = "Antigüedad factor", .Location = New System.Drawing.Point(336, 293), .AutoSize = True})
        lblAntFactor.Location = New System.Drawing.Point(466, 290)
        lblAntFactor.Size = New System.Drawing.Size(176, 20)
        lblAntFactor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        tpGeneral.Controls.Add(lblAntFactor)
        tpGeneral.Controls.Add(New System.Windows.Forms.Label With {.Text = "Fecha Baja", .Location = New System.Drawing.Point(662, 293), .AutoSize = True})
        mskFechaBaja.Location = New System.Drawing.Point(792, 290)
        mskFechaBaja.Size = New System.Drawing.Size(176, 20)
        mskFechaBaja.Mask = "00/00/0000"
        tpGeneral.Controls.Add(mskFechaBaja)
        tpRh.Text = "Recursos Humanos"
        tpRh.AutoScroll = True
        tabDatos.TabPages.Add(tpRh)
        tpRh.Controls.Add(New System.Windows.Forms.Label With {.Text = "Telefono", .Location = New System.Drawing.Point(10, 13), .AutoSize = True})
        txtTelefono.Location = New System.Drawing.Point(140, 10)
        txtTelefono.Size = New System.Drawing.Size(176, 20)
        tpRh.Controls.Add(txtTelefono)
        tpRh.Controls.Add(New System.Windows.Forms.Label With {.Text = "Carrera", .Location = New System.Drawing.Point(336, 13), .AutoSize = True})
        cmbCarrera.Location = New System.Drawing.Point(466, 10)
        cmbCarrera.Size = New System.Drawing.Size(176, 20)
        tpRh.Controls.Add(cmbCarrera)
        tpRh.Controls.Add(New System.Windows.Forms.Label With {.Text = "Celular", .Location = New System.Drawing.Point(662, 13), .AutoSize = True})
        txtCelular.Location = New System.Drawing.Point(792, 10)
        txtCelular.Size = New System.Drawing.Size(176, 20)
        tpRh.Controls.Add(txtCelular)
        tpRh.Controls.Add(New System.Windows.Forms.Label With {.Text = "Otro teléfono", .Location = New System.Drawing.Point(10, 41), .AutoSize = True})
        txtOtroTel.Location = New System.Drawing.Point(140, 38)
        txtOtroTel.Size = New System.Drawing.Size(176, 20)
        tpRh.Controls.Add(txtOtroTel)
        btnExtras.Text = "Datos extras"
        btnExtras.Location = New System.Drawing.Point(466, 38)
        btnExtras.AutoSize = True
        tpRh.Controls.Add(btnExtras)
        btnInventarioRh.Text = "Inventario RH"
        btnInventarioRh.Location = New System.Drawing.Point(792, 38)
        btnInventarioRh.AutoSize = True
        tpRh.Controls.Add(btnInventarioRh)
        tpRh.Controls.Add(New System.Windows.Forms.Label With {.Text = "Localidad", .Location = New System.Drawing.Point(10, 69), .AutoSize = True})
        txtLocalidad.Location = New System.Drawing.Point(140, 66)
        txtLocalidad.Size = New System.Drawing.Size(176, 20)
        tpRh.Controls.Add(txtLocalidad)
        tpRh.Controls.Add(New System.Windows.Forms.Label With {.Text = "Institutos", .Location = New System.Drawing.Point(336, 69), .AutoSize = True})
        cmbInstitutos.Location = New System.Drawing.Point(466, 66)
        cmbInstitutos.Size = New System.Drawing.Size(176, 20)
        tpRh.Controls.Add(cmbInstitutos)
        tpRh.Controls.Add(New System.Windows.Forms.Label With {.Text = "Estado Nivel", .Location = New System.Drawing.Point(662, 69), .AutoSize = True})
        cmbEstadoNivel.Location = New System.Drawing.Point(792, 66)
        cmbEstadoNivel.Size = New System.Drawing.Size(176, 20)
        tpRh.Controls.Add(cmbEstadoNivel)
        tpRh.Controls.Add(New System.Windows.Forms.Label With {.Text = "Correo Electronico", .Location = New System.Drawing.Point(10, 97), .AutoSize = True})
        txtCorreoElectronico.Location = New System.Drawing.Point(140, 94)
        txtCorreoElectronico.Size = New System.Drawing.Size(176, 20)
        tpRh.Controls.Add(txtCorreoElectronico)
        tpRh.Controls.Add(New System.Windows.Forms.Label With {.Text = "Calle", .Location = New System.Drawing.Point(336, 97), .AutoSize = True})
        txtCalle.Location = New System.Drawing.Point(466, 94)
        txtCalle.Size = New System.Drawing.Size(176, 20)
        tpRh.Controls.Add(txtCalle)
        tpRh.Controls.Add(New System.Windows.Forms.Label With {.Text = "Colonia", .Location = New System.Drawing.Point(662, 97), .AutoSize = True})
        txtColonia.Location = New System.Drawing.Point(792, 94)
        txtColonia.Size = New System.Drawing.Size(176, 20)
        tpRh.Controls.Add(txtColonia)
        tpRh.Controls.Add(New System.Windows.Forms.Label With {.Text = "Estado", .Location = New System.Drawing.Point(10, 125), .AutoSize = True})
        cmbEstado.Location = New System.Drawing.Point(140, 122)
        cmbEstado.Size = New System.Drawing.Size(176, 20)
        tpRh.Controls.Add(cmbEstado)
        tpRh.Controls.Add(New System.Windows.Forms.Label With {.Text = "Numero", .Location = New System.Drawing.Point(336, 125), .AutoSize = True})
        txtNumero.Location = New System.Drawing.Point(466, 122)
        txtNumero.Size = New System.Drawing.Size(176, 20)
        tpRh.Controls.Add(txtNumero)
        tpRh.Controls.Add(New System.Windows.Forms.Label With {.Text = "Municipio", .Location = New System.Drawing.Point(662, 125), .AutoSize = True})
        txtMunicipio.Location = New System.Drawing.Point(792, 122)
        txtMunicipio.Size = New System.Drawing.Size(176, 20)
        tpRh.Controls.Add(txtMunicipio)
        tpRh.Controls.Add(New System.Windows.Forms.Label With {.Text = "C.P.", .Location = New System.Drawing.Point(10, 153), .AutoSize = True})
        txtCP.Location = New System.Drawing.Point(140, 150)
        txtCP.Size = New System.Drawing.Size(176, 20)
        tpRh.Controls.Add(txtCP)
        tpRh.Controls.Add(New System.Windows.Forms.Label With {.Text = "Fecha Nacimiento", .Location = New System.Drawing.Point(336, 153), .AutoSize = True})
        dtpFechaNacimiento.Location = New System.Drawing.Point(466, 150)
        dtpFechaNacimiento.Size = New System.Drawing.Size(176, 20)
        dtpFechaNacimiento.Format = System.Windows.Forms.DateTimePickerFormat.Short
        tpRh.Controls.Add(dtpFechaNacimiento)
        tpRh.Controls.Add(New System.Windows.Forms.Label With {.Text = "Lugar Nacimiento", .Location = New System.Drawing.Point(662, 153), .AutoSize = True})
        cmbLugarNacimiento.Location = New System.Drawing.Point(792, 150)
        cmbLugarNacimiento.Size = New System.Drawing.Size(176, 20)
        tpRh.Controls.Add(cmbLugarNacimiento)
        tpRh.Controls.Add(New System.Windows.Forms.Label With {.Text = "Padre", .Location = New System.Drawing.Point(10, 181), .AutoSize = True})
        txtPadre.Location = New System.Drawing.Point(140, 178)
        txtPadre.Size = New System.Drawing.Size(176, 20)
        tpRh.Controls.Add(txtPadre)
        tpRh.Controls.Add(New System.Windows.Forms.Label With {.Text = "Madre", .Location = New System.Drawing.Point(336, 181), .AutoSize = True})
        txtMadre.Location = New System.Drawing.Point(466, 178)
        txtMadre.Size = New System.Drawing.Size(176, 20)
        tpRh.Controls.Add(txtMadre)
        tpRh.Controls.Add(New System.Windows.Forms.Label With {.Text = "Sexo", .Location = New System.Drawing.Point(662, 181), .AutoSize = True})
        cmbSexo.Location = New System.Drawing.Point(792, 178)
        cmbSexo.Size = New System.Drawing.Size(176, 20)
        cmbSexo.Items.AddRange(New Object() {"MASCULINO", "FEMENINO"})
        cmbSexo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        tpRh.Controls.Add(cmbSexo)
        tpRh.Controls.Add(New System.Windows.Forms.Label With {.Text = "Estado Civil", .Location = New System.Drawing.Point(10, 209), .AutoSize = True})
        cmbEstadoCivil.Location = New System.Drawing.Point(140, 206)
        cmbEstadoCivil.Size = New System.Drawing.Size(176, 20)
        cmbEstadoCivil.Items.AddRange(New Object() {"SOLTERO", "CASADO", "DIVORCIADO", "VIUDO", "UNION LIBRE"})
        cmbEstadoCivil.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        tpRh.Controls.Add(cmbEstadoCivil)
        tpRh.Controls.Add(New System.Windows.Forms.Label With {.Text = "Nacionalidad", .Location = New System.Drawing.Point(336, 209), .AutoSize = True})
        txtNacionalidad.Location = New System.Drawing.Point(466, 206)
        txtNacionalidad.Size = New System.Drawing.Size(176, 20)
        tpRh.Controls.Add(txtNacionalidad)
        tpRh.Controls.Add(New System.Windows.Forms.Label With {.Text = "Escolaridad", .Location = New System.Drawing.Point(662, 209), .AutoSize = True})
        cmbEscolaridad.Location = New System.Drawing.Point(792, 206)
        cmbEscolaridad.Size = New System.Drawing.Size(176, 20)
        tpRh.Controls.Add(cmbEscolaridad)
        tpNomina.Text = "Nómina"
        tpNomina.AutoScroll = True
        tabDatos.TabPages.Add(tpNomina)
        tpNomina.Controls.Add(New System.Windows.Forms.Label With {.Text = "CLABE", .Location = New System.Drawing.Point(10, 13), .AutoSize = True})
        txtCLABE.Location = New System.Drawing.Point(140, 10)
        txtCLABE.Size = New System.Drawing.Size(176, 20)
        tpNomina.Controls.Add(txtCLABE)
        tpNomina.Controls.Add(New System.Windows.Forms.Label With {.Text = "Jornada", .Location = New System.Drawing.Point(336, 13), .AutoSize = True})
        cmbJornada.Location = New System.Drawing.Point(466, 10)
        cmbJornada.Size = New System.Drawing.Size(176, 20)
        tpNomina.Controls.Add(cmbJornada)
        tpNomina.Controls.Add(New System.Windows.Forms.Label With {.Text = "Regimen", .Location = New System.Drawing.Point(662, 13), .AutoSize = True})
        cmbRegimen.Location = New System.Drawing.Point(792, 10)
        cmbRegimen.Size = New System.Drawing.Size(176, 20)
        tpNomina.Controls.Add(cmbRegimen)
        btnGenerarRfc.Text = "Generar RFC"
        btnGenerarRfc.Location = New System.Drawing.Point(140, 38)
        btnGenerarRfc.AutoSize = True
        tpNomina.Controls.Add(btnGenerarRfc)
        tpNomina.Controls.Add(New System.Windows.Forms.Label With {.Text = "Omite Calculo", .Location = New System.Drawing.Point(336, 41), .AutoSize = True})
        cmbOmiteCalculo.Location = New System.Drawing.Point(466, 38)
        cmbOmiteCalculo.Size = New System.Drawing.Size(176, 20)
        cmbOmiteCalculo.Items.AddRange(New Object() {"NO", "SI"})
        cmbOmiteCalculo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        tpNomina.Controls.Add(cmbOmiteCalculo)
        tpNomina.Controls.Add(New System.Windows.Forms.Label With {.Text = "Banco", .Location = New System.Drawing.Point(662, 41), .AutoSize = True})
        cmbBanco.Location = New System.Drawing.Point(792, 38)
        cmbBanco.Size = New System.Drawing.Size(176, 20)
        tpNomina.Controls.Add(cmbBanco)
        tpNomina.Controls.Add(New System.Windows.Forms.Label With {.Text = "Vigencia tarjeta", .Location = New System.Drawing.Point(10, 69), .AutoSize = True})
        txtVig_tarjeta.Location = New System.Drawing.Point(140, 66)
        txtVig_tarjeta.Size = New System.Drawing.Size(176, 20)
        tpNomina.Controls.Add(txtVig_tarjeta)
        tpNomina.Controls.Add(New System.Windows.Forms.Label With {.Text = "Num Tarjeta", .Location = New System.Drawing.Point(336, 69), .AutoSize = True})
        txtNumTarjeta.Location = New System.Drawing.Point(466, 66)
        txtNumTarjeta.Size = New System.Drawing.Size(176, 20)
        tpNomina.Controls.Add(txtNumTarjeta)
        tpNomina.Controls.Add(New System.Windows.Forms.Label With {.Text = "RFC", .Location = New System.Drawing.Point(662, 69), .AutoSize = True})
        txtRFC.Location = New System.Drawing.Point(792, 66)
        txtRFC.Size = New System.Drawing.Size(176, 20)
        tpNomina.Controls.Add(txtRFC)
        tpNomina.Controls.Add(New System.Windows.Forms.Label With {.Text = "Tipo Nomina", .Location = New System.Drawing.Point(10, 97), .AutoSize = True})
        cmbTipoNomina.Location = New System.Drawing.Point(140, 94)
        cmbTipoNomina.Size = New System.Drawing.Size(176, 20)
        tpNomina.Controls.Add(cmbTipoNomina)
        tpNomina.Controls.Add(New System.Windows.Forms.Label With {.Text = "Tipo Pago", .Location = New System.Drawing.Point(336, 97), .AutoSize = True})
        cmbTipoPago.Location = New System.Drawing.Point(466, 94)
        cmbTipoPago.Size = New System.Drawing.Size(176, 20)
        tpNomina.Controls.Add(cmbTipoPago)
        tpNomina.Controls.Add(New System.Windows.Forms.Label With {.Text = "Comisiones", .Location = New System.Drawing.Point(662, 97), .AutoSize = True})
        txtComisiones.Location = New System.Drawing.Point(792, 94)
        txtComisiones.Size = New System.Drawing.Size(176, 20)
        tpNomina.Controls.Add(txtComisiones)
        tpNomina.Controls.Add(New System.Windows.Forms.Label With {.Text = "Cuenta Banco", .Location = New System.Drawing.Point(10, 125), .AutoSize = True})
        txtCuentaBanco.Location = New System.Drawing.Point(140, 122)
        txtCuentaBanco.Size = New System.Drawing.Size(176, 20)
        tpNomina.Controls.Add(txtCuentaBanco)
        tpNomina.Controls.Add(New System.Windows.Forms.Label With {.Text = "Cuota Sindical", .Location = New System.Drawing.Point(336, 125), .AutoSize = True})
        cmbCuotaSindical.Location = New System.Drawing.Point(466, 122)
        cmbCuotaSindical.Size = New System.Drawing.Size(176, 20)
        cmbCuotaSindical.Items.AddRange(New Object() {"NO", "SI"})
        cmbCuotaSindical.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        tpNomina.Controls.Add(cmbCuotaSindical)
        tpNomina.Controls.Add(New System.Windows.Forms.Label With {.Text = "Control Interno", .Location = New System.Drawing.Point(662, 125), .AutoSize = True})
        txtControlInterno.Location = New System.Drawing.Point(792, 122)
        txtControlInterno.Size = New System.Drawing.Size(176, 20)
        tpNomina.Controls.Add(txtControlInterno)
        tpNomina.Controls.Add(New System.Windows.Forms.Label With {.Text = "Calcular Nomina", .Location = New System.Drawing.Point(10, 153), .AutoSize = True})
        cmbCalcularNomina.Location = New System.Drawing.Point(140, 150)
        cmbCalcularNomina.Size = New System.Drawing.Size(176, 20)
        cmbCalcularNomina.Items.AddRange(New Object() {"NO", "SI"})
        cmbCalcularNomina.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        tpNomina.Controls.Add(cmbCalcularNomina)
        tpNomina.Controls.Add(New System.Windows.Forms.Label With {.Text = "Derecho PTU", .Location = New System.Drawing.Point(336, 153), .AutoSize = True})
        cmbDerechoPTU.Location = New System.Drawing.Point(466, 150)
        cmbDerechoPTU.Size = New System.Drawing.Size(176, 20)
        cmbDerechoPTU.Items.AddRange(New Object() {"NO", "SI"})
        cmbDerechoPTU.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        tpNomina.Controls.Add(cmbDerechoPTU)
        tpImssInfonavit.Text = "IMSS / Infonavit"
        tpImssInfonavit.AutoScroll = True
        tabDatos.TabPages.Add(tpImssInfonavit)
        tpImssInfonavit.Controls.Add(New System.Windows.Forms.Label With {.Text = "Credito", .Location = New System.Drawing.Point(10, 13), .AutoSize = True})
        txtCredito.Location = New System.Drawing.Point(140, 10)
        txtCredito.Size = New System.Drawing.Size(176, 20)
        tpImssInfonavit.Controls.Add(txtCredito)
        tpImssInfonavit.Controls.Add(New System.Windows.Forms.Label With {.Text = "Valor Credito", .Location = New System.Drawing.Point(336, 13), .AutoSize = True})
        txtValorCredito.Location = New System.Drawing.Point(466, 10)
        txtValorCredito.Size = New System.Drawing.Size(176, 20)
        tpImssInfonavit.Controls.Add(txtValorCredito)
        tpImssInfonavit.Controls.Add(New System.Windows.Forms.Label With {.Text = "Valor Bimestre", .Location = New System.Drawing.Point(662, 13), .AutoSize = True})
        txtValorBimestre.Location = New System.Drawing.Point(792, 10)
        txtValorBimestre.Size = New System.Drawing.Size(176, 20)
        tpImssInfonavit.Controls.Add(txtValorBimestre)
        tpImssInfonavit.Controls.Add(New System.Windows.Forms.Label With {.Text = "Tipo Credito", .Location = New System.Drawing.Point(10, 41), .AutoSize = True})
        cmbTipoCredito.Location = New System.Drawing.Point(140, 38)
        cmbTipoCredito.Size = New System.Drawing.Size(176, 20)
        cmbTipoCredito.Items.AddRange(New Object() {"NINGUNO", "PORCENTAJE", "CUOTA FIJA", "VECES SALARIO MINIMO"})
        cmbTipoCredito.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        tpImssInfonavit.Controls.Add(cmbTipoCredito)
        tpImssInfonavit.Controls.Add(New System.Windows.Forms.Label With {.Text = "Aportacion Adicional", .Location = New System.Drawing.Point(336, 41), .AutoSize = True})
        txtAportacionAdicional.Location = New System.Drawing.Point(466, 38)
        txtAportacionAdicional.Size = New System.Drawing.Size(176, 20)
        tpImssInfonavit.Controls.Add(txtAportacionAdicional)
        tpImssInfonavit.Controls.Add(New System.Windows.Forms.Label With {.Text = "Tipo Contrato", .Location = New System.Drawing.Point(662, 41), .AutoSize = True})
        cmbTipoContrato.Location = New System.Drawing.Point(792, 38)
        cmbTipoContrato.Size = New System.Drawing.Size(176, 20)
        cmbTipoContrato.Items.AddRange(New Object() {"TEMPORAL", "PERMANENTE", "INDETERMINADO"})
        cmbTipoContrato.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        tpImssInfonavit.Controls.Add(cmbTipoContrato)
        tpImssInfonavit.Controls.Add(New System.Windows.Forms.Label With {.Text = "Fecha Inicio Credito", .Location = New System.Drawing.Point(10, 69), .AutoSize = True})
        mskFechaInicioCredito.Location = New System.Drawing.Point(140, 66)
        mskFechaInicioCredito.Size = New System.Drawing.Size(176, 20)
        mskFechaInicioCredito.Mask = "00/00/0000"
        tpImssInfonavit.Controls.Add(mskFechaInicioCredito)
        tpImssInfonavit.Controls.Add(New System.Windows.Forms.Label With {.Text = "Fecha Otorga Credito", .Location = New System.Drawing.Point(336, 69), .AutoSize = True})
        mskFechaOtorgaCredito.Location = New System.Drawing.Point(466, 66)
        mskFechaOtorgaCredito.Size = New System.Drawing.Size(176, 20)
        mskFechaOtorgaCredito.Mask = "00/00/0000"
        tpImssInfonavit.Controls.Add(mskFechaOtorgaCredito)
        tpImssInfonavit.Controls.Add(New System.Windows.Forms.Label With {.Text = "Afiliacion", .Location = New System.Drawing.Point(662, 69), .AutoSize = True})
        txtAfiliacion.Location = New System.Drawing.Point(792, 66)
        txtAfiliacion.Size = New System.Drawing.Size(176, 20)
        tpImssInfonavit.Controls.Add(txtAfiliacion)
        tpImssInfonavit.Controls.Add(New System.Windows.Forms.Label With {.Text = "Curp", .Location = New System.Drawing.Point(10, 97), .AutoSize = True})
        txtCurp.Location = New System.Drawing.Point(140, 94)
        txtCurp.Size = New System.Drawing.Size(176, 20)
        tpImssInfonavit.Controls.Add(txtCurp)
        tpImssInfonavit.Controls.Add(New System.Windows.Forms.Label With {.Text = "Afore", .Location = New System.Drawing.Point(336, 97), .AutoSize = True})
        txtAfore.Location = New System.Drawing.Point(466, 94)
        txtAfore.Size = New System.Drawing.Size(176, 20)
        tpImssInfonavit.Controls.Add(txtAfore)
        tpImssInfonavit.Controls.Add(New System.Windows.Forms.Label With {.Text = "Semana Reducida", .Location = New System.Drawing.Point(662, 97), .AutoSize = True})
        cmbSemanaReducida.Location = New System.Drawing.Point(792, 94)
        cmbSemanaReducida.Size = New System.Drawing.Size(176, 20)
        cmbSemanaReducida.Items.AddRange(New Object() {"NO", "SI"})
        cmbSemanaReducida.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        tpImssInfonavit.Controls.Add(cmbSemanaReducida)
        tpImssInfonavit.Controls.Add(New System.Windows.Forms.Label With {.Text = "Unidad Medica", .Location = New System.Drawing.Point(10, 125), .AutoSize = True})
        txtUnidadMedica.Location = New System.Drawing.Point(140, 122)
        txtUnidadMedica.Size = New System.Drawing.Size(176, 20)
        tpImssInfonavit.Controls.Add(txtUnidadMedica)
        tpExtras.Text = "Datos Extras"
        tpExtras.AutoScroll = True
        tabDatos.TabPages.Add(tpExtras)
        tpExtras.Controls.Add(New System.Windows.Forms.Label With {.Text = "Tarjeta Salud", .Location = New System.Drawing.Point(10, 13), .AutoSize = True})
        mskTarjetaSalud.Location = New System.Drawing.Point(140, 10)
        mskTarjetaSalud.Size = New System.Drawing.Size(176, 20)
        mskTarjetaSalud.Mask = "00/00/0000"
        tpExtras.Controls.Add(mskTarjetaSalud)
        tpExtras.Controls.Add(New System.Windows.Forms.Label With {.Text = "Vencimiento FM3", .Location = New System.Drawing.Point(336, 13), .AutoSize = True})
        mskFM3.Location = New System.Drawing.Point(466, 10)
        mskFM3.Size = New System.Drawing.Size(176, 20)
        mskFM3.Mask = "00/00/0000"
        tpExtras.Controls.Add(mskFM3)
        tpExtras.Controls.Add(New System.Windows.Forms.Label With {.Text = "Tipo de sangre", .Location = New System.Drawing.Point(662, 13), .AutoSize = True})
        cmbtiposan.Location = New System.Drawing.Point(792, 10)
        cmbtiposan.Size = New System.Drawing.Size(176, 20)
        cmbtiposan.Items.AddRange(New Object() {"O+", "O-", "A+", "A-", "B+", "B-", "AB+", "AB-"})
        cmbtiposan.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        tpExtras.Controls.Add(cmbtiposan)
        tpExtras.Controls.Add(New System.Windows.Forms.Label With {.Text = "Puntuacion", .Location = New System.Drawing.Point(10, 41), .AutoSize = True})
        txtPuntuacion.Location = New System.Drawing.Point(140, 38)
        txtPuntuacion.Size = New System.Drawing.Size(176, 20)
        tpExtras.Controls.Add(txtPuntuacion)
        tpExtras.Controls.Add(New System.Windows.Forms.Label With {.Text = "Vencimiento FM2", .Location = New System.Drawing.Point(336, 41), .AutoSize = True})
        mskFM2.Location = New System.Drawing.Point(466, 38)
        mskFM2.Size = New System.Drawing.Size(176, 20)
        mskFM2.Mask = "00/00/0000"
        tpExtras.Controls.Add(mskFM2)
        tpExtras.Controls.Add(New System.Windows.Forms.Label With {.Text = "Desplazado", .Location = New System.Drawing.Point(662, 41), .AutoSize = True})
        cmbdesplazado.Location = New System.Drawing.Point(792, 38)
        cmbdesplazado.Size = New System.Drawing.Size(176, 20)
        cmbdesplazado.Items.AddRange(New Object() {"SI", "NO"})
        cmbdesplazado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        tpExtras.Controls.Add(cmbdesplazado)
        tpExtras.Controls.Add(New System.Windows.Forms.Label With {.Text = "Induccion", .Location = New System.Drawing.Point(10, 69), .AutoSize = True})
        cmbInduccion.Location = New System.Drawing.Point(140, 66)
        cmbInduccion.Size = New System.Drawing.Size(176, 20)
        cmbInduccion.Items.AddRange(New Object() {"NO", "SI"})
        cmbInduccion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        tpExtras.Controls.Add(cmbInduccion)
        tpExtras.Controls.Add(New System.Windows.Forms.Label With {.Text = "Locker", .Location = New System.Drawing.Point(336, 69), .AutoSize = True})
        txtLocker.Location = New System.Drawing.Point(466, 66)
        txtLocker.Size = New System.Drawing.Size(176, 20)
        tpExtras.Controls.Add(txtLocker)
        tpExtras.Controls.Add(New System.Windows.Forms.Label With {.Text = "Referencia", .Location = New System.Drawing.Point(662, 69), .AutoSize = True})
        txtReferencia.Location = New System.Drawing.Point(792, 66)
        txtReferencia.Size = New System.Drawing.Size(176, 20)
        tpExtras.Controls.Add(txtReferencia)
        tpExtras.Controls.Add(New System.Windows.Forms.Label With {.Text = "Nombre Accidente", .Location = New System.Drawing.Point(10, 97), .AutoSize = True})
        txtNombreAccidente.Location = New System.Drawing.Point(140, 94)
        txtNombreAccidente.Size = New System.Drawing.Size(176, 20)
        tpExtras.Controls.Add(txtNombreAccidente)
        tpExtras.Controls.Add(New System.Windows.Forms.Label With {.Text = "Telefono Accidente", .Location = New System.Drawing.Point(336, 97), .AutoSize = True})
        txtTelefonoAccidente.Location = New System.Drawing.Point(466, 94)
        txtTelefonoAccidente.Size = New System.Drawing.Size(176, 20)
        tpExtras.Controls.Add(txtTelefonoAccidente)
        tpBeneficiarios.Text = "Beneficiarios"
        tpBeneficiarios.AutoScroll = True
        tabDatos.TabPages.Add(tpBeneficiarios)
        tpBeneficiarios.Controls.Add(New System.Windows.Forms.Label With {.Text = "Beneficiario1", .Location = New System.Drawing.Point(10, 13), .AutoSize = True})
        txtbeneficiario1.Location = New System.Drawing.Point(140, 10)
        txtbeneficiario1.Size = New System.Drawing.Size(176, 20)
        tpBeneficiarios.Controls.Add(txtbeneficiario1)
        tpBeneficiarios.Controls.Add(New System.Windows.Forms.Label With {.Text = "Porcentaje1", .Location = New System.Drawing.Point(336, 13), .AutoSize = True})
        txtporcentaje1.Location = New System.Drawing.Point(466, 10)
        txtporcentaje1.Size = New System.Drawing.Size(176, 20)
        tpBeneficiarios.Controls.Add(txtporcentaje1)
        tpBeneficiarios.Controls.Add(New System.Windows.Forms.Label With {.Text = "Porcentaje2", .Location = New System.Drawing.Point(662, 13), .AutoSize = True})
        txtporcentaje2.Location = New System.Drawing.Point(792, 10)
        txtporcentaje2.Size = New System.Drawing.Size(176, 20)
        tpBeneficiarios.Controls.Add(txtporcentaje2)
        tpBeneficiarios.Controls.Add(New System.Windows.Forms.Label With {.Text = "Beneficiario2", .Location = New System.Drawing.Point(10, 41), .AutoSize = True})
        txtbeneficiario2.Location = New System.Drawing.Point(140, 38)
        txtbeneficiario2.Size = New System.Drawing.Size(176, 20)
        tpBeneficiarios.Controls.Add(txtbeneficiario2)
        tpBeneficiarios.Controls.Add(New System.Windows.Forms.Label With {.Text = "Porcentaje3", .Location = New System.Drawing.Point(336, 41), .AutoSize = True})
        txtporcentaje3.Location = New System.Drawing.Point(466, 38)
        txtporcentaje3.Size = New System.Drawing.Size(176, 20)
        tpBeneficiarios.Controls.Add(txtporcentaje3)
        tpBeneficiarios.Controls.Add(New System.Windows.Forms.Label With {.Text = "Beneficiario3", .Location = New System.Drawing.Point(662, 41), .AutoSize = True})
        txtbeneficiario3.Location = New System.Drawing.Point(792, 38)
        txtbeneficiario3.Size = New System.Drawing.Size(176, 20)
        tpBeneficiarios.Controls.Add(txtbeneficiario3)
        tpBeneficiarios.Controls.Add(New System.Windows.Forms.Label With {.Text = "Porcentaje4", .Location = New System.Drawing.Point(10, 69), .AutoSize = True})
        txtporcentaje4.Location = New System.Drawing.Point(140, 66)
        txtporcentaje4.Size = New System.Drawing.Size(176, 20)
        tpBeneficiarios.Controls.Add(txtporcentaje4)
        tpBeneficiarios.Controls.Add(New System.Windows.Forms.Label With {.Text = "Beneficiario4", .Location = New System.Drawing.Point(336, 69), .AutoSize = True})
        txtbeneficiario4.Location = New System.Drawing.Point(466, 66)
        txtbeneficiario4.Size = New System.Drawing.Size(176, 20)
        tpBeneficiarios.Controls.Add(txtbeneficiario4)
        tpPension.Text = "Pensión"
        tpPension.AutoScroll = True
        tabDatos.TabPages.Add(tpPension)
        tpPension.Controls.Add(New System.Windows.Forms.Label With {.Text = "Oficio Pension", .Location = New System.Drawing.Point(10, 13), .AutoSize = True})
        txtOficioPension.Location = New System.Drawing.Point(140, 10)
        txtOficioPension.Size = New System.Drawing.Size(176, 20)
        tpPension.Controls.Add(txtOficioPension)
        tpPension.Controls.Add(New System.Windows.Forms.Label With {.Text = "Inicio Pension", .Location = New System.Drawing.Point(336, 13), .AutoSize = True})
        mskInicioPension.Location = New System.Drawing.Point(466, 10)
        mskInicioPension.Size = New System.Drawing.Size(176, 20)
        mskInicioPension.Mask = "00/00/0000"
        tpPension.Controls.Add(mskInicioPension)
        tpPension.Controls.Add(New System.Windows.Forms.Label With {.Text = "Otorga Pension", .Location = New System.Drawing.Point(662, 13), .AutoSize = True})
        mskOtorgaPension.Location = New System.Drawing.Point(792, 10)
        mskOtorgaPension.Size = New System.Drawing.Size(176, 20)
        mskOtorgaPension.Mask = "00/00/0000"
        tpPension.Controls.Add(mskOtorgaPension)
        tpPension.Controls.Add(New System.Windows.Forms.Label With {.Text = "Valor Pension", .Location = New System.Drawing.Point(10, 41), .AutoSize = True})
        txtValorPension.Location = New System.Drawing.Point(140, 38)
        txtValorPension.Size = New System.Drawing.Size(176, 20)
        tpPension.Controls.Add(txtValorPension)
        tpPension.Controls.Add(New System.Windows.Forms.Label With {.Text = "Tipo Pension", .Location = New System.Drawing.Point(336, 41), .AutoSize = True})
        cmbTipoPension.Location = New System.Drawing.Point(466, 38)
        cmbTipoPension.Size = New System.Drawing.Size(176, 20)
        cmbTipoPension.Items.AddRange(New Object() {"Ninguno", "Porcentaje", "Cuota Fija"})
        cmbTipoPension.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        tpPension.Controls.Add(cmbTipoPension)
        tpPension.Controls.Add(New System.Windows.Forms.Label With {.Text = "Tratamiento Pension", .Location = New System.Drawing.Point(662, 41), .AutoSize = True})
        cmbTratamientoPension.Location = New System.Drawing.Point(792, 38)
        cmbTratamientoPension.Size = New System.Drawing.Size(176, 20)
        cmbTratamientoPension.Items.AddRange(New Object() {"Antes de Impuestos", "Despues de Impuestos"})
        cmbTratamientoPension.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        tpPension.Controls.Add(cmbTratamientoPension)
        tpRequisitos.Text = "Requisitos"
        tpRequisitos.AutoScroll = True
        tabDatos.TabPages.Add(tpRequisitos)
        btnImp1.Text = "Imp1"
        btnImp1.Location = New System.Drawing.Point(140, 10)
        btnImp1.AutoSize = True
        tpRequisitos.Controls.Add(btnImp1)
        btnImp18.Text = "Imp18"
        btnImp18.Location = New System.Drawing.Point(466, 10)
        btnImp18.AutoSize = True
        tpRequisitos.Controls.Add(btnImp18)
        btnImp17.Text = "Imp17"
        btnImp17.Location = New System.Drawing.Point(792, 10)
        btnImp17.AutoSize = True
        tpRequisitos.Controls.Add(btnImp17)
        btnImp16.Text = "Imp16"
        btnImp16.Location = New System.Drawing.Point(140, 38)
        btnImp16.AutoSize = True
        tpRequisitos.Controls.Add(btnImp16)
        btnImp15.Text = "Imp15"
        btnImp15.Location = New System.Drawing.Point(466, 38)
        btnImp15.AutoSize = True
        tpRequisitos.Controls.Add(btnImp15)
        btnImp14.Text = "Imp14"
        btnImp14.Location = New System.Drawing.Point(792, 38)
        btnImp14.AutoSize = True
        tpRequisitos.Controls.Add(btnImp14)
        btnImp13.Text = "Imp13"
        btnImp13.Location = New System.Drawing.Point(140, 66)
        btnImp13.AutoSize = True
        tpRequisitos.Controls.Add(btnImp13)
        btnImp12.Text = "Imp12"
        btnImp12.Location = New System.Drawing.Point(466, 66)
        btnImp12.AutoSize = True
        tpRequisitos.Controls.Add(btnImp12)
        btnImp11.Text = "Imp11"
        btnImp11.Location = New System.Drawing.Point(792, 66)
        btnImp11.AutoSize = True
        tpRequisitos.Controls.Add(btnImp11)
        btnImp10.Text = "Imp10"
        btnImp10.Location = New System.Drawing.Point(140, 94)
        btnImp10.AutoSize = True
        tpRequisitos.Controls.Add(btnImp10)
        btnImp9.Text = "Imp9"
        btnImp9.Location = New System.Drawing.Point(466, 94)
        btnImp9.AutoSize = True
        tpRequisitos.Controls.Add(btnImp9)
        btnImp8.Text = "Imp8"
        btnImp8.Location = New System.Drawing.Point(792, 94)
        btnImp8.AutoSize = True
        tpRequisitos.Controls.Add(btnImp8)
        btnImp7.Text = "Imp7"
        btnImp7.Location = New System.Drawing.Point(140, 122)
        btnImp7.AutoSize = True
        tpRequisitos.Controls.Add(btnImp7)
        btnImp6.Text = "Imp6"
        btnImp6.Location = New System.Drawing.Point(466, 122)
        btnImp6.AutoSize = True
        tpRequisitos.Controls.Add(btnImp6)
        btnImp5.Text = "Imp5"
        btnImp5.Location = New System.Drawing.Point(792, 122)
        btnImp5.AutoSize = True
        tpRequisitos.Controls.Add(btnImp5)
        btnImp4.Text = "Imp4"
        btnImp4.Location = New System.Drawing.Point(140, 150)
        btnImp4.AutoSize = True
        tpRequisitos.Controls.Add(btnImp4)
        btnImp3.Text = "Imp3"
        btnImp3.Location = New System.Drawing.Point(466, 150)
        btnImp3.AutoSize = True
        tpRequisitos.Controls.Add(btnImp3)
        btnImp2.Text = "Imp2"
        btnImp2.Location = New System.Drawing.Point(792, 150)
        btnImp2.AutoSize = True
        tpRequisitos.Controls.Add(btnImp2)
        cbActa.Text = "Acta de nacimiento"
        cbActa.Location = New System.Drawing.Point(140, 178)
        cbActa.AutoSize = True
        tpRequisitos.Controls.Add(cbActa)
        cbComprobante.Text = "Comprobante de domicilio"
        cbComprobante.Location = New System.Drawing.Point(466, 178)
        cbComprobante.AutoSize = True
        tpRequisitos.Controls.Add(cbComprobante)
        cbConstancia.Text = "Constancia de estudios"
        cbConstancia.Location = New System.Drawing.Point(792, 178)
        cbConstancia.AutoSize = True
        tpRequisitos.Controls.Add(cbConstancia)
        cbImss.Text = "IMSS"
        cbImss.Location = New System.Drawing.Point(140, 206)
        cbImss.AutoSize = True
        tpRequisitos.Controls.Add(cbImss)
        cbCurp.Text = "CURP"
        cbCurp.Location = New System.Drawing.Point(466, 206)
        cbCurp.AutoSize = True
        tpRequisitos.Controls.Add(cbCurp)
        cbRfc.Text = "RFC"
        cbRfc.Location = New System.Drawing.Point(792, 206)
        cbRfc.AutoSize = True
        tpRequisitos.Controls.Add(cbRfc)
        cbFotos.Text = "Fotografías"
        cbFotos.Location = New System.Drawing.Point(140, 234)
        cbFotos.AutoSize = True
        tpRequisitos.Controls.Add(cbFotos)
        cbTarjeta.Text = "Tarjeta de salud"
        cbTarjeta.Location = New System.Drawing.Point(466, 234)
        cbTarjeta.AutoSize = True
        tpRequisitos.Controls.Add(cbTarjeta)
        cbCroc.Text = "CROC"
        cbCroc.Location = New System.Drawing.Point(792, 234)
        cbCroc.AutoSize = True
        tpRequisitos.Controls.Add(cbCroc)
        cbAntecedentes.Text = "Antecedentes no penales"
        cbAntecedentes.Location = New System.Drawing.Point(140, 262)
        cbAntecedentes.AutoSize = True
        tpRequisitos.Controls.Add(cbAntecedentes)
        cbCartilla.Text = "Cartilla militar"
        cbCartilla.Location = New System.Drawing.Point(466, 262)
        cbCartilla.AutoSize = True
        tpRequisitos.Controls.Add(cbCartilla)
        cbLicencia.Text = "Licencia de manejo"
        cbLicencia.Location = New System.Drawing.Point(792, 262)
        cbLicencia.AutoSize = True
        tpRequisitos.Controls.Add(cbLicencia)
        cbCredencial.Text = "Credencial de elector"
        cbCredencial.Location = New System.Drawing.Point(140, 290)
        cbCredencial.AutoSize = True
        tpRequisitos.Controls.Add(cbCredencial)
        tpRequisitos.Controls.Add(New System.Windows.Forms.Label With {.Text = "Requerido1", .Location = New System.Drawing.Point(336, 293), .AutoSize = True})
        cmbrequerido1.Location = New System.Drawing.Point(466, 290)
        cmbrequerido1.Size = New System.Drawing.Size(176, 20)
        cmbrequerido1.Items.AddRange(New Object() {"SI", "NO"})
        cmbrequerido1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        tpRequisitos.Controls.Add(cmbrequerido1)
        tpRequisitos.Controls.Add(New System.Windows.Forms.Label With {.Text = "Requerido2", .Location = New System.Drawing.Point(662, 293), .AutoSize = True})
        cmbrequerido2.Location = New System.Drawing.Point(792, 290)
        cmbrequerido2.Size = New System.Drawing.Size(176, 20)
        cmbrequerido2.Items.AddRange(New Object() {"SI", "NO"})
        cmbrequerido2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        tpRequisitos.Controls.Add(cmbrequerido2)
        tpRequisitos.Controls.Add(New System.Windows.Forms.Label With {.Text = "Requerido3", .Location = New System.Drawing.Point(10, 321), .AutoSize = True})
        cmbrequerido3.Location = New System.Drawing.Point(140, 318)
        cmbrequerido3.Size = New System.Drawing.Size(176, 20)
        cmbrequerido3.Items.AddRange(New Object() {"SI", "NO"})
        cmbrequerido3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        tpRequisitos.Controls.Add(cmbrequerido3)
        tpRequisitos.Controls.Add(New System.Windows.Forms.Label With {.Text = "Requerido4", .Location = New System.Drawing.Point(336, 321), .AutoSize = True})
        cmbrequerido4.Location = New System.Drawing.Point(466, 318)
        cmbrequerido4.Size = New System.Drawing.Size(176, 20)
        cmbrequerido4.Items.AddRange(New Object() {"SI", "NO"})
        cmbrequerido4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        tpRequisitos.Controls.Add(cmbrequerido4)
        tpRequisitos.Controls.Add(New System.Windows.Forms.Label With {.Text = "Requerido5", .Location = New System.Drawing.Point(662, 321), .AutoSize = True})
        cmbrequerido5.Location = New System.Drawing.Point(792, 318)
        cmbrequerido5.Size = New System.Drawing.Size(176, 20)
        cmbrequerido5.Items.AddRange(New Object() {"SI", "NO"})
        cmbrequerido5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        tpRequisitos.Controls.Add(cmbrequerido5)
        cbRetencion.Text = "Retención"
        cbRetencion.Location = New System.Drawing.Point(140, 346)
        cbRetencion.AutoSize = True
        tpRequisitos.Controls.Add(cbRetencion)
        cbLaborales.Text = "Cartas laborales"
        cbLaborales.Location = New System.Drawing.Point(466, 346)
        cbLaborales.AutoSize = True
        tpRequisitos.Controls.Add(cbLaborales)
        tpRequisitos.Controls.Add(New System.Windows.Forms.Label With {.Text = "Requerido6", .Location = New System.Drawing.Point(662, 349), .AutoSize = True})
        cmbrequerido6.Location = New System.Drawing.Point(792, 346)
        cmbrequerido6.Size = New System.Drawing.Size(176, 20)
        cmbrequerido6.Items.AddRange(New Object() {"SI", "NO"})
        cmbrequerido6.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        tpRequisitos.Controls.Add(cmbrequerido6)
        cbNogravidez.Text = "No gravidez"
        cbNogravidez.Location = New System.Drawing.Point(140, 374)
        cbNogravidez.AutoSize = True
        tpRequisitos.Controls.Add(cbNogravidez)
        cbInduccion.Text = "Inducción"
        cbInduccion.Location = New System.Drawing.Point(466, 374)
        cbInduccion.AutoSize = True
        tpRequisitos.Controls.Add(cbInduccion)
        cbPoliza.Text = "Póliza"
        cbPoliza.Location = New System.Drawing.Point(792, 374)
        cbPoliza.AutoSize = True
        tpRequisitos.Controls.Add(cbPoliza)
        btnFile1.Text = "File1"
        btnFile1.Location = New System.Drawing.Point(140, 402)
        btnFile1.AutoSize = True
        tpRequisitos.Controls.Add(btnFile1)
        btnFile2.Text = "File2"
        btnFile2.Location = New System.Drawing.Point(466, 402)
        btnFile2.AutoSize = True
        tpRequisitos.Controls.Add(btnFile2)
        btnFile3.Text = "File3"
        btnFile3.Location = New System.Drawing.Point(792, 402)
        btnFile3.AutoSize = True
        tpRequisitos.Controls.Add(btnFile3)
        btnFile4.Text = "File4"
        btnFile4.Location = New System.Drawing.Point(140, 430)
        btnFile4.AutoSize = True
        tpRequisitos.Controls.Add(btnFile4)
        btnFile5.Text = "File5"
        btnFile5.Location = New System.Drawing.Point(466, 430)
        btnFile5.AutoSize = True
        tpRequisitos.Controls.Add(btnFile5)
        btnFile6.Text = "File6"
        btnFile6.Location = New System.Drawing.Point(792, 430)
        btnFile6.AutoSize = True
        tpRequisitos.Controls.Add(btnFile6)
        btnFile7.Text = "File7"
        btnFile7.Location = New System.Drawing.Point(140, 458)
        btnFile7.AutoSize = True
        tpRequisitos.Controls.Add(btnFile7)
        btnFile8.Text = "File8"
        btnFile8.Location = New System.Drawing.Point(466, 458)
        btnFile8.AutoSize = True
        tpRequisitos.Controls.Add(btnFile8)
        btnFile9.Text = "File9"
        btnFile9.Location = New System.Drawing.Point(792, 458)
        btnFile9.AutoSize = True
        tpRequisitos.Controls.Add(btnFile9)
        btnFile10.Text = "File10"
        btnFile10.Location = New System.Drawing.Point(140, 486)
        btnFile10.AutoSize = True
        tpRequisitos.Controls.Add(btnFile10)
        btnFile11.Text = "File11"
        btnFile11.Location = New System.Drawing.Point(466, 486)
        btnFile11.AutoSize = True
        tpRequisitos.Controls.Add(btnFile11)
        btnFile12.Text = "File12"
        btnFile12.Location = New System.Drawing.Point(792, 486)
        btnFile12.AutoSize = True
        tpRequisitos.Controls.Add(btnFile12)
        btnFile13.Text = "File13"
        btnFile13.Location = New System.Drawing.Point(140, 514)
        btnFile13.AutoSize = True
        tpRequisitos.Controls.Add(btnFile13)
        btnFile14.Text = "File14"
        btnFile14.Location = New System.Drawing.Point(466, 514)
        btnFile14.AutoSize = True
        tpRequisitos.Controls.Add(btnFile14)
        btnFile15.Text = "File15"
        btnFile15.Location = New System.Drawing.Point(792, 514)
        btnFile15.AutoSize = True
        tpRequisitos.Controls.Add(btnFile15)
        btnFile16.Text = "File16"
        btnFile16.Location = New System.Drawing.Point(140, 542)
        btnFile16.AutoSize = True
        tpRequisitos.Controls.Add(btnFile16)
        btnFile17.Text = "File17"
        btnFile17.Location = New System.Drawing.Point(466, 542)
        btnFile17.AutoSize = True
        tpRequisitos.Controls.Add(btnFile17)
        btnFile18.Text = "File18"
        btnFile18.Location = New System.Drawing.Point(792, 542)
        btnFile18.AutoSize = True
        tpRequisitos.Controls.Add(btnFile18)
        tpReloj.Text = "Reloj"
        tpReloj.AutoScroll = True
        tabDatos.TabPages.Add(tpReloj)
        tpReloj.Controls.Add(New System.Windows.Forms.Label With {.Text = "Turno Actual", .Location = New System.Drawing.Point(10, 13), .AutoSize = True})
        txtTurnoActual.Location = New System.Drawing.Point(140, 10)
        txtTurnoActual.Size = New System.Drawing.Size(176, 20)
        tpReloj.Controls.Add(txtTurnoActual)
        tpReloj.Controls.Add(New System.Windows.Forms.Label With {.Text = "Supervisores", .Location = New System.Drawing.Point(336, 13), .AutoSize = True})
        cmbSupervisores.Location = New System.Drawing.Point(466, 10)
        cmbSupervisores.Size = New System.Drawing.Size(176, 20)
        tpReloj.Controls.Add(cmbSupervisores)
        tpReloj.Controls.Add(New System.Windows.Forms.Label With {.Text = "Turno", .Location = New System.Drawing.Point(662, 13), .AutoSize = True})
        txtTurno.Location = New System.Drawing.Point(792, 10)
        txtTurno.Size = New System.Drawing.Size(176, 20)
        tpReloj.Controls.Add(txtTurno)
        tpReloj.Controls.Add(New System.Windows.Forms.Label With {.Text = "Descanso1", .Location = New System.Drawing.Point(10, 41), .AutoSize = True})
        cmbDescanso1.Location = New System.Drawing.Point(140, 38)
        cmbDescanso1.Size = New System.Drawing.Size(176, 20)
        cmbDescanso1.Items.AddRange(New Object() {"NINGUNO", "LUNES", "MARTES", "MIERCOLES", "JUEVES", "VIERNES", "SABADO", "DOMINGO"})
        cmbDescanso1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        tpReloj.Controls.Add(cmbDescanso1)
        tpReloj.Controls.Add(New System.Windows.Forms.Label With {.Text = "Descanso2", .Location = New System.Drawing.Point(336, 41), .AutoSize = True})
        cmbDescanso2.Location = New System.Drawing.Point(466, 38)
        cmbDescanso2.Size = New System.Drawing.Size(176, 20)
        cmbDescanso2.Items.AddRange(New Object() {"NINGUNO", "LUNES", "MARTES", "MIERCOLES", "JUEVES", "VIERNES", "SABADO", "DOMINGO"})
        cmbDescanso2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        tpReloj.Controls.Add(cmbDescanso2)
        ckbPagarPrimaDominical.Text = "Pagar prima dominical"
        ckbPagarPrimaDominical.Location = New System.Drawing.Point(792, 38)
        ckbPagarPrimaDominical.AutoSize = True
        tpReloj.Controls.Add(ckbPagarPrimaDominical)
        ckbPagarFestivosTrabajados.Text = "Pagar festivos trabajados"
        ckbPagarFestivosTrabajados.Location = New System.Drawing.Point(140, 66)
        ckbPagarFestivosTrabajados.AutoSize = True
        tpReloj.Controls.Add(ckbPagarFestivosTrabajados)
        ckbHorarioFlexible.Text = "Horario flexible"
        ckbHorarioFlexible.Location = New System.Drawing.Point(466, 66)
        ckbHorarioFlexible.AutoSize = True
        tpReloj.Controls.Add(ckbHorarioFlexible)
        ckbPagarHorasExtras.Text = "Pagar horas extras"
        ckbPagarHorasExtras.Location = New System.Drawing.Point(792, 66)
        ckbPagarHorasExtras.AutoSize = True
        tpReloj.Controls.Add(ckbPagarHorasExtras)
        ckbRequiereChecar.Text = "Requiere checar"
        ckbRequiereChecar.Location = New System.Drawing.Point(140, 94)
        ckbRequiereChecar.AutoSize = True
        tpReloj.Controls.Add(ckbRequiereChecar)
        ckbPermitirChecar.Text = "Permitir checar"
        ckbPermitirChecar.Location = New System.Drawing.Point(466, 94)
        ckbPermitirChecar.AutoSize = True
        tpReloj.Controls.Add(ckbPermitirChecar)
        tpNotas.Text = "Notas"
        tpNotas.AutoScroll = True
        tabDatos.TabPages.Add(tpNotas)
        tpAfiliatorios.Text = "Afiliatorios"
        tpAfiliatorios.AutoScroll = True
        tabDatos.TabPages.Add(tpAfiliatorios)
        tpAusentismos.Text = "Ausentismos"
        tpAusentismos.AutoScroll = True
        tabDatos.TabPages.Add(tpAusentismos)
        tpMovInfonavit.Text = "Mov. Infonavit"
        tpMovInfonavit.AutoScroll = True
        tabDatos.TabPages.Add(tpMovInfonavit)
        tpResguardos.Text = "Resguardos"
        tpResguardos.AutoScroll = True
        tabDatos.TabPages.Add(tpResguardos)
        Controls.Add(tabDatos)
        Controls.Add(pnlLayoutHeader)
        Controls.Add(pnlLayoutButtons)
        Controls.Add(StatusBar1)
        ' The catalogs' combos take only their items, as the code reads each by its SelectedValue.
        For Each cmb As System.Windows.Forms.ComboBox In {cmbJornada, cmbRegimen, cmbEmpresa, cmbCambioPuesto, cmbCarrera, cmbSupervisores, cmbBanco, cmbInstitutos,
                                                          cmbEstadoNivel, cmbEstado, cmbLugarNacimiento, cmbEscolaridad, cmbTipoNomina, cmbTipoPago}
            cmb.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Next
        ResumeLayout(False)
    End Sub
End Class
End Namespace
