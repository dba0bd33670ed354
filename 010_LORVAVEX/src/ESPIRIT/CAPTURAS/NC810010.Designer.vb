Namespace ESPIRIT.CAPTURAS
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NC810010
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NC810010))
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.SalarioDiarioIntegradoTextBox = New System.Windows.Forms.TextBox()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.SalarioDiarioTextBox = New System.Windows.Forms.TextBox()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.SueldoMensualTextBox = New System.Windows.Forms.TextBox()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.CurpTextBox = New System.Windows.Forms.TextBox()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.eMailTextBox = New System.Windows.Forms.TextBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.TelefonosTextBox = New System.Windows.Forms.TextBox()
        Me.CuentadeBancoTextBox = New System.Windows.Forms.TextBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.CodigoPostalTextBox = New System.Windows.Forms.TextBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.MunicipioTextBox = New System.Windows.Forms.TextBox()
        Me.cmbEstado = New System.Windows.Forms.ComboBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.ColoniaTextBox = New System.Windows.Forms.TextBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.NumeroInteriorTextBox = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.NumeroExteriorTextBox = New System.Windows.Forms.TextBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.CalleTextBox = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.CreditoFonacotComboBox = New System.Windows.Forms.ComboBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.CreditoInfonavitComboBox = New System.Windows.Forms.ComboBox()
        Me.CreditoFonacotrTextBox = New System.Windows.Forms.TextBox()
        Me.NumeroCreditoTextBox = New System.Windows.Forms.TextBox()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.RFCTextBox = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.UMFTextBox = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.ImssTextBox = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.NombreCarreraTextBox = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.InstitucioneducativoTextBox1 = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.AñoEmisionTextBox = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.DocumentoProbatorioTextBox = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.NivelMaximoEstudioTextBox = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.SexoTextBox = New System.Windows.Forms.ComboBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.EstadoCivilTextBox = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.EdadTextBox = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.LugarNacimientoTextBox = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.FechaNacimientoDateTimePicker = New System.Windows.Forms.DateTimePicker()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.NombreTextBox = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.ApellidoMaternoTextBox = New System.Windows.Forms.TextBox()
        Me.ApellidoPaternoTextBox = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.SustituyeAComboBox = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.FechaVencimientoDateTimePicker = New System.Windows.Forms.DateTimePicker()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.FechaIngresoDateTimePicker = New System.Windows.Forms.DateTimePicker()
        Me.DepartamentoComboBox = New System.Windows.Forms.ComboBox()
        Me.PuestoComboBox = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.NombreHijos4TextBox = New System.Windows.Forms.TextBox()
        Me.FechaNacimiento4DateTimePicker = New System.Windows.Forms.DateTimePicker()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.NombreHijos3TextBox = New System.Windows.Forms.TextBox()
        Me.FechaNacimiento3DateTimePicker = New System.Windows.Forms.DateTimePicker()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.NombreHijos2TextBox = New System.Windows.Forms.TextBox()
        Me.FechaNacimiento2DateTimePicker = New System.Windows.Forms.DateTimePicker()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.NombreHijos1TextBox = New System.Windows.Forms.TextBox()
        Me.FechaNacimiento1DateTimePicker = New System.Windows.Forms.DateTimePicker()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.NombreConyugueTextBox = New System.Windows.Forms.TextBox()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.AvisarATextBox = New System.Windows.Forms.TextBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.NombrePadreTextBox = New System.Windows.Forms.TextBox()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.NombreMadreTextBox = New System.Windows.Forms.TextBox()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.SaveButton = New System.Windows.Forms.Button()
        Me.ExitButton = New System.Windows.Forms.Button()
        Me.CompaniaComboBox = New System.Windows.Forms.ComboBox()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.SucursalComboBox = New System.Windows.Forms.ComboBox()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.TipoEmpleadoComboBox = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ContratoxTextBox = New System.Windows.Forms.TextBox()
        Me.TipoContratoComboBox = New System.Windows.Forms.ComboBox()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.Panel5.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel5
        '
        Me.Panel5.BackgroundImage = CType(resources.GetObject("Panel5.BackgroundImage"), System.Drawing.Image)
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Controls.Add(Me.Label4)
        Me.Panel5.Location = New System.Drawing.Point(8, 8)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(896, 32)
        Me.Panel5.TabIndex = 89
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label4.Location = New System.Drawing.Point(0, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(894, 30)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "REQUISICÓN DE TRABAJADOR"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 585)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(826, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 90
        Me.staBar.Text = "staBar"
        '
        'sbpEsc
        '
        Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Name = "sbpEsc"
        Me.sbpEsc.Text = "<Esc> Menú anterior"
        Me.sbpEsc.Width = 119
        '
        'sbpMensaje
        '
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Name = "sbpMensaje"
        Me.sbpMensaje.Width = 707
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Panel1)
        Me.TabPage2.Controls.Add(Me.SalarioDiarioIntegradoTextBox)
        Me.TabPage2.Controls.Add(Me.Label53)
        Me.TabPage2.Controls.Add(Me.SalarioDiarioTextBox)
        Me.TabPage2.Controls.Add(Me.Label52)
        Me.TabPage2.Controls.Add(Me.SueldoMensualTextBox)
        Me.TabPage2.Controls.Add(Me.Label51)
        Me.TabPage2.Controls.Add(Me.CurpTextBox)
        Me.TabPage2.Controls.Add(Me.Label38)
        Me.TabPage2.Controls.Add(Me.eMailTextBox)
        Me.TabPage2.Controls.Add(Me.Label39)
        Me.TabPage2.Controls.Add(Me.TelefonosTextBox)
        Me.TabPage2.Controls.Add(Me.CuentadeBancoTextBox)
        Me.TabPage2.Controls.Add(Me.Label35)
        Me.TabPage2.Controls.Add(Me.Label34)
        Me.TabPage2.Controls.Add(Me.CodigoPostalTextBox)
        Me.TabPage2.Controls.Add(Me.Label36)
        Me.TabPage2.Controls.Add(Me.MunicipioTextBox)
        Me.TabPage2.Controls.Add(Me.cmbEstado)
        Me.TabPage2.Controls.Add(Me.Label33)
        Me.TabPage2.Controls.Add(Me.Label32)
        Me.TabPage2.Controls.Add(Me.ColoniaTextBox)
        Me.TabPage2.Controls.Add(Me.Label31)
        Me.TabPage2.Controls.Add(Me.NumeroInteriorTextBox)
        Me.TabPage2.Controls.Add(Me.Label30)
        Me.TabPage2.Controls.Add(Me.NumeroExteriorTextBox)
        Me.TabPage2.Controls.Add(Me.Label29)
        Me.TabPage2.Controls.Add(Me.CalleTextBox)
        Me.TabPage2.Controls.Add(Me.Label25)
        Me.TabPage2.Controls.Add(Me.CreditoFonacotComboBox)
        Me.TabPage2.Controls.Add(Me.Label28)
        Me.TabPage2.Controls.Add(Me.CreditoInfonavitComboBox)
        Me.TabPage2.Controls.Add(Me.CreditoFonacotrTextBox)
        Me.TabPage2.Controls.Add(Me.NumeroCreditoTextBox)
        Me.TabPage2.Controls.Add(Me.Label56)
        Me.TabPage2.Controls.Add(Me.Label26)
        Me.TabPage2.Controls.Add(Me.Label27)
        Me.TabPage2.Controls.Add(Me.RFCTextBox)
        Me.TabPage2.Controls.Add(Me.Label24)
        Me.TabPage2.Controls.Add(Me.UMFTextBox)
        Me.TabPage2.Controls.Add(Me.Label23)
        Me.TabPage2.Controls.Add(Me.ImssTextBox)
        Me.TabPage2.Controls.Add(Me.Label22)
        Me.TabPage2.Location = New System.Drawing.Point(4, 23)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(802, 270)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Datos Personales"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Location = New System.Drawing.Point(34, 91)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(704, 4)
        Me.Panel1.TabIndex = 90
        '
        'SalarioDiarioIntegradoTextBox
        '
        Me.SalarioDiarioIntegradoTextBox.Location = New System.Drawing.Point(665, 158)
        Me.SalarioDiarioIntegradoTextBox.Name = "SalarioDiarioIntegradoTextBox"
        Me.SalarioDiarioIntegradoTextBox.Size = New System.Drawing.Size(107, 20)
        Me.SalarioDiarioIntegradoTextBox.TabIndex = 42
        '
        'Label53
        '
        Me.Label53.AutoSize = True
        Me.Label53.Location = New System.Drawing.Point(552, 161)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(107, 14)
        Me.Label53.TabIndex = 89
        Me.Label53.Text = "S. Diario Integrado"
        '
        'SalarioDiarioTextBox
        '
        Me.SalarioDiarioTextBox.Location = New System.Drawing.Point(665, 132)
        Me.SalarioDiarioTextBox.Name = "SalarioDiarioTextBox"
        Me.SalarioDiarioTextBox.Size = New System.Drawing.Size(107, 20)
        Me.SalarioDiarioTextBox.TabIndex = 41
        '
        'Label52
        '
        Me.Label52.AutoSize = True
        Me.Label52.Location = New System.Drawing.Point(552, 135)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(51, 14)
        Me.Label52.TabIndex = 87
        Me.Label52.Text = "S. Diario"
        '
        'SueldoMensualTextBox
        '
        Me.SueldoMensualTextBox.Location = New System.Drawing.Point(665, 106)
        Me.SueldoMensualTextBox.Name = "SueldoMensualTextBox"
        Me.SueldoMensualTextBox.Size = New System.Drawing.Size(107, 20)
        Me.SueldoMensualTextBox.TabIndex = 40
        '
        'Label51
        '
        Me.Label51.AutoSize = True
        Me.Label51.Location = New System.Drawing.Point(552, 109)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(67, 14)
        Me.Label51.TabIndex = 85
        Me.Label51.Text = "S. Mensual"
        '
        'CurpTextBox
        '
        Me.CurpTextBox.Location = New System.Drawing.Point(128, 210)
        Me.CurpTextBox.Name = "CurpTextBox"
        Me.CurpTextBox.Size = New System.Drawing.Size(147, 20)
        Me.CurpTextBox.TabIndex = 35
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Location = New System.Drawing.Point(62, 213)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(39, 14)
        Me.Label38.TabIndex = 81
        Me.Label38.Text = "CURP:"
        '
        'eMailTextBox
        '
        Me.eMailTextBox.Location = New System.Drawing.Point(128, 236)
        Me.eMailTextBox.Name = "eMailTextBox"
        Me.eMailTextBox.Size = New System.Drawing.Size(147, 20)
        Me.eMailTextBox.TabIndex = 36
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Location = New System.Drawing.Point(66, 242)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(39, 14)
        Me.Label39.TabIndex = 79
        Me.Label39.Text = "eMail:"
        '
        'TelefonosTextBox
        '
        Me.TelefonosTextBox.Location = New System.Drawing.Point(381, 187)
        Me.TelefonosTextBox.Name = "TelefonosTextBox"
        Me.TelefonosTextBox.Size = New System.Drawing.Size(147, 20)
        Me.TelefonosTextBox.TabIndex = 38
        '
        'CuentadeBancoTextBox
        '
        Me.CuentadeBancoTextBox.Location = New System.Drawing.Point(381, 213)
        Me.CuentadeBancoTextBox.Name = "CuentadeBancoTextBox"
        Me.CuentadeBancoTextBox.Size = New System.Drawing.Size(147, 20)
        Me.CuentadeBancoTextBox.TabIndex = 39
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Location = New System.Drawing.Point(304, 190)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(65, 14)
        Me.Label35.TabIndex = 75
        Me.Label35.Text = "Telefonos:"
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Location = New System.Drawing.Point(304, 216)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(64, 14)
        Me.Label34.TabIndex = 76
        Me.Label34.Text = "Cta. Banco"
        '
        'CodigoPostalTextBox
        '
        Me.CodigoPostalTextBox.Location = New System.Drawing.Point(381, 109)
        Me.CodigoPostalTextBox.Name = "CodigoPostalTextBox"
        Me.CodigoPostalTextBox.Size = New System.Drawing.Size(147, 20)
        Me.CodigoPostalTextBox.TabIndex = 37
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Location = New System.Drawing.Point(306, 109)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(25, 14)
        Me.Label36.TabIndex = 73
        Me.Label36.Text = "CP:"
        '
        'MunicipioTextBox
        '
        Me.MunicipioTextBox.BackColor = System.Drawing.SystemColors.Control
        Me.MunicipioTextBox.Location = New System.Drawing.Point(381, 161)
        Me.MunicipioTextBox.Name = "MunicipioTextBox"
        Me.MunicipioTextBox.ReadOnly = True
        Me.MunicipioTextBox.Size = New System.Drawing.Size(147, 20)
        Me.MunicipioTextBox.TabIndex = 350
        '
        'cmbEstado
        '
        Me.cmbEstado.BackColor = System.Drawing.SystemColors.Control
        Me.cmbEstado.Enabled = False
        Me.cmbEstado.Location = New System.Drawing.Point(381, 135)
        Me.cmbEstado.Name = "cmbEstado"
        Me.cmbEstado.Size = New System.Drawing.Size(147, 22)
        Me.cmbEstado.TabIndex = 390
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(306, 138)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(47, 14)
        Me.Label33.TabIndex = 70
        Me.Label33.Text = "Estado:"
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(306, 164)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(63, 14)
        Me.Label32.TabIndex = 68
        Me.Label32.Text = "Municipio:"
        '
        'ColoniaTextBox
        '
        Me.ColoniaTextBox.Location = New System.Drawing.Point(128, 184)
        Me.ColoniaTextBox.Name = "ColoniaTextBox"
        Me.ColoniaTextBox.Size = New System.Drawing.Size(147, 20)
        Me.ColoniaTextBox.TabIndex = 34
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(62, 187)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(51, 14)
        Me.Label31.TabIndex = 66
        Me.Label31.Text = "Colonia:"
        '
        'NumeroInteriorTextBox
        '
        Me.NumeroInteriorTextBox.Location = New System.Drawing.Point(128, 161)
        Me.NumeroInteriorTextBox.Name = "NumeroInteriorTextBox"
        Me.NumeroInteriorTextBox.Size = New System.Drawing.Size(147, 20)
        Me.NumeroInteriorTextBox.TabIndex = 33
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(28, 164)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(101, 14)
        Me.Label30.TabIndex = 64
        Me.Label30.Text = "Numero interior :"
        '
        'NumeroExteriorTextBox
        '
        Me.NumeroExteriorTextBox.Location = New System.Drawing.Point(128, 135)
        Me.NumeroExteriorTextBox.Name = "NumeroExteriorTextBox"
        Me.NumeroExteriorTextBox.Size = New System.Drawing.Size(147, 20)
        Me.NumeroExteriorTextBox.TabIndex = 32
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(26, 138)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(103, 14)
        Me.Label29.TabIndex = 62
        Me.Label29.Text = "Numero Exterior :"
        '
        'CalleTextBox
        '
        Me.CalleTextBox.Location = New System.Drawing.Point(128, 109)
        Me.CalleTextBox.Name = "CalleTextBox"
        Me.CalleTextBox.Size = New System.Drawing.Size(147, 20)
        Me.CalleTextBox.TabIndex = 31
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(62, 112)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(37, 14)
        Me.Label25.TabIndex = 60
        Me.Label25.Text = "Calle:"
        '
        'CreditoFonacotComboBox
        '
        Me.CreditoFonacotComboBox.FormattingEnabled = True
        Me.CreditoFonacotComboBox.Items.AddRange(New Object() {"SI", "NO"})
        Me.CreditoFonacotComboBox.Location = New System.Drawing.Point(411, 39)
        Me.CreditoFonacotComboBox.Name = "CreditoFonacotComboBox"
        Me.CreditoFonacotComboBox.Size = New System.Drawing.Size(96, 22)
        Me.CreditoFonacotComboBox.TabIndex = 28
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(303, 42)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(105, 14)
        Me.Label28.TabIndex = 58
        Me.Label28.Text = "Credito FONACOT:"
        '
        'CreditoInfonavitComboBox
        '
        Me.CreditoInfonavitComboBox.FormattingEnabled = True
        Me.CreditoInfonavitComboBox.Items.AddRange(New Object() {"SI", "NO"})
        Me.CreditoInfonavitComboBox.Location = New System.Drawing.Point(411, 11)
        Me.CreditoInfonavitComboBox.Name = "CreditoInfonavitComboBox"
        Me.CreditoInfonavitComboBox.Size = New System.Drawing.Size(96, 22)
        Me.CreditoInfonavitComboBox.TabIndex = 25
        '
        'CreditoFonacotrTextBox
        '
        Me.CreditoFonacotrTextBox.Location = New System.Drawing.Point(621, 42)
        Me.CreditoFonacotrTextBox.Name = "CreditoFonacotrTextBox"
        Me.CreditoFonacotrTextBox.ReadOnly = True
        Me.CreditoFonacotrTextBox.Size = New System.Drawing.Size(151, 20)
        Me.CreditoFonacotrTextBox.TabIndex = 29
        '
        'NumeroCreditoTextBox
        '
        Me.NumeroCreditoTextBox.Location = New System.Drawing.Point(621, 14)
        Me.NumeroCreditoTextBox.Name = "NumeroCreditoTextBox"
        Me.NumeroCreditoTextBox.ReadOnly = True
        Me.NumeroCreditoTextBox.Size = New System.Drawing.Size(150, 20)
        Me.NumeroCreditoTextBox.TabIndex = 26
        '
        'Label56
        '
        Me.Label56.AutoSize = True
        Me.Label56.Location = New System.Drawing.Point(520, 45)
        Me.Label56.Name = "Label56"
        Me.Label56.Size = New System.Drawing.Size(96, 14)
        Me.Label56.TabIndex = 53
        Me.Label56.Text = "Numero credito:"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(520, 16)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(96, 14)
        Me.Label26.TabIndex = 53
        Me.Label26.Text = "Numero credito:"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(296, 16)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(109, 14)
        Me.Label27.TabIndex = 51
        Me.Label27.Text = "Credito INFONAVIT:"
        '
        'RFCTextBox
        '
        Me.RFCTextBox.Location = New System.Drawing.Point(128, 11)
        Me.RFCTextBox.Name = "RFCTextBox"
        Me.RFCTextBox.Size = New System.Drawing.Size(165, 20)
        Me.RFCTextBox.TabIndex = 24
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(13, 14)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(115, 14)
        Me.Label24.TabIndex = 49
        Me.Label24.Text = "RFC y HOMOCLAVE :"
        '
        'UMFTextBox
        '
        Me.UMFTextBox.Location = New System.Drawing.Point(128, 65)
        Me.UMFTextBox.Name = "UMFTextBox"
        Me.UMFTextBox.Size = New System.Drawing.Size(105, 20)
        Me.UMFTextBox.TabIndex = 30
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(69, 65)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(36, 14)
        Me.Label23.TabIndex = 47
        Me.Label23.Text = "UMF :"
        '
        'ImssTextBox
        '
        Me.ImssTextBox.Location = New System.Drawing.Point(128, 39)
        Me.ImssTextBox.Name = "ImssTextBox"
        Me.ImssTextBox.Size = New System.Drawing.Size(165, 20)
        Me.ImssTextBox.TabIndex = 27
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(62, 42)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(40, 14)
        Me.Label22.TabIndex = 45
        Me.Label22.Text = "IMSS :"
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.NombreCarreraTextBox)
        Me.TabPage1.Controls.Add(Me.Label21)
        Me.TabPage1.Controls.Add(Me.InstitucioneducativoTextBox1)
        Me.TabPage1.Controls.Add(Me.Label20)
        Me.TabPage1.Controls.Add(Me.AñoEmisionTextBox)
        Me.TabPage1.Controls.Add(Me.Label19)
        Me.TabPage1.Controls.Add(Me.DocumentoProbatorioTextBox)
        Me.TabPage1.Controls.Add(Me.Label18)
        Me.TabPage1.Controls.Add(Me.NivelMaximoEstudioTextBox)
        Me.TabPage1.Controls.Add(Me.Label17)
        Me.TabPage1.Controls.Add(Me.SexoTextBox)
        Me.TabPage1.Controls.Add(Me.Label16)
        Me.TabPage1.Controls.Add(Me.EstadoCivilTextBox)
        Me.TabPage1.Controls.Add(Me.Label15)
        Me.TabPage1.Controls.Add(Me.EdadTextBox)
        Me.TabPage1.Controls.Add(Me.Label14)
        Me.TabPage1.Controls.Add(Me.LugarNacimientoTextBox)
        Me.TabPage1.Controls.Add(Me.Label13)
        Me.TabPage1.Controls.Add(Me.FechaNacimientoDateTimePicker)
        Me.TabPage1.Controls.Add(Me.Label12)
        Me.TabPage1.Controls.Add(Me.NombreTextBox)
        Me.TabPage1.Controls.Add(Me.Label11)
        Me.TabPage1.Controls.Add(Me.ApellidoMaternoTextBox)
        Me.TabPage1.Controls.Add(Me.ApellidoPaternoTextBox)
        Me.TabPage1.Controls.Add(Me.Label10)
        Me.TabPage1.Controls.Add(Me.Label9)
        Me.TabPage1.Location = New System.Drawing.Point(4, 23)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(802, 270)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "General"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'NombreCarreraTextBox
        '
        Me.NombreCarreraTextBox.Location = New System.Drawing.Point(142, 232)
        Me.NombreCarreraTextBox.Name = "NombreCarreraTextBox"
        Me.NombreCarreraTextBox.Size = New System.Drawing.Size(260, 20)
        Me.NombreCarreraTextBox.TabIndex = 22
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(17, 235)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(126, 14)
        Me.Label21.TabIndex = 37
        Me.Label21.Text = "Nombre de la carrera:"
        '
        'InstitucioneducativoTextBox1
        '
        Me.InstitucioneducativoTextBox1.Location = New System.Drawing.Point(142, 206)
        Me.InstitucioneducativoTextBox1.Name = "InstitucioneducativoTextBox1"
        Me.InstitucioneducativoTextBox1.Size = New System.Drawing.Size(202, 20)
        Me.InstitucioneducativoTextBox1.TabIndex = 20
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(13, 209)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(123, 14)
        Me.Label20.TabIndex = 35
        Me.Label20.Text = "Institución educativa:"
        '
        'AñoEmisionTextBox
        '
        Me.AñoEmisionTextBox.Location = New System.Drawing.Point(521, 232)
        Me.AñoEmisionTextBox.Name = "AñoEmisionTextBox"
        Me.AñoEmisionTextBox.Size = New System.Drawing.Size(82, 20)
        Me.AñoEmisionTextBox.TabIndex = 23
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(418, 235)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(80, 14)
        Me.Label19.TabIndex = 33
        Me.Label19.Text = "Año emision:"
        '
        'DocumentoProbatorioTextBox
        '
        Me.DocumentoProbatorioTextBox.Location = New System.Drawing.Point(521, 205)
        Me.DocumentoProbatorioTextBox.Name = "DocumentoProbatorioTextBox"
        Me.DocumentoProbatorioTextBox.Size = New System.Drawing.Size(204, 20)
        Me.DocumentoProbatorioTextBox.TabIndex = 21
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(381, 208)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(134, 14)
        Me.Label18.TabIndex = 31
        Me.Label18.Text = "Documento probatorio:"
        '
        'NivelMaximoEstudioTextBox
        '
        Me.NivelMaximoEstudioTextBox.Location = New System.Drawing.Point(142, 174)
        Me.NivelMaximoEstudioTextBox.Name = "NivelMaximoEstudioTextBox"
        Me.NivelMaximoEstudioTextBox.Size = New System.Drawing.Size(202, 20)
        Me.NivelMaximoEstudioTextBox.TabIndex = 18
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(14, 177)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(110, 14)
        Me.Label17.TabIndex = 29
        Me.Label17.Text = "Nivel max. estudio:"
        '
        'SexoTextBox
        '
        Me.SexoTextBox.Items.AddRange(New Object() {"MASCULINO", "FEMENINO"})
        Me.SexoTextBox.Location = New System.Drawing.Point(521, 143)
        Me.SexoTextBox.Name = "SexoTextBox"
        Me.SexoTextBox.Size = New System.Drawing.Size(204, 22)
        Me.SexoTextBox.TabIndex = 17
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(383, 146)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(40, 14)
        Me.Label16.TabIndex = 27
        Me.Label16.Text = "Sexo :"
        '
        'EstadoCivilTextBox
        '
        Me.EstadoCivilTextBox.Location = New System.Drawing.Point(521, 177)
        Me.EstadoCivilTextBox.Name = "EstadoCivilTextBox"
        Me.EstadoCivilTextBox.Size = New System.Drawing.Size(204, 20)
        Me.EstadoCivilTextBox.TabIndex = 19
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(381, 180)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(76, 14)
        Me.Label15.TabIndex = 25
        Me.Label15.Text = "Estado Civil :"
        '
        'EdadTextBox
        '
        Me.EdadTextBox.Location = New System.Drawing.Point(142, 143)
        Me.EdadTextBox.Name = "EdadTextBox"
        Me.EdadTextBox.Size = New System.Drawing.Size(202, 20)
        Me.EdadTextBox.TabIndex = 16
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(14, 149)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(39, 14)
        Me.Label14.TabIndex = 23
        Me.Label14.Text = "Edad :"
        '
        'LugarNacimientoTextBox
        '
        Me.LugarNacimientoTextBox.Location = New System.Drawing.Point(521, 111)
        Me.LugarNacimientoTextBox.Name = "LugarNacimientoTextBox"
        Me.LugarNacimientoTextBox.Size = New System.Drawing.Size(204, 20)
        Me.LugarNacimientoTextBox.TabIndex = 15
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(383, 111)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(109, 14)
        Me.Label13.TabIndex = 21
        Me.Label13.Text = "Lugar Nacimiento :"
        '
        'FechaNacimientoDateTimePicker
        '
        Me.FechaNacimientoDateTimePicker.Location = New System.Drawing.Point(142, 106)
        Me.FechaNacimientoDateTimePicker.Name = "FechaNacimientoDateTimePicker"
        Me.FechaNacimientoDateTimePicker.Size = New System.Drawing.Size(202, 20)
        Me.FechaNacimientoDateTimePicker.TabIndex = 14
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(13, 111)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(106, 14)
        Me.Label12.TabIndex = 19
        Me.Label12.Text = "Fecha nacimiento:"
        '
        'NombreTextBox
        '
        Me.NombreTextBox.Location = New System.Drawing.Point(114, 15)
        Me.NombreTextBox.Name = "NombreTextBox"
        Me.NombreTextBox.Size = New System.Drawing.Size(668, 20)
        Me.NombreTextBox.TabIndex = 11
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(13, 21)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(64, 14)
        Me.Label11.TabIndex = 17
        Me.Label11.Text = "Nombres :"
        '
        'ApellidoMaternoTextBox
        '
        Me.ApellidoMaternoTextBox.Location = New System.Drawing.Point(115, 68)
        Me.ApellidoMaternoTextBox.Name = "ApellidoMaternoTextBox"
        Me.ApellidoMaternoTextBox.Size = New System.Drawing.Size(668, 20)
        Me.ApellidoMaternoTextBox.TabIndex = 13
        '
        'ApellidoPaternoTextBox
        '
        Me.ApellidoPaternoTextBox.Location = New System.Drawing.Point(114, 42)
        Me.ApellidoPaternoTextBox.Name = "ApellidoPaternoTextBox"
        Me.ApellidoPaternoTextBox.Size = New System.Drawing.Size(669, 20)
        Me.ApellidoPaternoTextBox.TabIndex = 12
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(13, 71)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(105, 14)
        Me.Label10.TabIndex = 12
        Me.Label10.Text = "Apellido materno:" & vbCrLf
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(13, 44)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(101, 14)
        Me.Label9.TabIndex = 12
        Me.Label9.Text = "Apellido Paterno:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(18, 197)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(71, 14)
        Me.Label8.TabIndex = 11
        Me.Label8.Text = "Sustituye a:"
        '
        'SustituyeAComboBox
        '
        Me.SustituyeAComboBox.FormattingEnabled = True
        Me.SustituyeAComboBox.Location = New System.Drawing.Point(112, 187)
        Me.SustituyeAComboBox.Name = "SustituyeAComboBox"
        Me.SustituyeAComboBox.Size = New System.Drawing.Size(271, 22)
        Me.SustituyeAComboBox.TabIndex = 6
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(17, 111)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(91, 14)
        Me.Label7.TabIndex = 9
        Me.Label7.Text = "Departamento :"
        '
        'FechaVencimientoDateTimePicker
        '
        Me.FechaVencimientoDateTimePicker.Location = New System.Drawing.Point(549, 162)
        Me.FechaVencimientoDateTimePicker.Name = "FechaVencimientoDateTimePicker"
        Me.FechaVencimientoDateTimePicker.Size = New System.Drawing.Size(245, 20)
        Me.FechaVencimientoDateTimePicker.TabIndex = 10
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(429, 167)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(114, 14)
        Me.Label6.TabIndex = 7
        Me.Label6.Text = "Fecha Vencimiento:"
        '
        'FechaIngresoDateTimePicker
        '
        Me.FechaIngresoDateTimePicker.Location = New System.Drawing.Point(112, 161)
        Me.FechaIngresoDateTimePicker.Name = "FechaIngresoDateTimePicker"
        Me.FechaIngresoDateTimePicker.Size = New System.Drawing.Size(271, 20)
        Me.FechaIngresoDateTimePicker.TabIndex = 4
        '
        'DepartamentoComboBox
        '
        Me.DepartamentoComboBox.FormattingEnabled = True
        Me.DepartamentoComboBox.Location = New System.Drawing.Point(112, 105)
        Me.DepartamentoComboBox.Name = "DepartamentoComboBox"
        Me.DepartamentoComboBox.Size = New System.Drawing.Size(312, 22)
        Me.DepartamentoComboBox.TabIndex = 3
        '
        'PuestoComboBox
        '
        Me.PuestoComboBox.FormattingEnabled = True
        Me.PuestoComboBox.Location = New System.Drawing.Point(112, 133)
        Me.PuestoComboBox.Name = "PuestoComboBox"
        Me.PuestoComboBox.Size = New System.Drawing.Size(312, 22)
        Me.PuestoComboBox.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(534, 54)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(91, 14)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Tipo Empleado:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(17, 139)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(49, 14)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Puesto:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(18, 167)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(88, 14)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Fecha Ingreso:"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(8, 215)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(810, 297)
        Me.TabControl1.TabIndex = 91
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.Label49)
        Me.TabPage3.Controls.Add(Me.NombreHijos4TextBox)
        Me.TabPage3.Controls.Add(Me.FechaNacimiento4DateTimePicker)
        Me.TabPage3.Controls.Add(Me.Label50)
        Me.TabPage3.Controls.Add(Me.Label47)
        Me.TabPage3.Controls.Add(Me.NombreHijos3TextBox)
        Me.TabPage3.Controls.Add(Me.FechaNacimiento3DateTimePicker)
        Me.TabPage3.Controls.Add(Me.Label48)
        Me.TabPage3.Controls.Add(Me.Label45)
        Me.TabPage3.Controls.Add(Me.NombreHijos2TextBox)
        Me.TabPage3.Controls.Add(Me.FechaNacimiento2DateTimePicker)
        Me.TabPage3.Controls.Add(Me.Label46)
        Me.TabPage3.Controls.Add(Me.Label44)
        Me.TabPage3.Controls.Add(Me.NombreHijos1TextBox)
        Me.TabPage3.Controls.Add(Me.FechaNacimiento1DateTimePicker)
        Me.TabPage3.Controls.Add(Me.Label43)
        Me.TabPage3.Controls.Add(Me.NombreConyugueTextBox)
        Me.TabPage3.Controls.Add(Me.Label42)
        Me.TabPage3.Controls.Add(Me.AvisarATextBox)
        Me.TabPage3.Controls.Add(Me.Label41)
        Me.TabPage3.Controls.Add(Me.NombrePadreTextBox)
        Me.TabPage3.Controls.Add(Me.Label40)
        Me.TabPage3.Controls.Add(Me.NombreMadreTextBox)
        Me.TabPage3.Controls.Add(Me.Label37)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(802, 271)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Beneficiarios"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Label49
        '
        Me.Label49.AutoSize = True
        Me.Label49.Location = New System.Drawing.Point(432, 208)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(106, 14)
        Me.Label49.TabIndex = 106
        Me.Label49.Text = "Fecha nacimiento:"
        '
        'NombreHijos4TextBox
        '
        Me.NombreHijos4TextBox.Location = New System.Drawing.Point(134, 204)
        Me.NombreHijos4TextBox.Name = "NombreHijos4TextBox"
        Me.NombreHijos4TextBox.Size = New System.Drawing.Size(271, 20)
        Me.NombreHijos4TextBox.TabIndex = 55
        '
        'FechaNacimiento4DateTimePicker
        '
        Me.FechaNacimiento4DateTimePicker.Location = New System.Drawing.Point(544, 204)
        Me.FechaNacimiento4DateTimePicker.Name = "FechaNacimiento4DateTimePicker"
        Me.FechaNacimiento4DateTimePicker.Size = New System.Drawing.Size(230, 20)
        Me.FechaNacimiento4DateTimePicker.TabIndex = 56
        '
        'Label50
        '
        Me.Label50.AutoSize = True
        Me.Label50.Location = New System.Drawing.Point(6, 207)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(84, 14)
        Me.Label50.TabIndex = 104
        Me.Label50.Text = "Nombre hijos:"
        '
        'Label47
        '
        Me.Label47.AutoSize = True
        Me.Label47.Location = New System.Drawing.Point(432, 182)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(106, 14)
        Me.Label47.TabIndex = 102
        Me.Label47.Text = "Fecha nacimiento:"
        '
        'NombreHijos3TextBox
        '
        Me.NombreHijos3TextBox.Location = New System.Drawing.Point(134, 178)
        Me.NombreHijos3TextBox.Name = "NombreHijos3TextBox"
        Me.NombreHijos3TextBox.Size = New System.Drawing.Size(271, 20)
        Me.NombreHijos3TextBox.TabIndex = 53
        '
        'FechaNacimiento3DateTimePicker
        '
        Me.FechaNacimiento3DateTimePicker.Location = New System.Drawing.Point(544, 178)
        Me.FechaNacimiento3DateTimePicker.Name = "FechaNacimiento3DateTimePicker"
        Me.FechaNacimiento3DateTimePicker.Size = New System.Drawing.Size(230, 20)
        Me.FechaNacimiento3DateTimePicker.TabIndex = 54
        '
        'Label48
        '
        Me.Label48.AutoSize = True
        Me.Label48.Location = New System.Drawing.Point(6, 181)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(84, 14)
        Me.Label48.TabIndex = 100
        Me.Label48.Text = "Nombre hijos:"
        '
        'Label45
        '
        Me.Label45.AutoSize = True
        Me.Label45.Location = New System.Drawing.Point(432, 156)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(106, 14)
        Me.Label45.TabIndex = 98
        Me.Label45.Text = "Fecha nacimiento:"
        '
        'NombreHijos2TextBox
        '
        Me.NombreHijos2TextBox.Location = New System.Drawing.Point(134, 152)
        Me.NombreHijos2TextBox.Name = "NombreHijos2TextBox"
        Me.NombreHijos2TextBox.Size = New System.Drawing.Size(271, 20)
        Me.NombreHijos2TextBox.TabIndex = 51
        '
        'FechaNacimiento2DateTimePicker
        '
        Me.FechaNacimiento2DateTimePicker.Location = New System.Drawing.Point(544, 152)
        Me.FechaNacimiento2DateTimePicker.Name = "FechaNacimiento2DateTimePicker"
        Me.FechaNacimiento2DateTimePicker.Size = New System.Drawing.Size(230, 20)
        Me.FechaNacimiento2DateTimePicker.TabIndex = 52
        '
        'Label46
        '
        Me.Label46.AutoSize = True
        Me.Label46.Location = New System.Drawing.Point(6, 155)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(84, 14)
        Me.Label46.TabIndex = 96
        Me.Label46.Text = "Nombre hijos:"
        '
        'Label44
        '
        Me.Label44.AutoSize = True
        Me.Label44.Location = New System.Drawing.Point(432, 130)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(106, 14)
        Me.Label44.TabIndex = 94
        Me.Label44.Text = "Fecha nacimiento:"
        '
        'NombreHijos1TextBox
        '
        Me.NombreHijos1TextBox.Location = New System.Drawing.Point(134, 126)
        Me.NombreHijos1TextBox.Name = "NombreHijos1TextBox"
        Me.NombreHijos1TextBox.Size = New System.Drawing.Size(271, 20)
        Me.NombreHijos1TextBox.TabIndex = 49
        '
        'FechaNacimiento1DateTimePicker
        '
        Me.FechaNacimiento1DateTimePicker.Location = New System.Drawing.Point(544, 126)
        Me.FechaNacimiento1DateTimePicker.Name = "FechaNacimiento1DateTimePicker"
        Me.FechaNacimiento1DateTimePicker.Size = New System.Drawing.Size(230, 20)
        Me.FechaNacimiento1DateTimePicker.TabIndex = 50
        '
        'Label43
        '
        Me.Label43.AutoSize = True
        Me.Label43.Location = New System.Drawing.Point(6, 129)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(84, 14)
        Me.Label43.TabIndex = 27
        Me.Label43.Text = "Nombre hijos:"
        '
        'NombreConyugueTextBox
        '
        Me.NombreConyugueTextBox.Location = New System.Drawing.Point(134, 94)
        Me.NombreConyugueTextBox.Name = "NombreConyugueTextBox"
        Me.NombreConyugueTextBox.Size = New System.Drawing.Size(641, 20)
        Me.NombreConyugueTextBox.TabIndex = 48
        '
        'Label42
        '
        Me.Label42.AutoSize = True
        Me.Label42.Location = New System.Drawing.Point(6, 97)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(131, 14)
        Me.Label42.TabIndex = 25
        Me.Label42.Text = "Nombre del conyugue:"
        '
        'AvisarATextBox
        '
        Me.AvisarATextBox.Location = New System.Drawing.Point(182, 68)
        Me.AvisarATextBox.Name = "AvisarATextBox"
        Me.AvisarATextBox.Size = New System.Drawing.Size(593, 20)
        Me.AvisarATextBox.TabIndex = 47
        '
        'Label41
        '
        Me.Label41.AutoSize = True
        Me.Label41.Location = New System.Drawing.Point(6, 71)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(170, 28)
        Me.Label41.TabIndex = 23
        Me.Label41.Text = "En caso de accidente avisar a:" & vbCrLf & vbCrLf
        '
        'NombrePadreTextBox
        '
        Me.NombrePadreTextBox.Location = New System.Drawing.Point(134, 42)
        Me.NombrePadreTextBox.Name = "NombrePadreTextBox"
        Me.NombrePadreTextBox.Size = New System.Drawing.Size(641, 20)
        Me.NombrePadreTextBox.TabIndex = 46
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.Location = New System.Drawing.Point(6, 45)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(109, 14)
        Me.Label40.TabIndex = 21
        Me.Label40.Text = "Nombre del padre:"
        '
        'NombreMadreTextBox
        '
        Me.NombreMadreTextBox.Location = New System.Drawing.Point(134, 16)
        Me.NombreMadreTextBox.Name = "NombreMadreTextBox"
        Me.NombreMadreTextBox.Size = New System.Drawing.Size(641, 20)
        Me.NombreMadreTextBox.TabIndex = 45
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Location = New System.Drawing.Point(6, 19)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(122, 14)
        Me.Label37.TabIndex = 19
        Me.Label37.Text = "Nombre de la madre:"
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Controls.Add(Me.SaveButton)
        Me.Panel2.Controls.Add(Me.ExitButton)
        Me.Panel2.Location = New System.Drawing.Point(596, 525)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(222, 46)
        Me.Panel2.TabIndex = 93
        '
        'SaveButton
        '
        Me.SaveButton.Location = New System.Drawing.Point(10, 6)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(96, 30)
        Me.SaveButton.TabIndex = 1
        Me.SaveButton.Text = "Guardar"
        Me.SaveButton.UseVisualStyleBackColor = True
        '
        'ExitButton
        '
        Me.ExitButton.Location = New System.Drawing.Point(112, 6)
        Me.ExitButton.Name = "ExitButton"
        Me.ExitButton.Size = New System.Drawing.Size(96, 30)
        Me.ExitButton.TabIndex = 0
        Me.ExitButton.Text = "Salir"
        Me.ExitButton.UseVisualStyleBackColor = True
        '
        'CompaniaComboBox
        '
        Me.CompaniaComboBox.FormattingEnabled = True
        Me.CompaniaComboBox.Location = New System.Drawing.Point(112, 49)
        Me.CompaniaComboBox.Name = "CompaniaComboBox"
        Me.CompaniaComboBox.Size = New System.Drawing.Size(407, 22)
        Me.CompaniaComboBox.TabIndex = 1
        '
        'Label54
        '
        Me.Label54.AutoSize = True
        Me.Label54.Location = New System.Drawing.Point(17, 55)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(62, 14)
        Me.Label54.TabIndex = 95
        Me.Label54.Text = "Empresa :"
        '
        'SucursalComboBox
        '
        Me.SucursalComboBox.FormattingEnabled = True
        Me.SucursalComboBox.Location = New System.Drawing.Point(112, 77)
        Me.SucursalComboBox.Name = "SucursalComboBox"
        Me.SucursalComboBox.Size = New System.Drawing.Size(407, 22)
        Me.SucursalComboBox.TabIndex = 2
        '
        'Label55
        '
        Me.Label55.AutoSize = True
        Me.Label55.Location = New System.Drawing.Point(18, 85)
        Me.Label55.Name = "Label55"
        Me.Label55.Size = New System.Drawing.Size(61, 14)
        Me.Label55.TabIndex = 97
        Me.Label55.Text = "Sucursal :"
        '
        'TipoEmpleadoComboBox
        '
        Me.TipoEmpleadoComboBox.FormattingEnabled = True
        Me.TipoEmpleadoComboBox.Location = New System.Drawing.Point(637, 52)
        Me.TipoEmpleadoComboBox.Name = "TipoEmpleadoComboBox"
        Me.TipoEmpleadoComboBox.Size = New System.Drawing.Size(157, 22)
        Me.TipoEmpleadoComboBox.TabIndex = 7
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(534, 85)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 14)
        Me.Label3.TabIndex = 102
        Me.Label3.Text = "Contrato por:"
        '
        'ContratoxTextBox
        '
        Me.ContratoxTextBox.Location = New System.Drawing.Point(637, 82)
        Me.ContratoxTextBox.Name = "ContratoxTextBox"
        Me.ContratoxTextBox.Size = New System.Drawing.Size(157, 20)
        Me.ContratoxTextBox.TabIndex = 8
        '
        'TipoContratoComboBox
        '
        Me.TipoContratoComboBox.FormattingEnabled = True
        Me.TipoContratoComboBox.Items.AddRange(New Object() {"TEMPORAL", "PERMANENTE"})
        Me.TipoContratoComboBox.Location = New System.Drawing.Point(637, 111)
        Me.TipoContratoComboBox.Name = "TipoContratoComboBox"
        Me.TipoContratoComboBox.Size = New System.Drawing.Size(157, 22)
        Me.TipoContratoComboBox.TabIndex = 103
        '
        'Label57
        '
        Me.Label57.AutoSize = True
        Me.Label57.Location = New System.Drawing.Point(531, 114)
        Me.Label57.Name = "Label57"
        Me.Label57.Size = New System.Drawing.Size(100, 14)
        Me.Label57.TabIndex = 104
        Me.Label57.Text = "Tipo de contrato:"
        '
        'NC810010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(826, 609)
        Me.Controls.Add(Me.Label57)
        Me.Controls.Add(Me.TipoContratoComboBox)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ContratoxTextBox)
        Me.Controls.Add(Me.TipoEmpleadoComboBox)
        Me.Controls.Add(Me.SucursalComboBox)
        Me.Controls.Add(Me.Label55)
        Me.Controls.Add(Me.CompaniaComboBox)
        Me.Controls.Add(Me.Label54)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.PuestoComboBox)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.DepartamentoComboBox)
        Me.Controls.Add(Me.FechaIngresoDateTimePicker)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.FechaVencimientoDateTimePicker)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.SustituyeAComboBox)
        Me.Controls.Add(Me.Label8)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(836, 638)
        Me.Name = "NC810010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NC800010"
        Me.Panel5.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents ApellidoMaternoTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ApellidoPaternoTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents SustituyeAComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents FechaVencimientoDateTimePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents FechaIngresoDateTimePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents DepartamentoComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents PuestoComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents NombreTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents LugarNacimientoTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents FechaNacimientoDateTimePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents EstadoCivilTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents EdadTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents SexoTextBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents AñoEmisionTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents DocumentoProbatorioTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents NivelMaximoEstudioTextBox As System.Windows.Forms.TextBox
    Friend WithEvents NombreCarreraTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents InstitucioneducativoTextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents CreditoFonacotComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents CreditoInfonavitComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents CreditoFonacotrTextBox As System.Windows.Forms.TextBox
    Friend WithEvents NumeroCreditoTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents RFCTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents UMFTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents ImssTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents NumeroInteriorTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents NumeroExteriorTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents CalleTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents MunicipioTextBox As System.Windows.Forms.TextBox
    Friend WithEvents cmbEstado As System.Windows.Forms.ComboBox
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents ColoniaTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents TelefonosTextBox As System.Windows.Forms.TextBox
    Friend WithEvents CuentadeBancoTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents CodigoPostalTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents CurpTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents eMailTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents SaveButton As System.Windows.Forms.Button
    Friend WithEvents ExitButton As System.Windows.Forms.Button
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents AvisarATextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents NombrePadreTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents NombreMadreTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents NombreConyugueTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents NombreHijos4TextBox As System.Windows.Forms.TextBox
    Friend WithEvents FechaNacimiento4DateTimePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents NombreHijos3TextBox As System.Windows.Forms.TextBox
    Friend WithEvents FechaNacimiento3DateTimePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents NombreHijos2TextBox As System.Windows.Forms.TextBox
    Friend WithEvents FechaNacimiento2DateTimePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents NombreHijos1TextBox As System.Windows.Forms.TextBox
    Friend WithEvents FechaNacimiento1DateTimePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents SalarioDiarioIntegradoTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label53 As System.Windows.Forms.Label
    Friend WithEvents SalarioDiarioTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label52 As System.Windows.Forms.Label
    Friend WithEvents SueldoMensualTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label51 As System.Windows.Forms.Label
    Friend WithEvents CompaniaComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label54 As System.Windows.Forms.Label
    Friend WithEvents SucursalComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label55 As System.Windows.Forms.Label
    Friend WithEvents TipoEmpleadoComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ContratoxTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label56 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TipoContratoComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label57 As System.Windows.Forms.Label
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
End Class
End Namespace
