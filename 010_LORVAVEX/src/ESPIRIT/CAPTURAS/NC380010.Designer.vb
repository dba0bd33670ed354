Namespace ESPIRIT.CAPTURAS
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NC380010
	Inherits System.Windows.Forms.Form

	'Form reemplaza a Dispose para limpiar la lista de componentes.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NC380010))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.picEstatusInactivo = New System.Windows.Forms.PictureBox()
        Me.picEstatusActivo = New System.Windows.Forms.PictureBox()
        Me.lblDescPuesto = New System.Windows.Forms.Label()
        Me.lblPuesto = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.lblDescDepto = New System.Windows.Forms.Label()
        Me.lblDepto = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.lblNombre = New System.Windows.Forms.Label()
        Me.lblMaterno = New System.Windows.Forms.Label()
        Me.lblPaterno = New System.Windows.Forms.Label()
        Me.picFoto = New System.Windows.Forms.PictureBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtClaveTrabajador = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.txtNumSemana = New System.Windows.Forms.TextBox()
        Me.txtCuartosExtras = New System.Windows.Forms.TextBox()
        Me.rbCuartosExtras = New System.Windows.Forms.RadioButton()
        Me.txtExtraFijo = New System.Windows.Forms.TextBox()
        Me.rbExtraFijo = New System.Windows.Forms.RadioButton()
        Me.rbFestivo = New System.Windows.Forms.RadioButton()
        Me.rbDescansos = New System.Windows.Forms.RadioButton()
        Me.dgDatos = New System.Windows.Forms.DataGrid()
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle()
        Me.btnAgregar = New System.Windows.Forms.Button()
        Me.txtFestivo = New System.Windows.Forms.TextBox()
        Me.txtDescanso = New System.Windows.Forms.TextBox()
        Me.txtTiempoExtra = New System.Windows.Forms.TextBox()
        Me.txtPeriodo = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.rbTExtra = New System.Windows.Forms.RadioButton()
        Me.dtpFecha = New System.Windows.Forms.DateTimePicker()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.btnBorrar = New System.Windows.Forms.Button()
        Me.btnCerrar = New System.Windows.Forms.Button()
        Me.btnExportar = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.cmbEjercicio = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.picEstatusInactivo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picEstatusActivo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picFoto, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel5.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(690, 32)
        Me.Panel1.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Arial Rounded MT Bold", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(688, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "CAPTURA TIEMPO EXTRA"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.cmbEmpresa)
        Me.Panel2.Controls.Add(Me.Label9)
        Me.Panel2.Controls.Add(Me.picEstatusInactivo)
        Me.Panel2.Controls.Add(Me.picEstatusActivo)
        Me.Panel2.Controls.Add(Me.lblDescPuesto)
        Me.Panel2.Controls.Add(Me.lblPuesto)
        Me.Panel2.Controls.Add(Me.Label14)
        Me.Panel2.Controls.Add(Me.lblDescDepto)
        Me.Panel2.Controls.Add(Me.lblDepto)
        Me.Panel2.Controls.Add(Me.Label11)
        Me.Panel2.Controls.Add(Me.lblNombre)
        Me.Panel2.Controls.Add(Me.lblMaterno)
        Me.Panel2.Controls.Add(Me.lblPaterno)
        Me.Panel2.Controls.Add(Me.picFoto)
        Me.Panel2.Controls.Add(Me.Label5)
        Me.Panel2.Controls.Add(Me.Label4)
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Controls.Add(Me.txtClaveTrabajador)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Location = New System.Drawing.Point(8, 48)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(689, 170)
        Me.Panel2.TabIndex = 1
        '
        'cmbEmpresa
        '
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.Location = New System.Drawing.Point(136, 5)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Size = New System.Drawing.Size(543, 22)
        Me.cmbEmpresa.TabIndex = 21
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(19, 8)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(100, 16)
        Me.Label9.TabIndex = 20
        Me.Label9.Text = "Empresa"
        '
        'picEstatusInactivo
        '
        Me.picEstatusInactivo.Image = CType(resources.GetObject("picEstatusInactivo.Image"), System.Drawing.Image)
        Me.picEstatusInactivo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.picEstatusInactivo.Location = New System.Drawing.Point(216, 33)
        Me.picEstatusInactivo.Name = "picEstatusInactivo"
        Me.picEstatusInactivo.Size = New System.Drawing.Size(16, 16)
        Me.picEstatusInactivo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picEstatusInactivo.TabIndex = 18
        Me.picEstatusInactivo.TabStop = False
        '
        'picEstatusActivo
        '
        Me.picEstatusActivo.Image = CType(resources.GetObject("picEstatusActivo.Image"), System.Drawing.Image)
        Me.picEstatusActivo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.picEstatusActivo.Location = New System.Drawing.Point(216, 32)
        Me.picEstatusActivo.Name = "picEstatusActivo"
        Me.picEstatusActivo.Size = New System.Drawing.Size(16, 16)
        Me.picEstatusActivo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picEstatusActivo.TabIndex = 19
        Me.picEstatusActivo.TabStop = False
        '
        'lblDescPuesto
        '
        Me.lblDescPuesto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDescPuesto.Location = New System.Drawing.Point(184, 146)
        Me.lblDescPuesto.Name = "lblDescPuesto"
        Me.lblDescPuesto.Size = New System.Drawing.Size(248, 16)
        Me.lblDescPuesto.TabIndex = 17
        '
        'lblPuesto
        '
        Me.lblPuesto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPuesto.Location = New System.Drawing.Point(136, 146)
        Me.lblPuesto.Name = "lblPuesto"
        Me.lblPuesto.Size = New System.Drawing.Size(40, 16)
        Me.lblPuesto.TabIndex = 16
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(16, 146)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(52, 14)
        Me.Label14.TabIndex = 15
        Me.Label14.Text = "Puesto :"
        '
        'lblDescDepto
        '
        Me.lblDescDepto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDescDepto.Location = New System.Drawing.Point(184, 124)
        Me.lblDescDepto.Name = "lblDescDepto"
        Me.lblDescDepto.Size = New System.Drawing.Size(248, 16)
        Me.lblDescDepto.TabIndex = 14
        '
        'lblDepto
        '
        Me.lblDepto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDepto.Location = New System.Drawing.Point(136, 124)
        Me.lblDepto.Name = "lblDepto"
        Me.lblDepto.Size = New System.Drawing.Size(40, 16)
        Me.lblDepto.TabIndex = 13
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(16, 124)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(91, 14)
        Me.Label11.TabIndex = 12
        Me.Label11.Text = "Departamento :"
        '
        'lblNombre
        '
        Me.lblNombre.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNombre.Location = New System.Drawing.Point(136, 102)
        Me.lblNombre.Name = "lblNombre"
        Me.lblNombre.Size = New System.Drawing.Size(296, 16)
        Me.lblNombre.TabIndex = 11
        '
        'lblMaterno
        '
        Me.lblMaterno.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMaterno.Location = New System.Drawing.Point(136, 81)
        Me.lblMaterno.Name = "lblMaterno"
        Me.lblMaterno.Size = New System.Drawing.Size(296, 16)
        Me.lblMaterno.TabIndex = 10
        '
        'lblPaterno
        '
        Me.lblPaterno.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPaterno.Location = New System.Drawing.Point(136, 59)
        Me.lblPaterno.Name = "lblPaterno"
        Me.lblPaterno.Size = New System.Drawing.Size(296, 16)
        Me.lblPaterno.TabIndex = 9
        '
        'picFoto
        '
        Me.picFoto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picFoto.Location = New System.Drawing.Point(527, 41)
        Me.picFoto.Name = "picFoto"
        Me.picFoto.Size = New System.Drawing.Size(112, 120)
        Me.picFoto.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picFoto.TabIndex = 8
        Me.picFoto.TabStop = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(16, 102)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(75, 14)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Nombre (s) :"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(16, 81)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(73, 14)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "A. Materno :"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(16, 59)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(70, 14)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "A. Paterno :"
        '
        'txtClaveTrabajador
        '
        Me.txtClaveTrabajador.Location = New System.Drawing.Point(136, 31)
        Me.txtClaveTrabajador.MaxLength = 8
        Me.txtClaveTrabajador.Name = "txtClaveTrabajador"
        Me.txtClaveTrabajador.Size = New System.Drawing.Size(72, 20)
        Me.txtClaveTrabajador.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 33)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(104, 14)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Clave Trabajador :"
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.Label10)
        Me.Panel3.Controls.Add(Me.cmbEjercicio)
        Me.Panel3.Controls.Add(Me.txtNumSemana)
        Me.Panel3.Controls.Add(Me.txtCuartosExtras)
        Me.Panel3.Controls.Add(Me.rbCuartosExtras)
        Me.Panel3.Controls.Add(Me.txtExtraFijo)
        Me.Panel3.Controls.Add(Me.rbExtraFijo)
        Me.Panel3.Controls.Add(Me.rbFestivo)
        Me.Panel3.Controls.Add(Me.rbDescansos)
        Me.Panel3.Controls.Add(Me.dgDatos)
        Me.Panel3.Controls.Add(Me.btnAgregar)
        Me.Panel3.Controls.Add(Me.txtFestivo)
        Me.Panel3.Controls.Add(Me.txtDescanso)
        Me.Panel3.Controls.Add(Me.txtTiempoExtra)
        Me.Panel3.Controls.Add(Me.txtPeriodo)
        Me.Panel3.Controls.Add(Me.Label7)
        Me.Panel3.Controls.Add(Me.Label6)
        Me.Panel3.Controls.Add(Me.rbTExtra)
        Me.Panel3.Controls.Add(Me.dtpFecha)
        Me.Panel3.Controls.Add(Me.Label8)
        Me.Panel3.Location = New System.Drawing.Point(8, 223)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(690, 236)
        Me.Panel3.TabIndex = 2
        '
        'txtNumSemana
        '
        Me.txtNumSemana.Location = New System.Drawing.Point(154, 52)
        Me.txtNumSemana.MaxLength = 2
        Me.txtNumSemana.Name = "txtNumSemana"
        Me.txtNumSemana.Size = New System.Drawing.Size(41, 20)
        Me.txtNumSemana.TabIndex = 25
        '
        'txtCuartosExtras
        '
        Me.txtCuartosExtras.Location = New System.Drawing.Point(529, 51)
        Me.txtCuartosExtras.Name = "txtCuartosExtras"
        Me.txtCuartosExtras.Size = New System.Drawing.Size(60, 20)
        Me.txtCuartosExtras.TabIndex = 24
        '
        'rbCuartosExtras
        '
        Me.rbCuartosExtras.AutoSize = True
        Me.rbCuartosExtras.Location = New System.Drawing.Point(525, 31)
        Me.rbCuartosExtras.Name = "rbCuartosExtras"
        Me.rbCuartosExtras.Size = New System.Drawing.Size(73, 18)
        Me.rbCuartosExtras.TabIndex = 23
        Me.rbCuartosExtras.TabStop = True
        Me.rbCuartosExtras.Text = "C. Extras"
        Me.rbCuartosExtras.UseVisualStyleBackColor = True
        '
        'txtExtraFijo
        '
        Me.txtExtraFijo.Location = New System.Drawing.Point(450, 51)
        Me.txtExtraFijo.Name = "txtExtraFijo"
        Me.txtExtraFijo.Size = New System.Drawing.Size(60, 20)
        Me.txtExtraFijo.TabIndex = 22
        Me.txtExtraFijo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'rbExtraFijo
        '
        Me.rbExtraFijo.Location = New System.Drawing.Point(445, 28)
        Me.rbExtraFijo.Name = "rbExtraFijo"
        Me.rbExtraFijo.Size = New System.Drawing.Size(74, 24)
        Me.rbExtraFijo.TabIndex = 21
        Me.rbExtraFijo.Text = "Extra Fijo"
        '
        'rbFestivo
        '
        Me.rbFestivo.Location = New System.Drawing.Point(373, 31)
        Me.rbFestivo.Name = "rbFestivo"
        Me.rbFestivo.Size = New System.Drawing.Size(71, 16)
        Me.rbFestivo.TabIndex = 19
        Me.rbFestivo.Text = "Festivos"
        '
        'rbDescansos
        '
        Me.rbDescansos.Location = New System.Drawing.Point(281, 31)
        Me.rbDescansos.Name = "rbDescansos"
        Me.rbDescansos.Size = New System.Drawing.Size(89, 16)
        Me.rbDescansos.TabIndex = 18
        Me.rbDescansos.Text = "Descansos"
        '
        'dgDatos
        '
        Me.dgDatos.CaptionVisible = False
        Me.dgDatos.DataMember = ""
        Me.dgDatos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDatos.Location = New System.Drawing.Point(8, 79)
        Me.dgDatos.Name = "dgDatos"
        Me.dgDatos.Size = New System.Drawing.Size(676, 152)
        Me.dgDatos.TabIndex = 17
        Me.dgDatos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle1})
        '
        'DataGridTableStyle1
        '
        Me.DataGridTableStyle1.DataGrid = Me.dgDatos
        Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'btnAgregar
        '
        Me.btnAgregar.Image = CType(resources.GetObject("btnAgregar.Image"), System.Drawing.Image)
        Me.btnAgregar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAgregar.Location = New System.Drawing.Point(600, 49)
        Me.btnAgregar.Name = "btnAgregar"
        Me.btnAgregar.Size = New System.Drawing.Size(79, 24)
        Me.btnAgregar.TabIndex = 16
        Me.btnAgregar.Text = "     Guardar"
        '
        'txtFestivo
        '
        Me.txtFestivo.Location = New System.Drawing.Point(373, 52)
        Me.txtFestivo.MaxLength = 5
        Me.txtFestivo.Name = "txtFestivo"
        Me.txtFestivo.Size = New System.Drawing.Size(60, 20)
        Me.txtFestivo.TabIndex = 15
        Me.txtFestivo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtFestivo.Visible = False
        '
        'txtDescanso
        '
        Me.txtDescanso.Location = New System.Drawing.Point(291, 52)
        Me.txtDescanso.MaxLength = 5
        Me.txtDescanso.Name = "txtDescanso"
        Me.txtDescanso.Size = New System.Drawing.Size(60, 20)
        Me.txtDescanso.TabIndex = 14
        Me.txtDescanso.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtDescanso.Visible = False
        '
        'txtTiempoExtra
        '
        Me.txtTiempoExtra.Location = New System.Drawing.Point(211, 52)
        Me.txtTiempoExtra.MaxLength = 5
        Me.txtTiempoExtra.Name = "txtTiempoExtra"
        Me.txtTiempoExtra.Size = New System.Drawing.Size(60, 20)
        Me.txtTiempoExtra.TabIndex = 13
        Me.txtTiempoExtra.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtPeriodo
        '
        Me.txtPeriodo.Location = New System.Drawing.Point(9, 52)
        Me.txtPeriodo.MaxLength = 6
        Me.txtPeriodo.Name = "txtPeriodo"
        Me.txtPeriodo.Size = New System.Drawing.Size(47, 20)
        Me.txtPeriodo.TabIndex = 18
        Me.txtPeriodo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(149, 34)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(51, 14)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "Semana"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(8, 34)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(50, 14)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "Periodo"
        '
        'rbTExtra
        '
        Me.rbTExtra.Checked = True
        Me.rbTExtra.Location = New System.Drawing.Point(211, 31)
        Me.rbTExtra.Name = "rbTExtra"
        Me.rbTExtra.Size = New System.Drawing.Size(64, 16)
        Me.rbTExtra.TabIndex = 17
        Me.rbTExtra.TabStop = True
        Me.rbTExtra.Text = "T. Extra"
        '
        'dtpFecha
        '
        Me.dtpFecha.CustomFormat = "dd/MM/yyyy"
        Me.dtpFecha.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFecha.Location = New System.Drawing.Point(62, 52)
        Me.dtpFecha.Name = "dtpFecha"
        Me.dtpFecha.Size = New System.Drawing.Size(83, 20)
        Me.dtpFecha.TabIndex = 11
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(83, 34)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(39, 14)
        Me.Label8.TabIndex = 20
        Me.Label8.Text = "Fecha"
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 518)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(706, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 6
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
        Me.sbpMensaje.Width = 587
        '
        'Panel5
        '
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Controls.Add(Me.btnBorrar)
        Me.Panel5.Controls.Add(Me.btnCerrar)
        Me.Panel5.Controls.Add(Me.btnExportar)
        Me.Panel5.Controls.Add(Me.btnAceptar)
        Me.Panel5.Location = New System.Drawing.Point(241, 464)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(456, 48)
        Me.Panel5.TabIndex = 7
        '
        'btnBorrar
        '
        Me.btnBorrar.Image = CType(resources.GetObject("btnBorrar.Image"), System.Drawing.Image)
        Me.btnBorrar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnBorrar.Location = New System.Drawing.Point(232, 8)
        Me.btnBorrar.Name = "btnBorrar"
        Me.btnBorrar.Size = New System.Drawing.Size(104, 32)
        Me.btnBorrar.TabIndex = 3
        Me.btnBorrar.Text = "       &Borrar"
        '
        'btnCerrar
        '
        Me.btnCerrar.Image = CType(resources.GetObject("btnCerrar.Image"), System.Drawing.Image)
        Me.btnCerrar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCerrar.Location = New System.Drawing.Point(344, 8)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(104, 32)
        Me.btnCerrar.TabIndex = 2
        Me.btnCerrar.Text = "       &Cerrar"
        '
        'btnExportar
        '
        Me.btnExportar.Image = CType(resources.GetObject("btnExportar.Image"), System.Drawing.Image)
        Me.btnExportar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExportar.Location = New System.Drawing.Point(120, 8)
        Me.btnExportar.Name = "btnExportar"
        Me.btnExportar.Size = New System.Drawing.Size(104, 32)
        Me.btnExportar.TabIndex = 1
        Me.btnExportar.Text = "        &Exportar"
        '
        'btnAceptar
        '
        Me.btnAceptar.Image = CType(resources.GetObject("btnAceptar.Image"), System.Drawing.Image)
        Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAceptar.Location = New System.Drawing.Point(8, 8)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(104, 32)
        Me.btnAceptar.TabIndex = 0
        Me.btnAceptar.Text = "        Ac&eptar"
        '
        'cmbEjercicio
        '
        Me.cmbEjercicio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEjercicio.FormattingEnabled = True
        Me.cmbEjercicio.Location = New System.Drawing.Point(70, 5)
        Me.cmbEjercicio.Name = "cmbEjercicio"
        Me.cmbEjercicio.Size = New System.Drawing.Size(75, 22)
        Me.cmbEjercicio.TabIndex = 26
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(9, 8)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(53, 14)
        Me.Label10.TabIndex = 27
        Me.Label10.Text = "Ejercicio"
        '
        'NC380010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(706, 542)
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NC380010"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NC380010"
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.picEstatusInactivo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picEstatusActivo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picFoto, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel5.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

	Friend WithEvents Panel1 As System.Windows.Forms.Panel
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtClaveTrabajador As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents picFoto As System.Windows.Forms.PictureBox
    Friend WithEvents lblPaterno As System.Windows.Forms.Label
    Friend WithEvents lblMaterno As System.Windows.Forms.Label
    Friend WithEvents lblNombre As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents dgDatos As System.Windows.Forms.DataGrid
    Friend WithEvents btnAgregar As System.Windows.Forms.Button
    Friend WithEvents btnCerrar As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents txtFestivo As System.Windows.Forms.TextBox
    Friend WithEvents txtDescanso As System.Windows.Forms.TextBox
    Friend WithEvents txtTiempoExtra As System.Windows.Forms.TextBox
    Friend WithEvents txtPeriodo As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents lblDepto As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents lblPuesto As System.Windows.Forms.Label
    Friend WithEvents lblDescDepto As System.Windows.Forms.Label
    Friend WithEvents lblDescPuesto As System.Windows.Forms.Label
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents btnBorrar As System.Windows.Forms.Button
    Friend WithEvents rbTExtra As System.Windows.Forms.RadioButton
    Friend WithEvents rbDescansos As System.Windows.Forms.RadioButton
    Friend WithEvents rbFestivo As System.Windows.Forms.RadioButton
	Friend WithEvents btnExportar As System.Windows.Forms.Button
    Friend WithEvents dtpFecha As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents picEstatusInactivo As System.Windows.Forms.PictureBox
    Friend WithEvents picEstatusActivo As System.Windows.Forms.PictureBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox
    Friend WithEvents rbExtraFijo As System.Windows.Forms.RadioButton
    Friend WithEvents txtExtraFijo As System.Windows.Forms.TextBox
    Friend WithEvents txtCuartosExtras As System.Windows.Forms.TextBox
    Friend WithEvents rbCuartosExtras As System.Windows.Forms.RadioButton
    Friend WithEvents txtNumSemana As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cmbEjercicio As System.Windows.Forms.ComboBox
End Class
End Namespace
