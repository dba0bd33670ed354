Namespace ESPIRIT.CAPTURAS
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NC430012
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NC430012))
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lnkAyuda = New System.Windows.Forms.LinkLabel()
        Me.dgContratos = New System.Windows.Forms.DataGrid()
        Me.tsContratos = New System.Windows.Forms.DataGridTableStyle()
        Me.pnlCaptura = New System.Windows.Forms.Panel()
        Me.pnlDatos = New System.Windows.Forms.Panel()
        Me.cmbGenerar = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtEditarDuracion = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblFechaInicial = New System.Windows.Forms.Label()
        Me.lblFechaFinal = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnActualizar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.tcMasivos = New System.Windows.Forms.TabControl()
        Me.tpMasivos = New System.Windows.Forms.TabPage()
        Me.pnlBotones1 = New System.Windows.Forms.Panel()
        Me.btnSalir = New System.Windows.Forms.Button()
        Me.btnImprimir = New System.Windows.Forms.Button()
        Me.btnBorrar = New System.Windows.Forms.Button()
        Me.btnContratos = New System.Windows.Forms.Button()
        Me.btnEditar = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.tpHistorico = New System.Windows.Forms.TabPage()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.btnCancelar2 = New System.Windows.Forms.Button()
        Me.btnActualizar2 = New System.Windows.Forms.Button()
        Me.cmbImprimir = New System.Windows.Forms.ComboBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnEditar2 = New System.Windows.Forms.Button()
        Me.btnImprime2 = New System.Windows.Forms.Button()
        Me.btnSalir2 = New System.Windows.Forms.Button()
        Me.btnDesacumular = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.dgHistoricos = New System.Windows.Forms.DataGrid()
        Me.tsHistorico = New System.Windows.Forms.DataGridTableStyle()
        Me.gbxVencimientos = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmbTipoDocumento = New System.Windows.Forms.ComboBox()
        Me.dtpFechaInicial = New System.Windows.Forms.DateTimePicker()
        Me.dtpFechaFinal = New System.Windows.Forms.DateTimePicker()
        Me.txtDuracion = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cmbSecuencia = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbRenovar = New System.Windows.Forms.ComboBox()
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.btnSeleccion2 = New System.Windows.Forms.Button()
        Me.chkSucursales = New System.Windows.Forms.CheckedListBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.chkTipoTrabajador = New System.Windows.Forms.CheckedListBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.btnSeleccion3 = New System.Windows.Forms.Button()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        CType(Me.dgContratos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlCaptura.SuspendLayout()
        Me.pnlDatos.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.tcMasivos.SuspendLayout()
        Me.tpMasivos.SuspendLayout()
        Me.pnlBotones1.SuspendLayout()
        Me.tpHistorico.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.dgHistoricos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbxVencimientos.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'staBar
        '
        Me.staBar.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.staBar.Location = New System.Drawing.Point(0, 624)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(993, 24)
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
        Me.sbpEsc.Width = 122
        '
        'sbpMensaje
        '
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Name = "sbpMensaje"
        Me.sbpMensaje.Width = 871
        '
        'Panel3
        '
        Me.Panel3.BackgroundImage = CType(resources.GetObject("Panel3.BackgroundImage"), System.Drawing.Image)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.Label1)
        Me.Panel3.Controls.Add(Me.lnkAyuda)
        Me.Panel3.Location = New System.Drawing.Point(8, 8)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(977, 32)
        Me.Panel3.TabIndex = 89
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Arial Rounded MT Bold", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(943, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "       CONTRATOS MASIVOS"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lnkAyuda
        '
        Me.lnkAyuda.BackColor = System.Drawing.Color.Transparent
        Me.lnkAyuda.Dock = System.Windows.Forms.DockStyle.Right
        Me.lnkAyuda.Image = CType(resources.GetObject("lnkAyuda.Image"), System.Drawing.Image)
        Me.lnkAyuda.Location = New System.Drawing.Point(943, 0)
        Me.lnkAyuda.Name = "lnkAyuda"
        Me.lnkAyuda.Size = New System.Drawing.Size(32, 30)
        Me.lnkAyuda.TabIndex = 95
        '
        'dgContratos
        '
        Me.dgContratos.CaptionVisible = False
        Me.dgContratos.DataMember = ""
        Me.dgContratos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgContratos.Location = New System.Drawing.Point(8, 8)
        Me.dgContratos.Name = "dgContratos"
        Me.dgContratos.ReadOnly = True
        Me.dgContratos.Size = New System.Drawing.Size(671, 289)
        Me.dgContratos.TabIndex = 8
        Me.dgContratos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsContratos})
        '
        'tsContratos
        '
        Me.tsContratos.DataGrid = Me.dgContratos
        Me.tsContratos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'pnlCaptura
        '
        Me.pnlCaptura.Controls.Add(Me.pnlDatos)
        Me.pnlCaptura.Controls.Add(Me.Panel1)
        Me.pnlCaptura.Location = New System.Drawing.Point(8, 248)
        Me.pnlCaptura.Name = "pnlCaptura"
        Me.pnlCaptura.Size = New System.Drawing.Size(672, 107)
        Me.pnlCaptura.TabIndex = 95
        '
        'pnlDatos
        '
        Me.pnlDatos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlDatos.Controls.Add(Me.cmbGenerar)
        Me.pnlDatos.Controls.Add(Me.Label5)
        Me.pnlDatos.Controls.Add(Me.txtEditarDuracion)
        Me.pnlDatos.Controls.Add(Me.Label4)
        Me.pnlDatos.Controls.Add(Me.lblFechaInicial)
        Me.pnlDatos.Controls.Add(Me.lblFechaFinal)
        Me.pnlDatos.Controls.Add(Me.Label15)
        Me.pnlDatos.Controls.Add(Me.Label13)
        Me.pnlDatos.Location = New System.Drawing.Point(0, 0)
        Me.pnlDatos.Name = "pnlDatos"
        Me.pnlDatos.Size = New System.Drawing.Size(671, 48)
        Me.pnlDatos.TabIndex = 12
        '
        'cmbGenerar
        '
        Me.cmbGenerar.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbGenerar.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbGenerar.Location = New System.Drawing.Point(600, 13)
        Me.cmbGenerar.Name = "cmbGenerar"
        Me.cmbGenerar.Size = New System.Drawing.Size(57, 22)
        Me.cmbGenerar.TabIndex = 25
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(544, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(56, 16)
        Me.Label5.TabIndex = 24
        Me.Label5.Text = "Generar:"
        '
        'txtEditarDuracion
        '
        Me.txtEditarDuracion.Location = New System.Drawing.Point(273, 13)
        Me.txtEditarDuracion.MaxLength = 4
        Me.txtEditarDuracion.Name = "txtEditarDuracion"
        Me.txtEditarDuracion.Size = New System.Drawing.Size(56, 20)
        Me.txtEditarDuracion.TabIndex = 13
        Me.txtEditarDuracion.Text = "1"
        Me.txtEditarDuracion.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(211, 16)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(60, 16)
        Me.Label4.TabIndex = 23
        Me.Label4.Text = "Duración :"
        '
        'lblFechaInicial
        '
        Me.lblFechaInicial.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblFechaInicial.ForeColor = System.Drawing.Color.Navy
        Me.lblFechaInicial.Location = New System.Drawing.Point(103, 15)
        Me.lblFechaInicial.Name = "lblFechaInicial"
        Me.lblFechaInicial.Size = New System.Drawing.Size(80, 17)
        Me.lblFechaInicial.TabIndex = 22
        Me.lblFechaInicial.Text = "01/01/2006"
        Me.lblFechaInicial.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblFechaFinal
        '
        Me.lblFechaFinal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblFechaFinal.ForeColor = System.Drawing.Color.Navy
        Me.lblFechaFinal.Location = New System.Drawing.Point(435, 14)
        Me.lblFechaFinal.Name = "lblFechaFinal"
        Me.lblFechaFinal.Size = New System.Drawing.Size(80, 17)
        Me.lblFechaFinal.TabIndex = 21
        Me.lblFechaFinal.Text = "01/01/2006"
        Me.lblFechaFinal.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label15
        '
        Me.Label15.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label15.Location = New System.Drawing.Point(360, 16)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(73, 16)
        Me.Label15.TabIndex = 20
        Me.Label15.Text = "Fecha Final :"
        '
        'Label13
        '
        Me.Label13.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label13.Location = New System.Drawing.Point(24, 16)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(77, 16)
        Me.Label13.TabIndex = 16
        Me.Label13.Text = "Fecha Inicio :"
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.btnActualizar)
        Me.Panel1.Controls.Add(Me.btnCancelar)
        Me.Panel1.Location = New System.Drawing.Point(453, 56)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(216, 48)
        Me.Panel1.TabIndex = 14
        '
        'btnActualizar
        '
        Me.btnActualizar.Image = CType(resources.GetObject("btnActualizar.Image"), System.Drawing.Image)
        Me.btnActualizar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnActualizar.Location = New System.Drawing.Point(8, 7)
        Me.btnActualizar.Name = "btnActualizar"
        Me.btnActualizar.Size = New System.Drawing.Size(96, 32)
        Me.btnActualizar.TabIndex = 15
        Me.btnActualizar.Text = "&Actualizar"
        Me.btnActualizar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnCancelar
        '
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar.Location = New System.Drawing.Point(112, 8)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelar.TabIndex = 16
        Me.btnCancelar.Text = "      &Cancelar"
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label10.Location = New System.Drawing.Point(17, 20)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(71, 17)
        Me.Label10.TabIndex = 11
        Me.Label10.Text = "Documento"
        '
        'tcMasivos
        '
        Me.tcMasivos.Controls.Add(Me.tpMasivos)
        Me.tcMasivos.Controls.Add(Me.tpHistorico)
        Me.tcMasivos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tcMasivos.Location = New System.Drawing.Point(291, 237)
        Me.tcMasivos.Name = "tcMasivos"
        Me.tcMasivos.SelectedIndex = 0
        Me.tcMasivos.Size = New System.Drawing.Size(698, 384)
        Me.tcMasivos.TabIndex = 7
        '
        'tpMasivos
        '
        Me.tpMasivos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpMasivos.Controls.Add(Me.pnlBotones1)
        Me.tpMasivos.Controls.Add(Me.dgContratos)
        Me.tpMasivos.Controls.Add(Me.pnlCaptura)
        Me.tpMasivos.Controls.Add(Me.Label9)
        Me.tpMasivos.Location = New System.Drawing.Point(4, 23)
        Me.tpMasivos.Name = "tpMasivos"
        Me.tpMasivos.Size = New System.Drawing.Size(690, 357)
        Me.tpMasivos.TabIndex = 1
        Me.tpMasivos.Text = "    Masivos    "
        '
        'pnlBotones1
        '
        Me.pnlBotones1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBotones1.Controls.Add(Me.btnSalir)
        Me.pnlBotones1.Controls.Add(Me.btnImprimir)
        Me.pnlBotones1.Controls.Add(Me.btnBorrar)
        Me.pnlBotones1.Controls.Add(Me.btnContratos)
        Me.pnlBotones1.Controls.Add(Me.btnEditar)
        Me.pnlBotones1.Location = New System.Drawing.Point(161, 304)
        Me.pnlBotones1.Name = "pnlBotones1"
        Me.pnlBotones1.Size = New System.Drawing.Size(516, 48)
        Me.pnlBotones1.TabIndex = 9
        '
        'btnSalir
        '
        Me.btnSalir.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSalir.Image = CType(resources.GetObject("btnSalir.Image"), System.Drawing.Image)
        Me.btnSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSalir.Location = New System.Drawing.Point(414, 8)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(96, 32)
        Me.btnSalir.TabIndex = 22
        Me.btnSalir.Text = "    &Salir"
        '
        'btnImprimir
        '
        Me.btnImprimir.Image = CType(resources.GetObject("btnImprimir.Image"), System.Drawing.Image)
        Me.btnImprimir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnImprimir.Location = New System.Drawing.Point(315, 7)
        Me.btnImprimir.Name = "btnImprimir"
        Me.btnImprimir.Size = New System.Drawing.Size(96, 33)
        Me.btnImprimir.TabIndex = 13
        Me.btnImprimir.Text = "Imprimir"
        Me.btnImprimir.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnImprimir.UseVisualStyleBackColor = True
        '
        'btnBorrar
        '
        Me.btnBorrar.Image = CType(resources.GetObject("btnBorrar.Image"), System.Drawing.Image)
        Me.btnBorrar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnBorrar.Location = New System.Drawing.Point(8, 8)
        Me.btnBorrar.Name = "btnBorrar"
        Me.btnBorrar.Size = New System.Drawing.Size(96, 32)
        Me.btnBorrar.TabIndex = 12
        Me.btnBorrar.Text = "Borrar"
        Me.btnBorrar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnContratos
        '
        Me.btnContratos.Image = CType(resources.GetObject("btnContratos.Image"), System.Drawing.Image)
        Me.btnContratos.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnContratos.Location = New System.Drawing.Point(216, 7)
        Me.btnContratos.Name = "btnContratos"
        Me.btnContratos.Size = New System.Drawing.Size(96, 33)
        Me.btnContratos.TabIndex = 11
        Me.btnContratos.Text = "        &Generar"
        '
        'btnEditar
        '
        Me.btnEditar.Image = CType(resources.GetObject("btnEditar.Image"), System.Drawing.Image)
        Me.btnEditar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEditar.Location = New System.Drawing.Point(112, 8)
        Me.btnEditar.Name = "btnEditar"
        Me.btnEditar.Size = New System.Drawing.Size(96, 32)
        Me.btnEditar.TabIndex = 10
        Me.btnEditar.Text = "      &Editar..."
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(15, 306)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(160, 16)
        Me.Label9.TabIndex = 15
        Me.Label9.Text = "Label9"
        '
        'tpHistorico
        '
        Me.tpHistorico.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpHistorico.Controls.Add(Me.Panel4)
        Me.tpHistorico.Controls.Add(Me.Panel2)
        Me.tpHistorico.Controls.Add(Me.Label11)
        Me.tpHistorico.Controls.Add(Me.dgHistoricos)
        Me.tpHistorico.Location = New System.Drawing.Point(4, 23)
        Me.tpHistorico.Name = "tpHistorico"
        Me.tpHistorico.Size = New System.Drawing.Size(690, 357)
        Me.tpHistorico.TabIndex = 2
        Me.tpHistorico.Text = "    Historico    "
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.Panel5)
        Me.Panel4.Controls.Add(Me.cmbImprimir)
        Me.Panel4.Controls.Add(Me.Label19)
        Me.Panel4.Location = New System.Drawing.Point(8, 294)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(674, 57)
        Me.Panel4.TabIndex = 20
        '
        'Panel5
        '
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Controls.Add(Me.btnCancelar2)
        Me.Panel5.Controls.Add(Me.btnActualizar2)
        Me.Panel5.Location = New System.Drawing.Point(457, 6)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(207, 43)
        Me.Panel5.TabIndex = 2
        '
        'btnCancelar2
        '
        Me.btnCancelar2.Image = CType(resources.GetObject("btnCancelar2.Image"), System.Drawing.Image)
        Me.btnCancelar2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar2.Location = New System.Drawing.Point(104, 5)
        Me.btnCancelar2.Name = "btnCancelar2"
        Me.btnCancelar2.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelar2.TabIndex = 1
        Me.btnCancelar2.Text = "Cancelar"
        Me.btnCancelar2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCancelar2.UseVisualStyleBackColor = True
        '
        'btnActualizar2
        '
        Me.btnActualizar2.Image = CType(resources.GetObject("btnActualizar2.Image"), System.Drawing.Image)
        Me.btnActualizar2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnActualizar2.Location = New System.Drawing.Point(5, 5)
        Me.btnActualizar2.Name = "btnActualizar2"
        Me.btnActualizar2.Size = New System.Drawing.Size(96, 32)
        Me.btnActualizar2.TabIndex = 0
        Me.btnActualizar2.Text = "Actualizar"
        Me.btnActualizar2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnActualizar2.UseVisualStyleBackColor = True
        '
        'cmbImprimir
        '
        Me.cmbImprimir.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbImprimir.FormattingEnabled = True
        Me.cmbImprimir.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbImprimir.Location = New System.Drawing.Point(70, 12)
        Me.cmbImprimir.Name = "cmbImprimir"
        Me.cmbImprimir.Size = New System.Drawing.Size(75, 22)
        Me.cmbImprimir.TabIndex = 1
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(11, 16)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(55, 14)
        Me.Label19.TabIndex = 0
        Me.Label19.Text = "Imprimir"
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.btnEditar2)
        Me.Panel2.Controls.Add(Me.btnImprime2)
        Me.Panel2.Controls.Add(Me.btnSalir2)
        Me.Panel2.Controls.Add(Me.btnDesacumular)
        Me.Panel2.Location = New System.Drawing.Point(261, 307)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(421, 43)
        Me.Panel2.TabIndex = 19
        '
        'btnEditar2
        '
        Me.btnEditar2.Image = CType(resources.GetObject("btnEditar2.Image"), System.Drawing.Image)
        Me.btnEditar2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEditar2.Location = New System.Drawing.Point(4, 6)
        Me.btnEditar2.Name = "btnEditar2"
        Me.btnEditar2.Size = New System.Drawing.Size(96, 32)
        Me.btnEditar2.TabIndex = 3
        Me.btnEditar2.Text = "Editar"
        Me.btnEditar2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnEditar2.UseVisualStyleBackColor = True
        '
        'btnImprime2
        '
        Me.btnImprime2.Image = CType(resources.GetObject("btnImprime2.Image"), System.Drawing.Image)
        Me.btnImprime2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnImprime2.Location = New System.Drawing.Point(216, 5)
        Me.btnImprime2.Name = "btnImprime2"
        Me.btnImprime2.Size = New System.Drawing.Size(96, 32)
        Me.btnImprime2.TabIndex = 2
        Me.btnImprime2.Text = "Imprimir"
        Me.btnImprime2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnImprime2.UseVisualStyleBackColor = True
        '
        'btnSalir2
        '
        Me.btnSalir2.Image = CType(resources.GetObject("btnSalir2.Image"), System.Drawing.Image)
        Me.btnSalir2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSalir2.Location = New System.Drawing.Point(317, 5)
        Me.btnSalir2.Name = "btnSalir2"
        Me.btnSalir2.Size = New System.Drawing.Size(96, 32)
        Me.btnSalir2.TabIndex = 1
        Me.btnSalir2.Text = "Salir"
        Me.btnSalir2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnSalir2.UseVisualStyleBackColor = True
        '
        'btnDesacumular
        '
        Me.btnDesacumular.Image = CType(resources.GetObject("btnDesacumular.Image"), System.Drawing.Image)
        Me.btnDesacumular.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDesacumular.Location = New System.Drawing.Point(104, 6)
        Me.btnDesacumular.Name = "btnDesacumular"
        Me.btnDesacumular.Size = New System.Drawing.Size(107, 32)
        Me.btnDesacumular.TabIndex = 0
        Me.btnDesacumular.Text = "Desacumula"
        Me.btnDesacumular.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(11, 305)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(145, 16)
        Me.Label11.TabIndex = 18
        Me.Label11.Text = "Label11"
        '
        'dgHistoricos
        '
        Me.dgHistoricos.CaptionVisible = False
        Me.dgHistoricos.DataMember = ""
        Me.dgHistoricos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgHistoricos.Location = New System.Drawing.Point(8, 8)
        Me.dgHistoricos.Name = "dgHistoricos"
        Me.dgHistoricos.ReadOnly = True
        Me.dgHistoricos.Size = New System.Drawing.Size(676, 293)
        Me.dgHistoricos.TabIndex = 17
        Me.dgHistoricos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsHistorico})
        '
        'tsHistorico
        '
        Me.tsHistorico.DataGrid = Me.dgHistoricos
        Me.tsHistorico.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'gbxVencimientos
        '
        Me.gbxVencimientos.Controls.Add(Me.Label3)
        Me.gbxVencimientos.Controls.Add(Me.Label6)
        Me.gbxVencimientos.Controls.Add(Me.cmbTipoDocumento)
        Me.gbxVencimientos.Controls.Add(Me.Label10)
        Me.gbxVencimientos.Controls.Add(Me.dtpFechaInicial)
        Me.gbxVencimientos.Controls.Add(Me.dtpFechaFinal)
        Me.gbxVencimientos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxVencimientos.Location = New System.Drawing.Point(291, 89)
        Me.gbxVencimientos.Name = "gbxVencimientos"
        Me.gbxVencimientos.Size = New System.Drawing.Size(694, 51)
        Me.gbxVencimientos.TabIndex = 91
        Me.gbxVencimientos.TabStop = False
        Me.gbxVencimientos.Text = "Vencimientos"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(552, 17)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(16, 17)
        Me.Label3.TabIndex = 24
        Me.Label3.Text = "Al"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(436, 18)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(24, 16)
        Me.Label6.TabIndex = 23
        Me.Label6.Text = "Del"
        '
        'cmbTipoDocumento
        '
        Me.cmbTipoDocumento.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoDocumento.Location = New System.Drawing.Point(96, 17)
        Me.cmbTipoDocumento.Name = "cmbTipoDocumento"
        Me.cmbTipoDocumento.Size = New System.Drawing.Size(325, 22)
        Me.cmbTipoDocumento.TabIndex = 22
        '
        'dtpFechaInicial
        '
        Me.dtpFechaInicial.CustomFormat = "dd/MM/yyyy"
        Me.dtpFechaInicial.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFechaInicial.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFechaInicial.Location = New System.Drawing.Point(462, 15)
        Me.dtpFechaInicial.Name = "dtpFechaInicial"
        Me.dtpFechaInicial.Size = New System.Drawing.Size(88, 20)
        Me.dtpFechaInicial.TabIndex = 5
        '
        'dtpFechaFinal
        '
        Me.dtpFechaFinal.CustomFormat = "dd/MM/yyyy"
        Me.dtpFechaFinal.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFechaFinal.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFechaFinal.Location = New System.Drawing.Point(574, 15)
        Me.dtpFechaFinal.Name = "dtpFechaFinal"
        Me.dtpFechaFinal.Size = New System.Drawing.Size(88, 20)
        Me.dtpFechaFinal.TabIndex = 6
        '
        'txtDuracion
        '
        Me.txtDuracion.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDuracion.Location = New System.Drawing.Point(336, 47)
        Me.txtDuracion.MaxLength = 4
        Me.txtDuracion.Name = "txtDuracion"
        Me.txtDuracion.Size = New System.Drawing.Size(56, 20)
        Me.txtDuracion.TabIndex = 3
        Me.txtDuracion.Text = "1"
        Me.txtDuracion.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label14.Location = New System.Drawing.Point(264, 50)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(60, 17)
        Me.Label14.TabIndex = 20
        Me.Label14.Text = "Duración"
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label12.Location = New System.Drawing.Point(16, 51)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(68, 17)
        Me.Label12.TabIndex = 18
        Me.Label12.Text = "Secuencia"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmbSecuencia)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.cmbRenovar)
        Me.GroupBox1.Controls.Add(Me.Label12)
        Me.GroupBox1.Controls.Add(Me.Label14)
        Me.GroupBox1.Controls.Add(Me.txtDuracion)
        Me.GroupBox1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(291, 150)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(694, 76)
        Me.GroupBox1.TabIndex = 92
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Renovacion"
        '
        'cmbSecuencia
        '
        Me.cmbSecuencia.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSecuencia.Location = New System.Drawing.Point(96, 46)
        Me.cmbSecuencia.Name = "cmbSecuencia"
        Me.cmbSecuencia.Size = New System.Drawing.Size(136, 22)
        Me.cmbSecuencia.TabIndex = 24
        '
        'Label8
        '
        Me.Label8.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label8.Location = New System.Drawing.Point(521, 18)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(136, 16)
        Me.Label8.TabIndex = 23
        Me.Label8.Text = "Label8"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(455, 18)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(60, 16)
        Me.Label7.TabIndex = 22
        Me.Label7.Text = "Categoria"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(74, 16)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Documento"
        '
        'cmbRenovar
        '
        Me.cmbRenovar.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRenovar.Location = New System.Drawing.Point(96, 18)
        Me.cmbRenovar.Name = "cmbRenovar"
        Me.cmbRenovar.Size = New System.Drawing.Size(325, 22)
        Me.cmbRenovar.TabIndex = 0
        '
        'cmbEmpresa
        '
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbEmpresa.FormattingEnabled = True
        Me.cmbEmpresa.Location = New System.Drawing.Point(77, 46)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Size = New System.Drawing.Size(907, 22)
        Me.cmbEmpresa.TabIndex = 93
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(11, 49)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(56, 14)
        Me.Label16.TabIndex = 94
        Me.Label16.Text = "Empresa"
        '
        'btnSeleccion2
        '
        Me.btnSeleccion2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccion2.Location = New System.Drawing.Point(41, 312)
        Me.btnSeleccion2.Name = "btnSeleccion2"
        Me.btnSeleccion2.Size = New System.Drawing.Size(210, 23)
        Me.btnSeleccion2.TabIndex = 126
        Me.btnSeleccion2.Text = "Deseleccionar Todos"
        '
        'chkSucursales
        '
        Me.chkSucursales.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSucursales.Location = New System.Drawing.Point(12, 94)
        Me.chkSucursales.Name = "chkSucursales"
        Me.chkSucursales.Size = New System.Drawing.Size(273, 214)
        Me.chkSucursales.TabIndex = 125
        '
        'Label17
        '
        Me.Label17.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(14, 78)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(77, 13)
        Me.Label17.TabIndex = 124
        Me.Label17.Text = "Sucursales"
        '
        'chkTipoTrabajador
        '
        Me.chkTipoTrabajador.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkTipoTrabajador.Location = New System.Drawing.Point(13, 376)
        Me.chkTipoTrabajador.Name = "chkTipoTrabajador"
        Me.chkTipoTrabajador.Size = New System.Drawing.Size(272, 214)
        Me.chkTipoTrabajador.TabIndex = 128
        '
        'Label18
        '
        Me.Label18.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(14, 360)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(100, 16)
        Me.Label18.TabIndex = 127
        Me.Label18.Text = "Tipo Trabajador"
        '
        'btnSeleccion3
        '
        Me.btnSeleccion3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccion3.Location = New System.Drawing.Point(41, 596)
        Me.btnSeleccion3.Name = "btnSeleccion3"
        Me.btnSeleccion3.Size = New System.Drawing.Size(210, 23)
        Me.btnSeleccion3.TabIndex = 129
        Me.btnSeleccion3.Text = "Deseleccionar Todos"
        '
        'NC430012
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(993, 648)
        Me.Controls.Add(Me.btnSeleccion3)
        Me.Controls.Add(Me.chkTipoTrabajador)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.btnSeleccion2)
        Me.Controls.Add(Me.chkSucursales)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.cmbEmpresa)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.gbxVencimientos)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.tcMasivos)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NC430012"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NC430012"
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        CType(Me.dgContratos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlCaptura.ResumeLayout(False)
        Me.pnlDatos.ResumeLayout(False)
        Me.pnlDatos.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.tcMasivos.ResumeLayout(False)
        Me.tpMasivos.ResumeLayout(False)
        Me.pnlBotones1.ResumeLayout(False)
        Me.tpHistorico.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        CType(Me.dgHistoricos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbxVencimientos.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lnkAyuda As System.Windows.Forms.LinkLabel
    Friend WithEvents dgContratos As System.Windows.Forms.DataGrid
    Friend WithEvents pnlCaptura As System.Windows.Forms.Panel
    Friend WithEvents pnlDatos As System.Windows.Forms.Panel
    Friend WithEvents lblFechaFinal As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnActualizar As System.Windows.Forms.Button
    Friend WithEvents lblFechaInicial As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtEditarDuracion As System.Windows.Forms.TextBox
    Friend WithEvents tpMasivos As System.Windows.Forms.TabPage
    Friend WithEvents tpHistorico As System.Windows.Forms.TabPage
    Friend WithEvents pnlBotones1 As System.Windows.Forms.Panel
    Friend WithEvents btnContratos As System.Windows.Forms.Button
    Friend WithEvents btnEditar As System.Windows.Forms.Button
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents tcMasivos As System.Windows.Forms.TabControl
    Friend WithEvents dgHistoricos As System.Windows.Forms.DataGrid
    Friend WithEvents tsContratos As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents tsHistorico As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmbGenerar As System.Windows.Forms.ComboBox
    Friend WithEvents gbxVencimientos As System.Windows.Forms.GroupBox
    Friend WithEvents dtpFechaFinal As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpFechaInicial As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtDuracion As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents cmbTipoDocumento As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmbRenovar As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cmbSecuencia As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnDesacumular As System.Windows.Forms.Button
    Friend WithEvents btnBorrar As System.Windows.Forms.Button
    Friend WithEvents btnImprimir As System.Windows.Forms.Button
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents btnSeleccion2 As System.Windows.Forms.Button
    Friend WithEvents chkSucursales As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents chkTipoTrabajador As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents btnSeleccion3 As System.Windows.Forms.Button
    Friend WithEvents btnEditar2 As System.Windows.Forms.Button
    Friend WithEvents btnImprime2 As System.Windows.Forms.Button
    Friend WithEvents btnSalir2 As System.Windows.Forms.Button
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents btnCancelar2 As System.Windows.Forms.Button
    Friend WithEvents btnActualizar2 As System.Windows.Forms.Button
    Friend WithEvents cmbImprimir As System.Windows.Forms.ComboBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
End Class
End Namespace
