Namespace ESPIRIT.CAPTURAS
Partial Class NC890011
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnCerrar As System.Windows.Forms.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents txtDescripcion As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtCuenta As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmbTipoFactor As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtSueldo As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtPlazas As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtActividad1 As System.Windows.Forms.TextBox
    Friend WithEvents txtActividad2 As System.Windows.Forms.TextBox
    Friend WithEvents txtcvePuesto As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtCoutaSind As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cmbOcupacionSTPS As System.Windows.Forms.ComboBox
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents txtProy_Cextra As System.Windows.Forms.TextBox
    Friend WithEvents txtProy_Pdom As System.Windows.Forms.TextBox
    Friend WithEvents txtProy_Horas As System.Windows.Forms.TextBox
    Friend WithEvents txtProy_Dias As System.Windows.Forms.TextBox
    Friend WithEvents txtProy_Importe As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents cmbDependJerar As System.Windows.Forms.ComboBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents cmbFrecuencia As System.Windows.Forms.ComboBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents cmbDiasMes As System.Windows.Forms.ComboBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents txtValorI As System.Windows.Forms.TextBox
    Friend WithEvents cmbTipoValor As System.Windows.Forms.ComboBox
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents btnReplicar As System.Windows.Forms.Button
    Friend WithEvents btnSeleccion As System.Windows.Forms.Button
    Friend WithEvents chlCatagoriasDepto As System.Windows.Forms.CheckedListBox
    Friend WithEvents lblReplicado As System.Windows.Forms.Label
    Friend WithEvents chkActivo As System.Windows.Forms.CheckBox

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NC890011))
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.btnCerrar = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.chkActivo = New System.Windows.Forms.CheckBox()
        Me.cmbDependJerar = New System.Windows.Forms.ComboBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.cmbOcupacionSTPS = New System.Windows.Forms.ComboBox()
        Me.txtCoutaSind = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtActividad2 = New System.Windows.Forms.TextBox()
        Me.txtActividad1 = New System.Windows.Forms.TextBox()
        Me.txtPlazas = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtSueldo = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmbTipoFactor = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtCuenta = New System.Windows.Forms.TextBox()
        Me.txtDescripcion = New System.Windows.Forms.TextBox()
        Me.txtcvePuesto = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.cmbTipoValor = New System.Windows.Forms.ComboBox()
        Me.txtValorI = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.cmbDiasMes = New System.Windows.Forms.ComboBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.cmbFrecuencia = New System.Windows.Forms.ComboBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.txtProy_Cextra = New System.Windows.Forms.TextBox()
        Me.txtProy_Pdom = New System.Windows.Forms.TextBox()
        Me.txtProy_Horas = New System.Windows.Forms.TextBox()
        Me.txtProy_Dias = New System.Windows.Forms.TextBox()
        Me.txtProy_Importe = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.btnReplicar = New System.Windows.Forms.Button()
        Me.btnSeleccion = New System.Windows.Forms.Button()
        Me.chlCatagoriasDepto = New System.Windows.Forms.CheckedListBox()
        Me.lblReplicado = New System.Windows.Forms.Label()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.SuspendLayout()
        '
        'staBar
        '
        Me.staBar.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.staBar.Location = New System.Drawing.Point(0, 442)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(688, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 78
        Me.staBar.Text = "staBar"
        '
        'sbpEsc
        '
        Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Name = "sbpEsc"
        Me.sbpEsc.Text = "<Esc> Menú anterior"
        Me.sbpEsc.Width = 122
        '
        'sbpMensaje
        '
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Name = "sbpMensaje"
        Me.sbpMensaje.Width = 566
        '
        'btnCerrar
        '
        Me.btnCerrar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCerrar.Image = CType(resources.GetObject("btnCerrar.Image"), System.Drawing.Image)
        Me.btnCerrar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCerrar.Location = New System.Drawing.Point(112, 8)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(96, 32)
        Me.btnCerrar.TabIndex = 11
        Me.btnCerrar.Text = "Cerrar"
        Me.btnCerrar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.btnCerrar)
        Me.Panel2.Controls.Add(Me.btnAceptar)
        Me.Panel2.Location = New System.Drawing.Point(464, 390)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(216, 48)
        Me.Panel2.TabIndex = 1
        '
        'btnAceptar
        '
        Me.btnAceptar.Image = CType(resources.GetObject("btnAceptar.Image"), System.Drawing.Image)
        Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAceptar.Location = New System.Drawing.Point(8, 8)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(96, 32)
        Me.btnAceptar.TabIndex = 12
        Me.btnAceptar.Text = "Aceptar"
        Me.btnAceptar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel3
        '
        Me.Panel3.BackgroundImage = CType(resources.GetObject("Panel3.BackgroundImage"), System.Drawing.Image)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.Label1)
        Me.Panel3.Controls.Add(Me.LinkLabel1)
        Me.Panel3.Location = New System.Drawing.Point(8, 8)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(672, 32)
        Me.Panel3.TabIndex = 79
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Arial Rounded MT Bold", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(638, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "PUESTO UNICO"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LinkLabel1
        '
        Me.LinkLabel1.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.LinkLabel1.Image = CType(resources.GetObject("LinkLabel1.Image"), System.Drawing.Image)
        Me.LinkLabel1.Location = New System.Drawing.Point(638, 0)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(32, 30)
        Me.LinkLabel1.TabIndex = 80
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl1.Location = New System.Drawing.Point(8, 48)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(672, 336)
        Me.TabControl1.TabIndex = 81
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Panel1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 23)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(664, 309)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Generales"
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.lblReplicado)
        Me.Panel1.Controls.Add(Me.chkActivo)
        Me.Panel1.Controls.Add(Me.cmbDependJerar)
        Me.Panel1.Controls.Add(Me.Label16)
        Me.Panel1.Controls.Add(Me.Label10)
        Me.Panel1.Controls.Add(Me.cmbOcupacionSTPS)
        Me.Panel1.Controls.Add(Me.txtCoutaSind)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Controls.Add(Me.txtPlazas)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.txtSueldo)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.cmbTipoFactor)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.txtCuenta)
        Me.Panel1.Controls.Add(Me.txtDescripcion)
        Me.Panel1.Controls.Add(Me.txtcvePuesto)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel1.Location = New System.Drawing.Point(0, 4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(664, 305)
        Me.Panel1.TabIndex = 81
        '
        'chkActivo
        '
        Me.chkActivo.AutoSize = True
        Me.chkActivo.Location = New System.Drawing.Point(585, 10)
        Me.chkActivo.Name = "chkActivo"
        Me.chkActivo.Size = New System.Drawing.Size(60, 18)
        Me.chkActivo.TabIndex = 32
        Me.chkActivo.Text = "Activo"
        Me.chkActivo.UseVisualStyleBackColor = True
        '
        'cmbDependJerar
        '
        Me.cmbDependJerar.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDependJerar.FormattingEnabled = True
        Me.cmbDependJerar.Location = New System.Drawing.Point(158, 191)
        Me.cmbDependJerar.Name = "cmbDependJerar"
        Me.cmbDependJerar.Size = New System.Drawing.Size(370, 22)
        Me.cmbDependJerar.TabIndex = 31
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(16, 194)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(139, 14)
        Me.Label16.TabIndex = 30
        Me.Label16.Text = "Dependencia Jerarquica"
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(16, 160)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(136, 16)
        Me.Label10.TabIndex = 29
        Me.Label10.Text = "Clave Ocupacion STPS"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbOcupacionSTPS
        '
        Me.cmbOcupacionSTPS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOcupacionSTPS.FormattingEnabled = True
        Me.cmbOcupacionSTPS.Location = New System.Drawing.Point(158, 158)
        Me.cmbOcupacionSTPS.Name = "cmbOcupacionSTPS"
        Me.cmbOcupacionSTPS.Size = New System.Drawing.Size(490, 22)
        Me.cmbOcupacionSTPS.TabIndex = 28
        '
        'txtCoutaSind
        '
        Me.txtCoutaSind.Location = New System.Drawing.Point(370, 129)
        Me.txtCoutaSind.Name = "txtCoutaSind"
        Me.txtCoutaSind.Size = New System.Drawing.Size(100, 20)
        Me.txtCoutaSind.TabIndex = 27
        Me.txtCoutaSind.Text = "0"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(280, 131)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(88, 16)
        Me.Label9.TabIndex = 26
        Me.Label9.Text = "Cuota Sindical"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtActividad2)
        Me.GroupBox1.Controls.Add(Me.txtActividad1)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 222)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(632, 76)
        Me.GroupBox1.TabIndex = 23
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Actividad Puesto"
        '
        'txtActividad2
        '
        Me.txtActividad2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtActividad2.Location = New System.Drawing.Point(8, 50)
        Me.txtActividad2.MaxLength = 250
        Me.txtActividad2.Name = "txtActividad2"
        Me.txtActividad2.Size = New System.Drawing.Size(613, 20)
        Me.txtActividad2.TabIndex = 1
        '
        'txtActividad1
        '
        Me.txtActividad1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtActividad1.Location = New System.Drawing.Point(8, 25)
        Me.txtActividad1.MaxLength = 250
        Me.txtActividad1.Name = "txtActividad1"
        Me.txtActividad1.Size = New System.Drawing.Size(613, 20)
        Me.txtActividad1.TabIndex = 0
        '
        'txtPlazas
        '
        Me.txtPlazas.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtPlazas.Location = New System.Drawing.Point(370, 100)
        Me.txtPlazas.Name = "txtPlazas"
        Me.txtPlazas.Size = New System.Drawing.Size(100, 20)
        Me.txtPlazas.TabIndex = 22
        Me.txtPlazas.Text = "0"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(322, 102)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(45, 16)
        Me.Label7.TabIndex = 21
        Me.Label7.Text = "Plazas"
        '
        'txtSueldo
        '
        Me.txtSueldo.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtSueldo.Location = New System.Drawing.Point(96, 100)
        Me.txtSueldo.Name = "txtSueldo"
        Me.txtSueldo.Size = New System.Drawing.Size(100, 20)
        Me.txtSueldo.TabIndex = 20
        Me.txtSueldo.Text = "0"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(16, 102)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(76, 16)
        Me.Label6.TabIndex = 19
        Me.Label6.Text = "Sueldo Base"
        '
        'cmbTipoFactor
        '
        Me.cmbTipoFactor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoFactor.Location = New System.Drawing.Point(96, 68)
        Me.cmbTipoFactor.Name = "cmbTipoFactor"
        Me.cmbTipoFactor.Size = New System.Drawing.Size(326, 22)
        Me.cmbTipoFactor.TabIndex = 18
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(16, 71)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(71, 16)
        Me.Label4.TabIndex = 17
        Me.Label4.Text = "Tipo Factor"
        '
        'txtCuenta
        '
        Me.txtCuenta.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCuenta.Location = New System.Drawing.Point(96, 129)
        Me.txtCuenta.Name = "txtCuenta"
        Me.txtCuenta.Size = New System.Drawing.Size(168, 20)
        Me.txtCuenta.TabIndex = 16
        '
        'txtDescripcion
        '
        Me.txtDescripcion.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtDescripcion.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDescripcion.Location = New System.Drawing.Point(192, 39)
        Me.txtDescripcion.MaxLength = 80
        Me.txtDescripcion.Name = "txtDescripcion"
        Me.txtDescripcion.Size = New System.Drawing.Size(456, 20)
        Me.txtDescripcion.TabIndex = 1
        '
        'txtcvePuesto
        '
        Me.txtcvePuesto.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtcvePuesto.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtcvePuesto.Location = New System.Drawing.Point(60, 39)
        Me.txtcvePuesto.MaxLength = 10
        Me.txtcvePuesto.Name = "txtcvePuesto"
        Me.txtcvePuesto.Size = New System.Drawing.Size(56, 20)
        Me.txtcvePuesto.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(135, 41)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(52, 16)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Nombre"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(16, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(38, 16)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Clave"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(16, 130)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(49, 16)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Cuenta"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.SystemColors.Control
        Me.TabPage2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TabPage2.Controls.Add(Me.GroupBox3)
        Me.TabPage2.Controls.Add(Me.GroupBox2)
        Me.TabPage2.Location = New System.Drawing.Point(4, 23)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(664, 309)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Otros"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.cmbTipoValor)
        Me.GroupBox3.Controls.Add(Me.txtValorI)
        Me.GroupBox3.Controls.Add(Me.Label21)
        Me.GroupBox3.Controls.Add(Me.cmbDiasMes)
        Me.GroupBox3.Controls.Add(Me.Label20)
        Me.GroupBox3.Controls.Add(Me.Label18)
        Me.GroupBox3.Controls.Add(Me.cmbFrecuencia)
        Me.GroupBox3.Controls.Add(Me.Label17)
        Me.GroupBox3.Location = New System.Drawing.Point(228, 8)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(217, 171)
        Me.GroupBox3.TabIndex = 1
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Vales Despensa"
        '
        'cmbTipoValor
        '
        Me.cmbTipoValor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoValor.FormattingEnabled = True
        Me.cmbTipoValor.Items.AddRange(New Object() {"Porcentaje", "Importe"})
        Me.cmbTipoValor.Location = New System.Drawing.Point(81, 80)
        Me.cmbTipoValor.Name = "cmbTipoValor"
        Me.cmbTipoValor.Size = New System.Drawing.Size(121, 22)
        Me.cmbTipoValor.TabIndex = 10
        '
        'txtValorI
        '
        Me.txtValorI.Location = New System.Drawing.Point(81, 108)
        Me.txtValorI.Name = "txtValorI"
        Me.txtValorI.Size = New System.Drawing.Size(77, 20)
        Me.txtValorI.TabIndex = 9
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(6, 112)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(35, 14)
        Me.Label21.TabIndex = 7
        Me.Label21.Text = "Valor"
        '
        'cmbDiasMes
        '
        Me.cmbDiasMes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDiasMes.FormattingEnabled = True
        Me.cmbDiasMes.Items.AddRange(New Object() {"Mes Calendario", "30 Dias Fijos"})
        Me.cmbDiasMes.Location = New System.Drawing.Point(81, 52)
        Me.cmbDiasMes.Name = "cmbDiasMes"
        Me.cmbDiasMes.Size = New System.Drawing.Size(122, 22)
        Me.cmbDiasMes.TabIndex = 5
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(6, 83)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(62, 14)
        Me.Label20.TabIndex = 4
        Me.Label20.Text = "Tipo Valor"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(6, 57)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(57, 14)
        Me.Label18.TabIndex = 2
        Me.Label18.Text = "Dias Mes"
        '
        'cmbFrecuencia
        '
        Me.cmbFrecuencia.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFrecuencia.FormattingEnabled = True
        Me.cmbFrecuencia.Items.AddRange(New Object() {"No Aplica", "Cada Nomina", "Fin de Mes"})
        Me.cmbFrecuencia.Location = New System.Drawing.Point(81, 25)
        Me.cmbFrecuencia.Name = "cmbFrecuencia"
        Me.cmbFrecuencia.Size = New System.Drawing.Size(122, 22)
        Me.cmbFrecuencia.TabIndex = 1
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(6, 29)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(67, 14)
        Me.Label17.TabIndex = 0
        Me.Label17.Text = "Frecuencia"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtProy_Cextra)
        Me.GroupBox2.Controls.Add(Me.txtProy_Pdom)
        Me.GroupBox2.Controls.Add(Me.txtProy_Horas)
        Me.GroupBox2.Controls.Add(Me.txtProy_Dias)
        Me.GroupBox2.Controls.Add(Me.txtProy_Importe)
        Me.GroupBox2.Controls.Add(Me.Label15)
        Me.GroupBox2.Controls.Add(Me.Label14)
        Me.GroupBox2.Controls.Add(Me.Label13)
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(214, 171)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Proyeccion"
        '
        'txtProy_Cextra
        '
        Me.txtProy_Cextra.Location = New System.Drawing.Point(119, 138)
        Me.txtProy_Cextra.MaxLength = 2
        Me.txtProy_Cextra.Name = "txtProy_Cextra"
        Me.txtProy_Cextra.Size = New System.Drawing.Size(83, 20)
        Me.txtProy_Cextra.TabIndex = 9
        '
        'txtProy_Pdom
        '
        Me.txtProy_Pdom.Location = New System.Drawing.Point(119, 109)
        Me.txtProy_Pdom.MaxLength = 2
        Me.txtProy_Pdom.Name = "txtProy_Pdom"
        Me.txtProy_Pdom.Size = New System.Drawing.Size(83, 20)
        Me.txtProy_Pdom.TabIndex = 8
        '
        'txtProy_Horas
        '
        Me.txtProy_Horas.Location = New System.Drawing.Point(119, 80)
        Me.txtProy_Horas.MaxLength = 2
        Me.txtProy_Horas.Name = "txtProy_Horas"
        Me.txtProy_Horas.Size = New System.Drawing.Size(83, 20)
        Me.txtProy_Horas.TabIndex = 7
        '
        'txtProy_Dias
        '
        Me.txtProy_Dias.Location = New System.Drawing.Point(119, 54)
        Me.txtProy_Dias.MaxLength = 3
        Me.txtProy_Dias.Name = "txtProy_Dias"
        Me.txtProy_Dias.Size = New System.Drawing.Size(83, 20)
        Me.txtProy_Dias.TabIndex = 6
        '
        'txtProy_Importe
        '
        Me.txtProy_Importe.Location = New System.Drawing.Point(119, 26)
        Me.txtProy_Importe.MaxLength = 15
        Me.txtProy_Importe.Name = "txtProy_Importe"
        Me.txtProy_Importe.Size = New System.Drawing.Size(83, 20)
        Me.txtProy_Importe.TabIndex = 5
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(16, 141)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(88, 14)
        Me.Label15.TabIndex = 4
        Me.Label15.Text = "Cuartos Extras"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(16, 112)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(95, 14)
        Me.Label14.TabIndex = 3
        Me.Label14.Text = "Prima Dominical"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(16, 83)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(39, 14)
        Me.Label13.TabIndex = 2
        Me.Label13.Text = "Horas"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(16, 57)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(30, 14)
        Me.Label12.TabIndex = 1
        Me.Label12.Text = "Dias"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(16, 29)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(51, 14)
        Me.Label11.TabIndex = 0
        Me.Label11.Text = "Importe"
        '
        'TabPage3
        '
        Me.TabPage3.BackColor = System.Drawing.SystemColors.Control
        Me.TabPage3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TabPage3.Controls.Add(Me.GroupBox4)
        Me.TabPage3.Location = New System.Drawing.Point(4, 23)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(664, 309)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Replica"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.btnReplicar)
        Me.GroupBox4.Controls.Add(Me.btnSeleccion)
        Me.GroupBox4.Controls.Add(Me.chlCatagoriasDepto)
        Me.GroupBox4.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(403, 298)
        Me.GroupBox4.TabIndex = 0
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Categorias de Departamento"
        '
        'btnReplicar
        '
        Me.btnReplicar.Location = New System.Drawing.Point(264, 267)
        Me.btnReplicar.Name = "btnReplicar"
        Me.btnReplicar.Size = New System.Drawing.Size(120, 23)
        Me.btnReplicar.TabIndex = 2
        Me.btnReplicar.Text = "Replicar"
        Me.btnReplicar.UseVisualStyleBackColor = True
        '
        'btnSeleccion
        '
        Me.btnSeleccion.Location = New System.Drawing.Point(17, 267)
        Me.btnSeleccion.Name = "btnSeleccion"
        Me.btnSeleccion.Size = New System.Drawing.Size(120, 23)
        Me.btnSeleccion.TabIndex = 1
        Me.btnSeleccion.Text = "Seleccionar Todo"
        Me.btnSeleccion.UseVisualStyleBackColor = True
        '
        'chlCatagoriasDepto
        '
        Me.chlCatagoriasDepto.FormattingEnabled = True
        Me.chlCatagoriasDepto.Location = New System.Drawing.Point(6, 19)
        Me.chlCatagoriasDepto.Name = "chlCatagoriasDepto"
        Me.chlCatagoriasDepto.Size = New System.Drawing.Size(391, 244)
        Me.chlCatagoriasDepto.TabIndex = 0
        '
        'lblReplicado
        '
        Me.lblReplicado.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblReplicado.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.lblReplicado.Location = New System.Drawing.Point(440, 10)
        Me.lblReplicado.Name = "lblReplicado"
        Me.lblReplicado.Size = New System.Drawing.Size(108, 17)
        Me.lblReplicado.TabIndex = 33
        Me.lblReplicado.Text = "NO REPLICADO"
        Me.lblReplicado.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'NC890011
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(688, 466)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel2)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NC890011"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NC890011"
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
