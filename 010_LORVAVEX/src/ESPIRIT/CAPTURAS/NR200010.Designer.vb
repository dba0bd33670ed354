Namespace ESPIRIT.CAPTURAS
Partial Class NR200010
    Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmbNomina As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPeriodos As System.Windows.Forms.ComboBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents btnSeleccionar As System.Windows.Forms.Button
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents chkSucursales As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnSeleccionar2 As System.Windows.Forms.Button
    Friend WithEvents chkConceptos As System.Windows.Forms.CheckedListBox
    Friend WithEvents cmbTipoConcepto As System.Windows.Forms.ComboBox
    Friend WithEvents tcOperacion As System.Windows.Forms.TabControl
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents dtpAl As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpDel As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbMBA As System.Windows.Forms.ComboBox
    Friend WithEvents cmbTipoMes As System.Windows.Forms.ComboBox
    Friend WithEvents cmbEjercicio As System.Windows.Forms.ComboBox
    Friend WithEvents dgDatosDx As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents Label5 As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NR200010))
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lnkAyuda = New System.Windows.Forms.LinkLabel()
        Me.dgDatos = New System.Windows.Forms.DataGrid()
        Me.tsReporte = New System.Windows.Forms.DataGridTableStyle()
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnRefresacar = New System.Windows.Forms.Button()
        Me.btnCerrar = New System.Windows.Forms.Button()
        Me.btnImprimir = New System.Windows.Forms.Button()
        Me.btnConsultar = New System.Windows.Forms.Button()
        Me.cmbPeriodos = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmbNomina = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.btnSeleccionar = New System.Windows.Forms.Button()
        Me.chkSucursales = New System.Windows.Forms.CheckedListBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.cmbTipoConcepto = New System.Windows.Forms.ComboBox()
        Me.btnSeleccionar2 = New System.Windows.Forms.Button()
        Me.chkConceptos = New System.Windows.Forms.CheckedListBox()
        Me.tcOperacion = New System.Windows.Forms.TabControl()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.dtpAl = New System.Windows.Forms.DateTimePicker()
        Me.dtpDel = New System.Windows.Forms.DateTimePicker()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.cmbEjercicio = New System.Windows.Forms.ComboBox()
        Me.cmbMBA = New System.Windows.Forms.ComboBox()
        Me.cmbTipoMes = New System.Windows.Forms.ComboBox()
        Me.dgDatosDx = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.Panel3.SuspendLayout()
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.tcOperacion.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        CType(Me.dgDatosDx, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel3
        '
        Me.Panel3.BackgroundImage = CType(resources.GetObject("Panel3.BackgroundImage"), System.Drawing.Image)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.Label1)
        Me.Panel3.Controls.Add(Me.lnkAyuda)
        Me.Panel3.Location = New System.Drawing.Point(8, 8)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(929, 32)
        Me.Panel3.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Arial Rounded MT Bold", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(895, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "REPORTE CONCENTRADO DEPARTAMENTO"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lnkAyuda
        '
        Me.lnkAyuda.BackColor = System.Drawing.Color.Transparent
        Me.lnkAyuda.Dock = System.Windows.Forms.DockStyle.Right
        Me.lnkAyuda.Image = CType(resources.GetObject("lnkAyuda.Image"), System.Drawing.Image)
        Me.lnkAyuda.Location = New System.Drawing.Point(895, 0)
        Me.lnkAyuda.Name = "lnkAyuda"
        Me.lnkAyuda.Size = New System.Drawing.Size(32, 30)
        Me.lnkAyuda.TabIndex = 84
        '
        'dgDatos
        '
        Me.dgDatos.CaptionVisible = False
        Me.dgDatos.DataMember = ""
        Me.dgDatos.Enabled = False
        Me.dgDatos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDatos.Location = New System.Drawing.Point(337, 157)
        Me.dgDatos.Name = "dgDatos"
        Me.dgDatos.Size = New System.Drawing.Size(600, 362)
        Me.dgDatos.TabIndex = 2
        Me.dgDatos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsReporte})
        '
        'tsReporte
        '
        Me.tsReporte.DataGrid = Me.dgDatos
        Me.tsReporte.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'staBar
        '
        Me.staBar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.staBar.Location = New System.Drawing.Point(0, 575)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(945, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 82
        Me.staBar.Text = "staBar"
        '
        'sbpEsc
        '
        Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Name = "sbpEsc"
        Me.sbpEsc.Text = "<Esc> Menú anterior"
        Me.sbpEsc.Width = 126
        '
        'sbpMensaje
        '
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Name = "sbpMensaje"
        Me.sbpMensaje.Width = 819
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.btnRefresacar)
        Me.Panel1.Controls.Add(Me.btnCerrar)
        Me.Panel1.Controls.Add(Me.btnImprimir)
        Me.Panel1.Location = New System.Drawing.Point(593, 523)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(344, 48)
        Me.Panel1.TabIndex = 3
        '
        'btnRefresacar
        '
        Me.btnRefresacar.Image = CType(resources.GetObject("btnRefresacar.Image"), System.Drawing.Image)
        Me.btnRefresacar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnRefresacar.Location = New System.Drawing.Point(5, 8)
        Me.btnRefresacar.Name = "btnRefresacar"
        Me.btnRefresacar.Size = New System.Drawing.Size(114, 33)
        Me.btnRefresacar.TabIndex = 12
        Me.btnRefresacar.Text = "Otra Consulta"
        Me.btnRefresacar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnRefresacar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'btnCerrar
        '
        Me.btnCerrar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCerrar.Image = CType(resources.GetObject("btnCerrar.Image"), System.Drawing.Image)
        Me.btnCerrar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCerrar.Location = New System.Drawing.Point(232, 8)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(104, 32)
        Me.btnCerrar.TabIndex = 11
        Me.btnCerrar.Text = "      &Cerrar"
        '
        'btnImprimir
        '
        Me.btnImprimir.Image = CType(resources.GetObject("btnImprimir.Image"), System.Drawing.Image)
        Me.btnImprimir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnImprimir.Location = New System.Drawing.Point(124, 8)
        Me.btnImprimir.Name = "btnImprimir"
        Me.btnImprimir.Size = New System.Drawing.Size(104, 32)
        Me.btnImprimir.TabIndex = 8
        Me.btnImprimir.Text = "       &Exportar"
        '
        'btnConsultar
        '
        Me.btnConsultar.Image = CType(resources.GetObject("btnConsultar.Image"), System.Drawing.Image)
        Me.btnConsultar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnConsultar.Location = New System.Drawing.Point(575, 103)
        Me.btnConsultar.Name = "btnConsultar"
        Me.btnConsultar.Size = New System.Drawing.Size(100, 38)
        Me.btnConsultar.TabIndex = 2
        Me.btnConsultar.Text = "Consultar"
        Me.btnConsultar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbPeriodos
        '
        Me.cmbPeriodos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPeriodos.FormattingEnabled = True
        Me.cmbPeriodos.Location = New System.Drawing.Point(286, 13)
        Me.cmbPeriodos.Name = "cmbPeriodos"
        Me.cmbPeriodos.Size = New System.Drawing.Size(121, 22)
        Me.cmbPeriodos.TabIndex = 7
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(230, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(50, 14)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "Periodo"
        '
        'cmbNomina
        '
        Me.cmbNomina.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNomina.FormattingEnabled = True
        Me.cmbNomina.Location = New System.Drawing.Point(68, 13)
        Me.cmbNomina.Name = "cmbNomina"
        Me.cmbNomina.Size = New System.Drawing.Size(151, 22)
        Me.cmbNomina.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(14, 16)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(48, 14)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Nomina"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(10, 51)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(56, 14)
        Me.Label3.TabIndex = 83
        Me.Label3.Text = "Empresa"
        '
        'cmbEmpresa
        '
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.FormattingEnabled = True
        Me.cmbEmpresa.Location = New System.Drawing.Point(72, 48)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Size = New System.Drawing.Size(865, 22)
        Me.cmbEmpresa.TabIndex = 84
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(9, 159)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(323, 359)
        Me.TabControl1.TabIndex = 88
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.btnSeleccionar)
        Me.TabPage1.Controls.Add(Me.chkSucursales)
        Me.TabPage1.Location = New System.Drawing.Point(4, 23)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(315, 332)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Sucursales"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'btnSeleccionar
        '
        Me.btnSeleccionar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccionar.Location = New System.Drawing.Point(41, 303)
        Me.btnSeleccionar.Name = "btnSeleccionar"
        Me.btnSeleccionar.Size = New System.Drawing.Size(232, 23)
        Me.btnSeleccionar.TabIndex = 88
        Me.btnSeleccionar.Text = "Seleccionar Todo"
        '
        'chkSucursales
        '
        Me.chkSucursales.CheckOnClick = True
        Me.chkSucursales.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSucursales.Location = New System.Drawing.Point(6, 5)
        Me.chkSucursales.Name = "chkSucursales"
        Me.chkSucursales.Size = New System.Drawing.Size(304, 289)
        Me.chkSucursales.TabIndex = 86
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.cmbTipoConcepto)
        Me.TabPage2.Controls.Add(Me.btnSeleccionar2)
        Me.TabPage2.Controls.Add(Me.chkConceptos)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(315, 333)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Conceptos"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'cmbTipoConcepto
        '
        Me.cmbTipoConcepto.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoConcepto.FormattingEnabled = True
        Me.cmbTipoConcepto.Items.AddRange(New Object() {"1. Todos", "2. Percepciones", "3. Deducciones", "4. Conceptos", "5. Variabilidad", "6. Ordinario", "7. IETU", "8. Declaracion Anual", "9. Gastos Ausentismos", "A. 2%SN", "B. Provisiones IMSS", "C. Manifiesto", "D. Comparativo Pagado", "E. Conceptos SAT", "F. Concentrado"})
        Me.cmbTipoConcepto.Location = New System.Drawing.Point(5, 7)
        Me.cmbTipoConcepto.Name = "cmbTipoConcepto"
        Me.cmbTipoConcepto.Size = New System.Drawing.Size(160, 22)
        Me.cmbTipoConcepto.TabIndex = 90
        '
        'btnSeleccionar2
        '
        Me.btnSeleccionar2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccionar2.Location = New System.Drawing.Point(41, 303)
        Me.btnSeleccionar2.Name = "btnSeleccionar2"
        Me.btnSeleccionar2.Size = New System.Drawing.Size(232, 23)
        Me.btnSeleccionar2.TabIndex = 89
        Me.btnSeleccionar2.Text = "Seleccionar Todo"
        '
        'chkConceptos
        '
        Me.chkConceptos.CheckOnClick = True
        Me.chkConceptos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkConceptos.Location = New System.Drawing.Point(5, 35)
        Me.chkConceptos.Name = "chkConceptos"
        Me.chkConceptos.Size = New System.Drawing.Size(304, 259)
        Me.chkConceptos.TabIndex = 13
        '
        'tcOperacion
        '
        Me.tcOperacion.Controls.Add(Me.TabPage3)
        Me.tcOperacion.Controls.Add(Me.TabPage4)
        Me.tcOperacion.Controls.Add(Me.TabPage5)
        Me.tcOperacion.Location = New System.Drawing.Point(9, 75)
        Me.tcOperacion.Name = "tcOperacion"
        Me.tcOperacion.SelectedIndex = 0
        Me.tcOperacion.Size = New System.Drawing.Size(444, 77)
        Me.tcOperacion.TabIndex = 89
        '
        'TabPage3
        '
        Me.TabPage3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TabPage3.Controls.Add(Me.Label4)
        Me.TabPage3.Controls.Add(Me.cmbPeriodos)
        Me.TabPage3.Controls.Add(Me.Label5)
        Me.TabPage3.Controls.Add(Me.cmbNomina)
        Me.TabPage3.Location = New System.Drawing.Point(4, 23)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(436, 50)
        Me.TabPage3.TabIndex = 0
        Me.TabPage3.Text = "Nomina"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'TabPage4
        '
        Me.TabPage4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TabPage4.Controls.Add(Me.dtpAl)
        Me.TabPage4.Controls.Add(Me.dtpDel)
        Me.TabPage4.Controls.Add(Me.Label6)
        Me.TabPage4.Controls.Add(Me.Label2)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(436, 51)
        Me.TabPage4.TabIndex = 1
        Me.TabPage4.Text = "Finiquitos"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'dtpAl
        '
        Me.dtpAl.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpAl.Location = New System.Drawing.Point(196, 13)
        Me.dtpAl.Name = "dtpAl"
        Me.dtpAl.Size = New System.Drawing.Size(100, 20)
        Me.dtpAl.TabIndex = 3
        '
        'dtpDel
        '
        Me.dtpDel.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpDel.Location = New System.Drawing.Point(44, 13)
        Me.dtpDel.Name = "dtpDel"
        Me.dtpDel.Size = New System.Drawing.Size(100, 20)
        Me.dtpDel.TabIndex = 2
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(172, 16)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(18, 14)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "Al"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(14, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(24, 14)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Del"
        '
        'TabPage5
        '
        Me.TabPage5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TabPage5.Controls.Add(Me.cmbEjercicio)
        Me.TabPage5.Controls.Add(Me.cmbMBA)
        Me.TabPage5.Controls.Add(Me.cmbTipoMes)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(436, 51)
        Me.TabPage5.TabIndex = 2
        Me.TabPage5.Text = "Acumulados"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'cmbEjercicio
        '
        Me.cmbEjercicio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEjercicio.FormattingEnabled = True
        Me.cmbEjercicio.Location = New System.Drawing.Point(312, 13)
        Me.cmbEjercicio.Name = "cmbEjercicio"
        Me.cmbEjercicio.Size = New System.Drawing.Size(88, 22)
        Me.cmbEjercicio.TabIndex = 2
        '
        'cmbMBA
        '
        Me.cmbMBA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMBA.FormattingEnabled = True
        Me.cmbMBA.Location = New System.Drawing.Point(165, 13)
        Me.cmbMBA.Name = "cmbMBA"
        Me.cmbMBA.Size = New System.Drawing.Size(121, 22)
        Me.cmbMBA.TabIndex = 1
        '
        'cmbTipoMes
        '
        Me.cmbTipoMes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoMes.FormattingEnabled = True
        Me.cmbTipoMes.Items.AddRange(New Object() {"Mensual", "Bimestral", "Anual"})
        Me.cmbTipoMes.Location = New System.Drawing.Point(20, 13)
        Me.cmbTipoMes.Name = "cmbTipoMes"
        Me.cmbTipoMes.Size = New System.Drawing.Size(121, 22)
        Me.cmbTipoMes.TabIndex = 0
        '
        'dgDatosDx
        '
        Me.dgDatosDx.Location = New System.Drawing.Point(859, 96)
        Me.dgDatosDx.MainView = Me.GridView1
        Me.dgDatosDx.Name = "dgDatosDx"
        Me.dgDatosDx.Size = New System.Drawing.Size(71, 33)
        Me.dgDatosDx.TabIndex = 90
        Me.dgDatosDx.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        Me.dgDatosDx.Visible = False
        '
        'GridView1
        '
        Me.GridView1.GridControl = Me.dgDatosDx
        Me.GridView1.Name = "GridView1"
        '
        'NR200010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(945, 599)
        Me.Controls.Add(Me.dgDatosDx)
        Me.Controls.Add(Me.btnConsultar)
        Me.Controls.Add(Me.tcOperacion)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.cmbEmpresa)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.dgDatos)
        Me.Controls.Add(Me.Panel3)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NR200010"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NR200010"
        Me.Panel3.ResumeLayout(False)
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.tcOperacion.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        CType(Me.dgDatosDx, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnCerrar As System.Windows.Forms.Button
    Friend WithEvents btnImprimir As System.Windows.Forms.Button
    Friend WithEvents tsReporte As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents dgDatos As System.Windows.Forms.DataGrid
    Friend WithEvents lnkAyuda As System.Windows.Forms.LinkLabel
    Friend WithEvents btnConsultar As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox
    Friend WithEvents btnRefresacar As System.Windows.Forms.Button

#End Region
End Class
End Namespace
