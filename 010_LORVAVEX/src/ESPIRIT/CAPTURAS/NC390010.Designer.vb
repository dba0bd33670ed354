Namespace ESPIRIT.CAPTURAS

Partial Class NC390010
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents lblPaterno As System.Windows.Forms.Label
    Friend WithEvents lblMaterno As System.Windows.Forms.Label
    Friend WithEvents lblNombre As System.Windows.Forms.Label
    Friend WithEvents lblDepto As System.Windows.Forms.Label
    Friend WithEvents lblPuesto As System.Windows.Forms.Label
    Friend WithEvents lblTipoFactor As System.Windows.Forms.Label
    Friend WithEvents lblDescConcepto As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents btnGrabar As System.Windows.Forms.Button
    Friend WithEvents btnAyuda As System.Windows.Forms.Button
    Friend WithEvents btnCerrar As System.Windows.Forms.Button
    Friend WithEvents txtClaveTrabajador As System.Windows.Forms.TextBox
    Friend WithEvents lblAplicados As System.Windows.Forms.Label
    Friend WithEvents chkAplicarDeduccion As System.Windows.Forms.CheckBox
    Friend WithEvents lblSaldo As System.Windows.Forms.Label
    Friend WithEvents txtPeriodoInicio As System.Windows.Forms.TextBox
    Friend WithEvents txtDescuento As System.Windows.Forms.TextBox
    Friend WithEvents txtPeriodos As System.Windows.Forms.TextBox
    Friend WithEvents txtMontoTotal As System.Windows.Forms.TextBox
    Friend WithEvents txtClaveConcepto As System.Windows.Forms.TextBox
    Friend WithEvents picFoto As System.Windows.Forms.PictureBox
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(NC390010))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.picFoto = New System.Windows.Forms.PictureBox
        Me.lblTipoFactor = New System.Windows.Forms.Label
        Me.lblPuesto = New System.Windows.Forms.Label
        Me.lblDepto = New System.Windows.Forms.Label
        Me.lblNombre = New System.Windows.Forms.Label
        Me.lblMaterno = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.lblPaterno = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtClaveTrabajador = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.lblAplicados = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.chkAplicarDeduccion = New System.Windows.Forms.CheckBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.lblSaldo = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.txtPeriodoInicio = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.txtDescuento = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtPeriodos = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.txtMontoTotal = New System.Windows.Forms.TextBox
        Me.lblDescConcepto = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.txtClaveConcepto = New System.Windows.Forms.TextBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.staBar = New System.Windows.Forms.StatusBar
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.btnCerrar = New System.Windows.Forms.Button
        Me.btnAyuda = New System.Windows.Forms.Button
        Me.btnGrabar = New System.Windows.Forms.Button
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.LinkLabel1)
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(608, 32)
        Me.Panel1.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(574, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "SALDOS Y ADEUDOS"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LinkLabel1
        '
        Me.LinkLabel1.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.LinkLabel1.Image = CType(resources.GetObject("LinkLabel1.Image"), System.Drawing.Image)
        Me.LinkLabel1.Location = New System.Drawing.Point(574, 0)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(32, 30)
        Me.LinkLabel1.TabIndex = 6
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.picFoto)
        Me.Panel2.Controls.Add(Me.lblTipoFactor)
        Me.Panel2.Controls.Add(Me.lblPuesto)
        Me.Panel2.Controls.Add(Me.lblDepto)
        Me.Panel2.Controls.Add(Me.lblNombre)
        Me.Panel2.Controls.Add(Me.lblMaterno)
        Me.Panel2.Controls.Add(Me.Label9)
        Me.Panel2.Controls.Add(Me.Label8)
        Me.Panel2.Controls.Add(Me.Label7)
        Me.Panel2.Controls.Add(Me.Label6)
        Me.Panel2.Controls.Add(Me.Label5)
        Me.Panel2.Controls.Add(Me.lblPaterno)
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Controls.Add(Me.txtClaveTrabajador)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Location = New System.Drawing.Point(8, 48)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(608, 184)
        Me.Panel2.TabIndex = 1
        '
        'picFoto
        '
        Me.picFoto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picFoto.Location = New System.Drawing.Point(496, 8)
        Me.picFoto.Name = "picFoto"
        Me.picFoto.Size = New System.Drawing.Size(104, 112)
        Me.picFoto.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picFoto.TabIndex = 14
        Me.picFoto.TabStop = False
        '
        'lblTipoFactor
        '
        Me.lblTipoFactor.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTipoFactor.Location = New System.Drawing.Point(424, 128)
        Me.lblTipoFactor.Name = "lblTipoFactor"
        Me.lblTipoFactor.Size = New System.Drawing.Size(48, 16)
        Me.lblTipoFactor.TabIndex = 13
        Me.lblTipoFactor.Text = "FACTOR"
        Me.lblTipoFactor.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblPuesto
        '
        Me.lblPuesto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPuesto.Location = New System.Drawing.Point(120, 152)
        Me.lblPuesto.Name = "lblPuesto"
        Me.lblPuesto.Size = New System.Drawing.Size(208, 16)
        Me.lblPuesto.TabIndex = 12
        Me.lblPuesto.Text = "PUESTO"
        '
        'lblDepto
        '
        Me.lblDepto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDepto.Location = New System.Drawing.Point(120, 128)
        Me.lblDepto.Name = "lblDepto"
        Me.lblDepto.Size = New System.Drawing.Size(208, 16)
        Me.lblDepto.TabIndex = 11
        Me.lblDepto.Text = "DEPARTAMENTO"
        '
        'lblNombre
        '
        Me.lblNombre.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNombre.Location = New System.Drawing.Point(120, 96)
        Me.lblNombre.Name = "lblNombre"
        Me.lblNombre.Size = New System.Drawing.Size(208, 16)
        Me.lblNombre.TabIndex = 10
        Me.lblNombre.Text = "NOMBRES"
        '
        'lblMaterno
        '
        Me.lblMaterno.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMaterno.Location = New System.Drawing.Point(120, 72)
        Me.lblMaterno.Name = "lblMaterno"
        Me.lblMaterno.Size = New System.Drawing.Size(208, 16)
        Me.lblMaterno.TabIndex = 9
        Me.lblMaterno.Text = "A. MATERNO"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(344, 128)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(79, 17)
        Me.Label9.TabIndex = 8
        Me.Label9.Text = "Tipo Factor :"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(16, 152)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(53, 17)
        Me.Label8.TabIndex = 7
        Me.Label8.Text = "Puesto :"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(16, 128)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(95, 17)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "Departamento :"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(16, 96)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(77, 17)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "Nombre (s) :"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(16, 72)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(60, 17)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Materno :"
        '
        'lblPaterno
        '
        Me.lblPaterno.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPaterno.Location = New System.Drawing.Point(120, 48)
        Me.lblPaterno.Name = "lblPaterno"
        Me.lblPaterno.Size = New System.Drawing.Size(208, 16)
        Me.lblPaterno.TabIndex = 3
        Me.lblPaterno.Text = "A. PATERNO"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(16, 48)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(58, 17)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Paterno :"
        '
        'txtClaveTrabajador
        '
        Me.txtClaveTrabajador.Location = New System.Drawing.Point(136, 14)
        Me.txtClaveTrabajador.MaxLength = 8
        Me.txtClaveTrabajador.Name = "txtClaveTrabajador"
        Me.txtClaveTrabajador.Size = New System.Drawing.Size(72, 21)
        Me.txtClaveTrabajador.TabIndex = 1
        Me.txtClaveTrabajador.Text = ""
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(112, 17)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Clave Trabajador :"
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.lblAplicados)
        Me.Panel3.Controls.Add(Me.Label19)
        Me.Panel3.Controls.Add(Me.chkAplicarDeduccion)
        Me.Panel3.Controls.Add(Me.Label17)
        Me.Panel3.Controls.Add(Me.lblSaldo)
        Me.Panel3.Controls.Add(Me.Label13)
        Me.Panel3.Controls.Add(Me.txtPeriodoInicio)
        Me.Panel3.Controls.Add(Me.Label12)
        Me.Panel3.Controls.Add(Me.Label11)
        Me.Panel3.Controls.Add(Me.txtDescuento)
        Me.Panel3.Controls.Add(Me.Label10)
        Me.Panel3.Controls.Add(Me.txtPeriodos)
        Me.Panel3.Controls.Add(Me.Label4)
        Me.Panel3.Controls.Add(Me.Label18)
        Me.Panel3.Controls.Add(Me.txtMontoTotal)
        Me.Panel3.Controls.Add(Me.lblDescConcepto)
        Me.Panel3.Controls.Add(Me.Label16)
        Me.Panel3.Controls.Add(Me.txtClaveConcepto)
        Me.Panel3.Controls.Add(Me.Label15)
        Me.Panel3.Location = New System.Drawing.Point(8, 240)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(608, 152)
        Me.Panel3.TabIndex = 2
        '
        'lblAplicados
        '
        Me.lblAplicados.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblAplicados.Location = New System.Drawing.Point(392, 120)
        Me.lblAplicados.Name = "lblAplicados"
        Me.lblAplicados.Size = New System.Drawing.Size(56, 16)
        Me.lblAplicados.TabIndex = 26
        Me.lblAplicados.Text = "0"
        Me.lblAplicados.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(288, 120)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(71, 17)
        Me.Label19.TabIndex = 25
        Me.Label19.Text = "Aplicados :"
        '
        'chkAplicarDeduccion
        '
        Me.chkAplicarDeduccion.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkAplicarDeduccion.Checked = True
        Me.chkAplicarDeduccion.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAplicarDeduccion.Location = New System.Drawing.Point(480, 56)
        Me.chkAplicarDeduccion.Name = "chkAplicarDeduccion"
        Me.chkAplicarDeduccion.Size = New System.Drawing.Size(88, 32)
        Me.chkAplicarDeduccion.TabIndex = 24
        Me.chkAplicarDeduccion.Text = "Aplicar Deducción"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(120, 120)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(11, 17)
        Me.Label17.TabIndex = 23
        Me.Label17.Text = "$"
        '
        'lblSaldo
        '
        Me.lblSaldo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSaldo.Location = New System.Drawing.Point(136, 120)
        Me.lblSaldo.Name = "lblSaldo"
        Me.lblSaldo.Size = New System.Drawing.Size(104, 16)
        Me.lblSaldo.TabIndex = 22
        Me.lblSaldo.Text = "0.00"
        Me.lblSaldo.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(16, 120)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(87, 17)
        Me.Label13.TabIndex = 21
        Me.Label13.Text = "Saldo Actual :"
        '
        'txtPeriodoInicio
        '
        Me.txtPeriodoInicio.Location = New System.Drawing.Point(392, 78)
        Me.txtPeriodoInicio.MaxLength = 6
        Me.txtPeriodoInicio.Name = "txtPeriodoInicio"
        Me.txtPeriodoInicio.Size = New System.Drawing.Size(56, 21)
        Me.txtPeriodoInicio.TabIndex = 20
        Me.txtPeriodoInicio.Text = ""
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(288, 80)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(94, 17)
        Me.Label12.TabIndex = 19
        Me.Label12.Text = "Periodo inicio :"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(120, 80)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(11, 17)
        Me.Label11.TabIndex = 18
        Me.Label11.Text = "$"
        '
        'txtDescuento
        '
        Me.txtDescuento.Location = New System.Drawing.Point(136, 78)
        Me.txtDescuento.MaxLength = 15
        Me.txtDescuento.Name = "txtDescuento"
        Me.txtDescuento.Size = New System.Drawing.Size(104, 21)
        Me.txtDescuento.TabIndex = 17
        Me.txtDescuento.Text = "0.00"
        Me.txtDescuento.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(288, 56)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(65, 17)
        Me.Label10.TabIndex = 16
        Me.Label10.Text = "Periodos :"
        '
        'txtPeriodos
        '
        Me.txtPeriodos.Location = New System.Drawing.Point(392, 54)
        Me.txtPeriodos.MaxLength = 4
        Me.txtPeriodos.Name = "txtPeriodos"
        Me.txtPeriodos.Size = New System.Drawing.Size(56, 21)
        Me.txtPeriodos.TabIndex = 15
        Me.txtPeriodos.Text = "1"
        Me.txtPeriodos.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(16, 80)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(96, 17)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "Dto. x Periodo :"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(120, 56)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(11, 17)
        Me.Label18.TabIndex = 13
        Me.Label18.Text = "$"
        '
        'txtMontoTotal
        '
        Me.txtMontoTotal.Location = New System.Drawing.Point(136, 53)
        Me.txtMontoTotal.MaxLength = 15
        Me.txtMontoTotal.Name = "txtMontoTotal"
        Me.txtMontoTotal.Size = New System.Drawing.Size(104, 21)
        Me.txtMontoTotal.TabIndex = 12
        Me.txtMontoTotal.Text = "0.00"
        Me.txtMontoTotal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblDescConcepto
        '
        Me.lblDescConcepto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDescConcepto.Location = New System.Drawing.Point(200, 16)
        Me.lblDescConcepto.Name = "lblDescConcepto"
        Me.lblDescConcepto.Size = New System.Drawing.Size(256, 16)
        Me.lblDescConcepto.TabIndex = 11
        Me.lblDescConcepto.Text = "CONCEPTO"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(16, 56)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(82, 17)
        Me.Label16.TabIndex = 10
        Me.Label16.Text = "Monto Total :"
        '
        'txtClaveConcepto
        '
        Me.txtClaveConcepto.Location = New System.Drawing.Point(136, 14)
        Me.txtClaveConcepto.Name = "txtClaveConcepto"
        Me.txtClaveConcepto.Size = New System.Drawing.Size(56, 21)
        Me.txtClaveConcepto.TabIndex = 9
        Me.txtClaveConcepto.Text = ""
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(16, 16)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(105, 17)
        Me.Label15.TabIndex = 8
        Me.Label15.Text = "Clave Concepto :"
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 454)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(624, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 4
        Me.staBar.Text = "staBar"
        '
        'sbpEsc
        '
        Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Text = "<Esc> Menú anterior"
        Me.sbpEsc.Width = 136
        '
        'sbpMensaje
        '
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Width = 488
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.btnCerrar)
        Me.Panel4.Controls.Add(Me.btnAyuda)
        Me.Panel4.Controls.Add(Me.btnGrabar)
        Me.Panel4.Location = New System.Drawing.Point(272, 400)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(344, 48)
        Me.Panel4.TabIndex = 5
        '
        'btnCerrar
        '
        Me.btnCerrar.Image = CType(resources.GetObject("btnCerrar.Image"), System.Drawing.Image)
        Me.btnCerrar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCerrar.Location = New System.Drawing.Point(232, 8)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(104, 32)
        Me.btnCerrar.TabIndex = 2
        Me.btnCerrar.Text = "       &Cerrar"
        '
        'btnAyuda
        '
        Me.btnAyuda.Image = CType(resources.GetObject("btnAyuda.Image"), System.Drawing.Image)
        Me.btnAyuda.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAyuda.Location = New System.Drawing.Point(120, 8)
        Me.btnAyuda.Name = "btnAyuda"
        Me.btnAyuda.Size = New System.Drawing.Size(104, 32)
        Me.btnAyuda.TabIndex = 1
        Me.btnAyuda.Text = "       &Ayuda"
        '
        'btnGrabar
        '
        Me.btnGrabar.Image = CType(resources.GetObject("btnGrabar.Image"), System.Drawing.Image)
        Me.btnGrabar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnGrabar.Location = New System.Drawing.Point(8, 8)
        Me.btnGrabar.Name = "btnGrabar"
        Me.btnGrabar.Size = New System.Drawing.Size(104, 32)
        Me.btnGrabar.TabIndex = 0
        Me.btnGrabar.Text = "       &Grabar"
        '
        'NC390010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(624, 478)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NC390010"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ESPIRIT"
        Me.TopMost = True
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class

End Namespace
