Namespace ESPIRIT.CAPTURAS
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NC470010
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents cmbIncluyeIngresos As System.Windows.Forms.ComboBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents cmbCerrar As System.Windows.Forms.ComboBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents dtpFechaPago As System.Windows.Forms.DateTimePicker
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents cmbRefPeriodo As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents cmbRefInvert As System.Windows.Forms.ComboBox
    Friend WithEvents Label23 As System.Windows.Forms.Label

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents dgDatos As System.Windows.Forms.DataGrid
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents tsCalendario As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnExportar As System.Windows.Forms.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Guardar As System.Windows.Forms.Button
    Friend WithEvents Cancelar As System.Windows.Forms.Button
    Friend WithEvents txtTipoNomina As System.Windows.Forms.TextBox
    Friend WithEvents txtPeriodoNomina As System.Windows.Forms.TextBox
    Friend WithEvents dtpFechaInicial As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpFechaFinal As System.Windows.Forms.DateTimePicker
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtCerrado As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents dtpCorteFinal As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpCorteInicial As System.Windows.Forms.DateTimePicker
    Friend WithEvents btnAgregar As System.Windows.Forms.Button
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents cmbTipoNomina As System.Windows.Forms.ComboBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents cmbEjercicio As System.Windows.Forms.ComboBox
    Friend WithEvents Editar As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cmbAI As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAF As System.Windows.Forms.ComboBox
    Friend WithEvents cmbBI As System.Windows.Forms.ComboBox
    Friend WithEvents cmbBF As System.Windows.Forms.ComboBox
    Friend WithEvents cmbMI As System.Windows.Forms.ComboBox
    Friend WithEvents cmbMF As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAcumula As System.Windows.Forms.ComboBox
    Friend WithEvents cmbTipoPeriodo As System.Windows.Forms.ComboBox
    Friend WithEvents nDDiasPeriodo As System.Windows.Forms.NumericUpDown
    Friend WithEvents nDSecuencia As System.Windows.Forms.NumericUpDown
    Friend WithEvents nDSecMes As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnBorrar As System.Windows.Forms.Button
    Friend WithEvents btnGenerarCal As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cmbMesContable As System.Windows.Forms.ComboBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents cmbIncluyeBajas As System.Windows.Forms.ComboBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NC470010))
        Me.dgDatos = New System.Windows.Forms.DataGrid()
        Me.tsCalendario = New System.Windows.Forms.DataGridTableStyle()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnBorrar = New System.Windows.Forms.Button()
        Me.Editar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnExportar = New System.Windows.Forms.Button()
        Me.btnAgregar = New System.Windows.Forms.Button()
        Me.btnGenerarCal = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.cmbRefInvert = New System.Windows.Forms.ComboBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.cmbRefPeriodo = New System.Windows.Forms.ComboBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cmbIncluyeIngresos = New System.Windows.Forms.ComboBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.cmbIncluyeBajas = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.cmbMesContable = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.cmbTipoPeriodo = New System.Windows.Forms.ComboBox()
        Me.cmbAcumula = New System.Windows.Forms.ComboBox()
        Me.cmbMF = New System.Windows.Forms.ComboBox()
        Me.cmbMI = New System.Windows.Forms.ComboBox()
        Me.cmbBF = New System.Windows.Forms.ComboBox()
        Me.cmbBI = New System.Windows.Forms.ComboBox()
        Me.cmbAF = New System.Windows.Forms.ComboBox()
        Me.cmbAI = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.dtpFechaPago = New System.Windows.Forms.DateTimePicker()
        Me.cmbCerrar = New System.Windows.Forms.ComboBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.nDSecMes = New System.Windows.Forms.NumericUpDown()
        Me.nDSecuencia = New System.Windows.Forms.NumericUpDown()
        Me.nDDiasPeriodo = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtTipoNomina = New System.Windows.Forms.TextBox()
        Me.txtPeriodoNomina = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.dtpFechaInicial = New System.Windows.Forms.DateTimePicker()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.dtpFechaFinal = New System.Windows.Forms.DateTimePicker()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.dtpCorteInicial = New System.Windows.Forms.DateTimePicker()
        Me.dtpCorteFinal = New System.Windows.Forms.DateTimePicker()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.txtCerrado = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Guardar = New System.Windows.Forms.Button()
        Me.Cancelar = New System.Windows.Forms.Button()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.cmbEjercicio = New System.Windows.Forms.ComboBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.cmbTipoNomina = New System.Windows.Forms.ComboBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.nDSecMes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nDSecuencia, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nDDiasPeriodo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel4.SuspendLayout()
        Me.Panel5.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgDatos
        '
        Me.dgDatos.CaptionFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgDatos.CaptionVisible = False
        Me.dgDatos.DataMember = ""
        Me.dgDatos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgDatos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDatos.Location = New System.Drawing.Point(8, 48)
        Me.dgDatos.Name = "dgDatos"
        Me.dgDatos.Size = New System.Drawing.Size(1012, 328)
        Me.dgDatos.TabIndex = 0
        Me.dgDatos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsCalendario})
        '
        'tsCalendario
        '
        Me.tsCalendario.DataGrid = Me.dgDatos
        Me.tsCalendario.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.btnBorrar)
        Me.Panel1.Controls.Add(Me.Editar)
        Me.Panel1.Controls.Add(Me.btnCancelar)
        Me.Panel1.Controls.Add(Me.btnExportar)
        Me.Panel1.Controls.Add(Me.btnAgregar)
        Me.Panel1.Controls.Add(Me.btnGenerarCal)
        Me.Panel1.Location = New System.Drawing.Point(352, 440)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(680, 48)
        Me.Panel1.TabIndex = 1
        '
        'btnBorrar
        '
        Me.btnBorrar.Image = CType(resources.GetObject("btnBorrar.Image"), System.Drawing.Image)
        Me.btnBorrar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnBorrar.Location = New System.Drawing.Point(232, 8)
        Me.btnBorrar.Name = "btnBorrar"
        Me.btnBorrar.Size = New System.Drawing.Size(104, 32)
        Me.btnBorrar.TabIndex = 94
        Me.btnBorrar.Text = "Borrar"
        Me.btnBorrar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Editar
        '
        Me.Editar.Image = CType(resources.GetObject("Editar.Image"), System.Drawing.Image)
        Me.Editar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Editar.Location = New System.Drawing.Point(120, 8)
        Me.Editar.Name = "Editar"
        Me.Editar.Size = New System.Drawing.Size(104, 32)
        Me.Editar.TabIndex = 93
        Me.Editar.Text = "        Editar"
        Me.Editar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnCancelar
        '
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar.Location = New System.Drawing.Point(568, 8)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(104, 32)
        Me.btnCancelar.TabIndex = 7
        Me.btnCancelar.Text = "       &Cerrar"
        Me.btnCancelar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnExportar
        '
        Me.btnExportar.Image = CType(resources.GetObject("btnExportar.Image"), System.Drawing.Image)
        Me.btnExportar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExportar.Location = New System.Drawing.Point(456, 8)
        Me.btnExportar.Name = "btnExportar"
        Me.btnExportar.Size = New System.Drawing.Size(104, 32)
        Me.btnExportar.TabIndex = 9
        Me.btnExportar.Text = "       &Exportar"
        Me.btnExportar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnAgregar
        '
        Me.btnAgregar.Image = CType(resources.GetObject("btnAgregar.Image"), System.Drawing.Image)
        Me.btnAgregar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAgregar.Location = New System.Drawing.Point(8, 8)
        Me.btnAgregar.Name = "btnAgregar"
        Me.btnAgregar.Size = New System.Drawing.Size(104, 32)
        Me.btnAgregar.TabIndex = 0
        Me.btnAgregar.Text = "Nuevo"
        Me.btnAgregar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnGenerarCal
        '
        Me.btnGenerarCal.Image = CType(resources.GetObject("btnGenerarCal.Image"), System.Drawing.Image)
        Me.btnGenerarCal.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnGenerarCal.Location = New System.Drawing.Point(344, 8)
        Me.btnGenerarCal.Name = "btnGenerarCal"
        Me.btnGenerarCal.Size = New System.Drawing.Size(104, 32)
        Me.btnGenerarCal.TabIndex = 91
        Me.btnGenerarCal.Text = "Generar Periodos"
        Me.btnGenerarCal.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.GroupBox4)
        Me.Panel3.Controls.Add(Me.GroupBox3)
        Me.Panel3.Controls.Add(Me.GroupBox2)
        Me.Panel3.Controls.Add(Me.GroupBox1)
        Me.Panel3.Controls.Add(Me.Guardar)
        Me.Panel3.Controls.Add(Me.Cancelar)
        Me.Panel3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel3.Location = New System.Drawing.Point(8, 48)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(1027, 384)
        Me.Panel3.TabIndex = 3
        Me.Panel3.Visible = False
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.cmbRefInvert)
        Me.GroupBox4.Location = New System.Drawing.Point(740, 67)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(158, 57)
        Me.GroupBox4.TabIndex = 43
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Referencia INVERT"
        '
        'cmbRefInvert
        '
        Me.cmbRefInvert.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRefInvert.FormattingEnabled = True
        Me.cmbRefInvert.Location = New System.Drawing.Point(6, 19)
        Me.cmbRefInvert.Name = "cmbRefInvert"
        Me.cmbRefInvert.Size = New System.Drawing.Size(139, 22)
        Me.cmbRefInvert.TabIndex = 0
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.cmbRefPeriodo)
        Me.GroupBox3.Location = New System.Drawing.Point(740, 4)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(158, 57)
        Me.GroupBox3.TabIndex = 42
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Referencia Periodo"
        '
        'cmbRefPeriodo
        '
        Me.cmbRefPeriodo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRefPeriodo.FormattingEnabled = True
        Me.cmbRefPeriodo.Location = New System.Drawing.Point(6, 22)
        Me.cmbRefPeriodo.Name = "cmbRefPeriodo"
        Me.cmbRefPeriodo.Size = New System.Drawing.Size(139, 22)
        Me.cmbRefPeriodo.TabIndex = 0
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cmbIncluyeIngresos)
        Me.GroupBox2.Controls.Add(Me.Label17)
        Me.GroupBox2.Controls.Add(Me.cmbIncluyeBajas)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.cmbMesContable)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.cmbTipoPeriodo)
        Me.GroupBox2.Controls.Add(Me.cmbAcumula)
        Me.GroupBox2.Controls.Add(Me.cmbMF)
        Me.GroupBox2.Controls.Add(Me.cmbMI)
        Me.GroupBox2.Controls.Add(Me.cmbBF)
        Me.GroupBox2.Controls.Add(Me.cmbBI)
        Me.GroupBox2.Controls.Add(Me.cmbAF)
        Me.GroupBox2.Controls.Add(Me.cmbAI)
        Me.GroupBox2.Controls.Add(Me.Label15)
        Me.GroupBox2.Controls.Add(Me.Label14)
        Me.GroupBox2.Controls.Add(Me.Label20)
        Me.GroupBox2.Controls.Add(Me.Label19)
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.Label13)
        Me.GroupBox2.Controls.Add(Me.Label16)
        Me.GroupBox2.Controls.Add(Me.Label18)
        Me.GroupBox2.Location = New System.Drawing.Point(469, 3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(264, 373)
        Me.GroupBox2.TabIndex = 41
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Propiedades"
        '
        'cmbIncluyeIngresos
        '
        Me.cmbIncluyeIngresos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbIncluyeIngresos.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbIncluyeIngresos.Location = New System.Drawing.Point(128, 343)
        Me.cmbIncluyeIngresos.Name = "cmbIncluyeIngresos"
        Me.cmbIncluyeIngresos.Size = New System.Drawing.Size(64, 22)
        Me.cmbIncluyeIngresos.TabIndex = 68
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(10, 347)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(99, 14)
        Me.Label17.TabIndex = 67
        Me.Label17.Text = "Incluye Ingresos"
        '
        'cmbIncluyeBajas
        '
        Me.cmbIncluyeBajas.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbIncluyeBajas.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbIncluyeBajas.Location = New System.Drawing.Point(128, 312)
        Me.cmbIncluyeBajas.Name = "cmbIncluyeBajas"
        Me.cmbIncluyeBajas.Size = New System.Drawing.Size(64, 22)
        Me.cmbIncluyeBajas.TabIndex = 66
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(31, 316)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(88, 16)
        Me.Label11.TabIndex = 65
        Me.Label11.Text = "Incluye Bajas"
        '
        'cmbMesContable
        '
        Me.cmbMesContable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMesContable.Items.AddRange(New Object() {"ENERO", "FEBRERO", "MARZO", "ABRIL", "MAYO", "JUNIO", "JULIO", "AGOSTO", "SEPTIEMBRE", "OCTUBRE", "NOVIEMBRE", "DICIEMBRE"})
        Me.cmbMesContable.Location = New System.Drawing.Point(128, 248)
        Me.cmbMesContable.Name = "cmbMesContable"
        Me.cmbMesContable.Size = New System.Drawing.Size(121, 22)
        Me.cmbMesContable.TabIndex = 64
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(25, 251)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(90, 16)
        Me.Label9.TabIndex = 63
        Me.Label9.Text = "Mes Contable"
        '
        'cmbTipoPeriodo
        '
        Me.cmbTipoPeriodo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoPeriodo.Items.AddRange(New Object() {"NOMINA", "PTU", "AGUINALDO", "FONDO AHORRO", "CANCELADO", "ESPECIAL", "REMANENTE", "INVERT", "CONTINGENCIA", "ESPECIAL 2"})
        Me.cmbTipoPeriodo.Location = New System.Drawing.Point(128, 280)
        Me.cmbTipoPeriodo.Name = "cmbTipoPeriodo"
        Me.cmbTipoPeriodo.Size = New System.Drawing.Size(121, 22)
        Me.cmbTipoPeriodo.TabIndex = 62
        '
        'cmbAcumula
        '
        Me.cmbAcumula.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAcumula.Items.AddRange(New Object() {"ENERO", "FEBRERO", "MARZO", "ABRIL", "MAYO", "JUNIO", "JULIO", "AGOSTO", "SEPTIEMBRE", "OCTUBRE", "NOVIEMBRE", "DICIEMBRE"})
        Me.cmbAcumula.Location = New System.Drawing.Point(128, 216)
        Me.cmbAcumula.Name = "cmbAcumula"
        Me.cmbAcumula.Size = New System.Drawing.Size(120, 22)
        Me.cmbAcumula.TabIndex = 61
        '
        'cmbMF
        '
        Me.cmbMF.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMF.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbMF.Location = New System.Drawing.Point(128, 184)
        Me.cmbMF.Name = "cmbMF"
        Me.cmbMF.Size = New System.Drawing.Size(64, 22)
        Me.cmbMF.TabIndex = 60
        '
        'cmbMI
        '
        Me.cmbMI.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMI.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbMI.Location = New System.Drawing.Point(128, 152)
        Me.cmbMI.Name = "cmbMI"
        Me.cmbMI.Size = New System.Drawing.Size(64, 22)
        Me.cmbMI.TabIndex = 59
        '
        'cmbBF
        '
        Me.cmbBF.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBF.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbBF.Location = New System.Drawing.Point(128, 120)
        Me.cmbBF.Name = "cmbBF"
        Me.cmbBF.Size = New System.Drawing.Size(64, 22)
        Me.cmbBF.TabIndex = 58
        '
        'cmbBI
        '
        Me.cmbBI.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBI.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbBI.Location = New System.Drawing.Point(128, 88)
        Me.cmbBI.Name = "cmbBI"
        Me.cmbBI.Size = New System.Drawing.Size(64, 22)
        Me.cmbBI.TabIndex = 57
        '
        'cmbAF
        '
        Me.cmbAF.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAF.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbAF.Location = New System.Drawing.Point(128, 56)
        Me.cmbAF.Name = "cmbAF"
        Me.cmbAF.Size = New System.Drawing.Size(64, 22)
        Me.cmbAF.TabIndex = 56
        '
        'cmbAI
        '
        Me.cmbAI.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAI.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbAI.Location = New System.Drawing.Point(128, 23)
        Me.cmbAI.Name = "cmbAI"
        Me.cmbAI.Size = New System.Drawing.Size(64, 22)
        Me.cmbAI.TabIndex = 55
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(44, 57)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(72, 16)
        Me.Label15.TabIndex = 44
        Me.Label15.Text = "Año Final"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(44, 25)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(72, 16)
        Me.Label14.TabIndex = 42
        Me.Label14.Text = "Año Inicio"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label20
        '
        Me.Label20.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(11, 89)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(104, 16)
        Me.Label20.TabIndex = 47
        Me.Label20.Text = "Bimestre Inicial"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label19
        '
        Me.Label19.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(12, 121)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(104, 16)
        Me.Label19.TabIndex = 50
        Me.Label19.Text = "Bimestre Final"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(44, 153)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(72, 16)
        Me.Label12.TabIndex = 38
        Me.Label12.Text = "Mes Inicia"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(43, 185)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(72, 16)
        Me.Label13.TabIndex = 40
        Me.Label13.Text = "Mes Final"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label16
        '
        Me.Label16.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(3, 218)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(111, 16)
        Me.Label16.TabIndex = 45
        Me.Label16.Text = "Mes Acumulacion"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label18
        '
        Me.Label18.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(27, 282)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(87, 16)
        Me.Label18.TabIndex = 52
        Me.Label18.Text = "Tipo Periodo"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label26)
        Me.GroupBox1.Controls.Add(Me.dtpFechaPago)
        Me.GroupBox1.Controls.Add(Me.cmbCerrar)
        Me.GroupBox1.Controls.Add(Me.Label23)
        Me.GroupBox1.Controls.Add(Me.nDSecMes)
        Me.GroupBox1.Controls.Add(Me.nDSecuencia)
        Me.GroupBox1.Controls.Add(Me.nDDiasPeriodo)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.txtTipoNomina)
        Me.GroupBox1.Controls.Add(Me.txtPeriodoNomina)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.dtpFechaInicial)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.dtpFechaFinal)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.Label22)
        Me.GroupBox1.Controls.Add(Me.dtpCorteInicial)
        Me.GroupBox1.Controls.Add(Me.dtpCorteFinal)
        Me.GroupBox1.Controls.Add(Me.Label21)
        Me.GroupBox1.Controls.Add(Me.txtCerrado)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(195, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(264, 373)
        Me.GroupBox1.TabIndex = 40
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Generales  "
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(48, 142)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(86, 14)
        Me.Label26.TabIndex = 47
        Me.Label26.Text = "Fecha de Pago"
        '
        'dtpFechaPago
        '
        Me.dtpFechaPago.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpFechaPago.Location = New System.Drawing.Point(144, 139)
        Me.dtpFechaPago.Name = "dtpFechaPago"
        Me.dtpFechaPago.Size = New System.Drawing.Size(104, 20)
        Me.dtpFechaPago.TabIndex = 46
        '
        'cmbCerrar
        '
        Me.cmbCerrar.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCerrar.FormattingEnabled = True
        Me.cmbCerrar.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbCerrar.Location = New System.Drawing.Point(141, 338)
        Me.cmbCerrar.Name = "cmbCerrar"
        Me.cmbCerrar.Size = New System.Drawing.Size(64, 22)
        Me.cmbCerrar.TabIndex = 45
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(20, 343)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(114, 14)
        Me.Label23.TabIndex = 44
        Me.Label23.Text = "Cerrar por Omision"
        '
        'nDSecMes
        '
        Me.nDSecMes.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nDSecMes.Location = New System.Drawing.Point(144, 224)
        Me.nDSecMes.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nDSecMes.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nDSecMes.Name = "nDSecMes"
        Me.nDSecMes.Size = New System.Drawing.Size(56, 20)
        Me.nDSecMes.TabIndex = 43
        Me.nDSecMes.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'nDSecuencia
        '
        Me.nDSecuencia.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nDSecuencia.Location = New System.Drawing.Point(144, 195)
        Me.nDSecuencia.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nDSecuencia.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nDSecuencia.Name = "nDSecuencia"
        Me.nDSecuencia.Size = New System.Drawing.Size(56, 20)
        Me.nDSecuencia.TabIndex = 42
        Me.nDSecuencia.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'nDDiasPeriodo
        '
        Me.nDDiasPeriodo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nDDiasPeriodo.Location = New System.Drawing.Point(144, 166)
        Me.nDDiasPeriodo.Maximum = New Decimal(New Integer() {31, 0, 0, 0})
        Me.nDDiasPeriodo.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nDDiasPeriodo.Name = "nDDiasPeriodo"
        Me.nDDiasPeriodo.Size = New System.Drawing.Size(56, 20)
        Me.nDDiasPeriodo.TabIndex = 41
        Me.nDDiasPeriodo.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(24, 23)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(110, 16)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Tipo Nomina"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtTipoNomina
        '
        Me.txtTipoNomina.Enabled = False
        Me.txtTipoNomina.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTipoNomina.Location = New System.Drawing.Point(144, 24)
        Me.txtTipoNomina.Name = "txtTipoNomina"
        Me.txtTipoNomina.Size = New System.Drawing.Size(104, 20)
        Me.txtTipoNomina.TabIndex = 20
        '
        'txtPeriodoNomina
        '
        Me.txtPeriodoNomina.Enabled = False
        Me.txtPeriodoNomina.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPeriodoNomina.Location = New System.Drawing.Point(144, 53)
        Me.txtPeriodoNomina.Name = "txtPeriodoNomina"
        Me.txtPeriodoNomina.Size = New System.Drawing.Size(104, 20)
        Me.txtPeriodoNomina.TabIndex = 21
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(19, 55)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(114, 16)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "Periodo de Nomina :"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(23, 84)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(109, 16)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "Fecha Periodo del :"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dtpFechaInicial
        '
        Me.dtpFechaInicial.CustomFormat = "dd/MM/yyyy"
        Me.dtpFechaInicial.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFechaInicial.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFechaInicial.Location = New System.Drawing.Point(144, 82)
        Me.dtpFechaInicial.Name = "dtpFechaInicial"
        Me.dtpFechaInicial.Size = New System.Drawing.Size(104, 20)
        Me.dtpFechaInicial.TabIndex = 22
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(19, 113)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(113, 16)
        Me.Label6.TabIndex = 15
        Me.Label6.Text = "al"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dtpFechaFinal
        '
        Me.dtpFechaFinal.CustomFormat = "dd/MM/yyyy"
        Me.dtpFechaFinal.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFechaFinal.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFechaFinal.Location = New System.Drawing.Point(144, 111)
        Me.dtpFechaFinal.Name = "dtpFechaFinal"
        Me.dtpFechaFinal.Size = New System.Drawing.Size(104, 20)
        Me.dtpFechaFinal.TabIndex = 23
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(84, 167)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(50, 16)
        Me.Label10.TabIndex = 19
        Me.Label10.Text = "Dias"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(38, 198)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(96, 16)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "Secuencia"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(11, 225)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(123, 16)
        Me.Label8.TabIndex = 17
        Me.Label8.Text = "Secuencias del Mes"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label22
        '
        Me.Label22.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(32, 254)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(102, 16)
        Me.Label22.TabIndex = 38
        Me.Label22.Text = "Fecha Corte del"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dtpCorteInicial
        '
        Me.dtpCorteInicial.CustomFormat = "dd/MM/yyyy"
        Me.dtpCorteInicial.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpCorteInicial.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpCorteInicial.Location = New System.Drawing.Point(144, 253)
        Me.dtpCorteInicial.Name = "dtpCorteInicial"
        Me.dtpCorteInicial.Size = New System.Drawing.Size(104, 20)
        Me.dtpCorteInicial.TabIndex = 38
        '
        'dtpCorteFinal
        '
        Me.dtpCorteFinal.CustomFormat = "dd/MM/yyyy"
        Me.dtpCorteFinal.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpCorteFinal.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpCorteFinal.Location = New System.Drawing.Point(144, 282)
        Me.dtpCorteFinal.Name = "dtpCorteFinal"
        Me.dtpCorteFinal.Size = New System.Drawing.Size(104, 20)
        Me.dtpCorteFinal.TabIndex = 39
        '
        'Label21
        '
        Me.Label21.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(38, 282)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(96, 16)
        Me.Label21.TabIndex = 39
        Me.Label21.Text = "al"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCerrado
        '
        Me.txtCerrado.Enabled = False
        Me.txtCerrado.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCerrado.Location = New System.Drawing.Point(141, 311)
        Me.txtCerrado.Name = "txtCerrado"
        Me.txtCerrado.Size = New System.Drawing.Size(104, 20)
        Me.txtCerrado.TabIndex = 28
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(38, 311)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(96, 16)
        Me.Label1.TabIndex = 34
        Me.Label1.Text = "Estado"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Guardar
        '
        Me.Guardar.Image = CType(resources.GetObject("Guardar.Image"), System.Drawing.Image)
        Me.Guardar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Guardar.Location = New System.Drawing.Point(802, 344)
        Me.Guardar.Name = "Guardar"
        Me.Guardar.Size = New System.Drawing.Size(104, 32)
        Me.Guardar.TabIndex = 10
        Me.Guardar.Text = "        Guardar"
        '
        'Cancelar
        '
        Me.Cancelar.Image = CType(resources.GetObject("Cancelar.Image"), System.Drawing.Image)
        Me.Cancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Cancelar.Location = New System.Drawing.Point(914, 344)
        Me.Cancelar.Name = "Cancelar"
        Me.Cancelar.Size = New System.Drawing.Size(104, 32)
        Me.Cancelar.TabIndex = 10
        Me.Cancelar.Text = "       Cancelar"
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.cmbEjercicio)
        Me.Panel4.Controls.Add(Me.Label25)
        Me.Panel4.Controls.Add(Me.cmbTipoNomina)
        Me.Panel4.Controls.Add(Me.Label24)
        Me.Panel4.Controls.Add(Me.dgDatos)
        Me.Panel4.Location = New System.Drawing.Point(8, 48)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(1027, 384)
        Me.Panel4.TabIndex = 4
        '
        'cmbEjercicio
        '
        Me.cmbEjercicio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEjercicio.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbEjercicio.Location = New System.Drawing.Point(336, 12)
        Me.cmbEjercicio.Name = "cmbEjercicio"
        Me.cmbEjercicio.Size = New System.Drawing.Size(93, 22)
        Me.cmbEjercicio.TabIndex = 15
        '
        'Label25
        '
        Me.Label25.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(280, 16)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(56, 16)
        Me.Label25.TabIndex = 14
        Me.Label25.Text = "Ejercicio"
        '
        'cmbTipoNomina
        '
        Me.cmbTipoNomina.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoNomina.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbTipoNomina.Location = New System.Drawing.Point(108, 12)
        Me.cmbTipoNomina.Name = "cmbTipoNomina"
        Me.cmbTipoNomina.Size = New System.Drawing.Size(148, 22)
        Me.cmbTipoNomina.TabIndex = 13
        '
        'Label24
        '
        Me.Label24.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(11, 16)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(97, 16)
        Me.Label24.TabIndex = 12
        Me.Label24.Text = "Tipo de Nomina"
        '
        'Panel5
        '
        Me.Panel5.BackgroundImage = CType(resources.GetObject("Panel5.BackgroundImage"), System.Drawing.Image)
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Controls.Add(Me.Label4)
        Me.Panel5.Location = New System.Drawing.Point(8, 8)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(1024, 32)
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
        Me.Label4.Size = New System.Drawing.Size(1022, 30)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "CATALOGO DE PERIODOS"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 492)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(1038, 24)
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
        Me.sbpMensaje.Width = 919
        '
        'NC470010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(1038, 516)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel4)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NC470010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NC470010"
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.nDSecMes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nDSecuencia, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nDDiasPeriodo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel4.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
