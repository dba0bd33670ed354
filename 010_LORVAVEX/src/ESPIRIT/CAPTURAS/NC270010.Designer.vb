Namespace ESPIRIT.CAPTURAS
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NC270010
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

    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtAjusteNeto As System.Windows.Forms.TextBox
    Friend WithEvents cmbValesEfectivo As System.Windows.Forms.ComboBox
    Friend WithEvents cmbDescuentaComendor As System.Windows.Forms.ComboBox
    Friend WithEvents cmbN2PNS As System.Windows.Forms.ComboBox
    Friend WithEvents txtPagoVales As System.Windows.Forms.TextBox
    Friend WithEvents txtValesFiniquito As System.Windows.Forms.TextBox
    Friend WithEvents txtValesConfianza As System.Windows.Forms.TextBox
    Friend WithEvents txtPValesConfianza As System.Windows.Forms.TextBox
    Friend WithEvents txtValesSindicalizado As System.Windows.Forms.TextBox
    Friend WithEvents txtPValesSindicalizado As System.Windows.Forms.TextBox
    Friend WithEvents txtPremioPuntualidad As System.Windows.Forms.TextBox
    Friend WithEvents txtPrimaDominical As System.Windows.Forms.TextBox
    Friend WithEvents txtPCuotaSindical As System.Windows.Forms.TextBox
    Friend WithEvents txtCuotaSindical As System.Windows.Forms.TextBox
    Friend WithEvents txtPFondoSindicalizado As System.Windows.Forms.TextBox
    Friend WithEvents txtPFondoConfianza As System.Windows.Forms.TextBox
    Friend WithEvents cmbFondoFiniquito As System.Windows.Forms.ComboBox
    Friend WithEvents txtPagoFondo As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents txtFaltasPremio As System.Windows.Forms.TextBox
    Friend WithEvents txtPremioAsistencia As System.Windows.Forms.TextBox
    Friend WithEvents txtTipoFaltasAno As System.Windows.Forms.TextBox
    Friend WithEvents txtDiasAcumISPT As System.Windows.Forms.TextBox
    Friend WithEvents cmbAjusteAnual As System.Windows.Forms.ComboBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents cmbExentoFestivo As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAjusteMensual As System.Windows.Forms.ComboBox
    Friend WithEvents cmbCasFinmes As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAjusteISPTAguin As System.Windows.Forms.ComboBox
    Friend WithEvents txtRecorrerFaltas1 As System.Windows.Forms.TextBox
    Friend WithEvents cmbIncapacAguin As System.Windows.Forms.ComboBox
    Friend WithEvents cmbDesglosarIMSS As System.Windows.Forms.ComboBox
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents txtRecorrerFaltas2 As System.Windows.Forms.TextBox
    Friend WithEvents txtRecorrerFaltas3 As System.Windows.Forms.TextBox
    Friend WithEvents txtRecorrerFaltas4 As System.Windows.Forms.TextBox
    Friend WithEvents cmbPagoPrimaVac As System.Windows.Forms.ComboBox
    Friend WithEvents cmbVacCheque As System.Windows.Forms.ComboBox
    Friend WithEvents cmbDesc7Sind As System.Windows.Forms.ComboBox
    Friend WithEvents cmbDesc7Conf As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPagoConfianza As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPagoVac As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPagoBajas As System.Windows.Forms.ComboBox
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents cmbPromComisiones As System.Windows.Forms.ComboBox
    Friend WithEvents cmbImpRenuncia As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPagoReingresos As System.Windows.Forms.ComboBox
    Friend WithEvents cmbRetIMSSMinimos As System.Windows.Forms.ComboBox
    Friend WithEvents cmbImpCartafondo As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPagoVcacPeriodo As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAguinaldoAnual As System.Windows.Forms.ComboBox
    Friend WithEvents cmbBisiesto As System.Windows.Forms.ComboBox
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnGrabar As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(NC270010))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.txtPValesSindicalizado = New System.Windows.Forms.TextBox()
        Me.txtValesSindicalizado = New System.Windows.Forms.TextBox()
        Me.txtPValesConfianza = New System.Windows.Forms.TextBox()
        Me.txtValesConfianza = New System.Windows.Forms.TextBox()
        Me.txtValesFiniquito = New System.Windows.Forms.TextBox()
        Me.txtPagoVales = New System.Windows.Forms.TextBox()
        Me.cmbN2PNS = New System.Windows.Forms.ComboBox()
        Me.cmbDescuentaComendor = New System.Windows.Forms.ComboBox()
        Me.cmbValesEfectivo = New System.Windows.Forms.ComboBox()
        Me.txtAjusteNeto = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.txtFaltasPremio = New System.Windows.Forms.TextBox()
        Me.txtPremioAsistencia = New System.Windows.Forms.TextBox()
        Me.txtPremioPuntualidad = New System.Windows.Forms.TextBox()
        Me.txtPrimaDominical = New System.Windows.Forms.TextBox()
        Me.txtPCuotaSindical = New System.Windows.Forms.TextBox()
        Me.txtCuotaSindical = New System.Windows.Forms.TextBox()
        Me.txtPFondoSindicalizado = New System.Windows.Forms.TextBox()
        Me.txtPFondoConfianza = New System.Windows.Forms.TextBox()
        Me.cmbFondoFiniquito = New System.Windows.Forms.ComboBox()
        Me.txtPagoFondo = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.cmbDesglosarIMSS = New System.Windows.Forms.ComboBox()
        Me.cmbIncapacAguin = New System.Windows.Forms.ComboBox()
        Me.cmbAjusteISPTAguin = New System.Windows.Forms.ComboBox()
        Me.cmbCasFinmes = New System.Windows.Forms.ComboBox()
        Me.cmbAjusteMensual = New System.Windows.Forms.ComboBox()
        Me.cmbExentoFestivo = New System.Windows.Forms.ComboBox()
        Me.txtRecorrerFaltas1 = New System.Windows.Forms.TextBox()
        Me.txtTipoFaltasAno = New System.Windows.Forms.TextBox()
        Me.txtDiasAcumISPT = New System.Windows.Forms.TextBox()
        Me.cmbAjusteAnual = New System.Windows.Forms.ComboBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.cmbPagoBajas = New System.Windows.Forms.ComboBox()
        Me.cmbPagoVac = New System.Windows.Forms.ComboBox()
        Me.cmbPagoConfianza = New System.Windows.Forms.ComboBox()
        Me.txtRecorrerFaltas4 = New System.Windows.Forms.TextBox()
        Me.txtRecorrerFaltas3 = New System.Windows.Forms.TextBox()
        Me.txtRecorrerFaltas2 = New System.Windows.Forms.TextBox()
        Me.cmbPagoPrimaVac = New System.Windows.Forms.ComboBox()
        Me.cmbVacCheque = New System.Windows.Forms.ComboBox()
        Me.cmbDesc7Sind = New System.Windows.Forms.ComboBox()
        Me.cmbDesc7Conf = New System.Windows.Forms.ComboBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.cmbPagoVcacPeriodo = New System.Windows.Forms.ComboBox()
        Me.cmbAguinaldoAnual = New System.Windows.Forms.ComboBox()
        Me.cmbBisiesto = New System.Windows.Forms.ComboBox()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.cmbPromComisiones = New System.Windows.Forms.ComboBox()
        Me.cmbImpRenuncia = New System.Windows.Forms.ComboBox()
        Me.cmbPagoReingresos = New System.Windows.Forms.ComboBox()
        Me.cmbRetIMSSMinimos = New System.Windows.Forms.ComboBox()
        Me.cmbImpCartafondo = New System.Windows.Forms.ComboBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnGrabar = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl1.Location = New System.Drawing.Point(8, 48)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(640, 280)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TabPage1.Controls.Add(Me.txtPValesSindicalizado)
        Me.TabPage1.Controls.Add(Me.txtValesSindicalizado)
        Me.TabPage1.Controls.Add(Me.txtPValesConfianza)
        Me.TabPage1.Controls.Add(Me.txtValesConfianza)
        Me.TabPage1.Controls.Add(Me.txtValesFiniquito)
        Me.TabPage1.Controls.Add(Me.txtPagoVales)
        Me.TabPage1.Controls.Add(Me.cmbN2PNS)
        Me.TabPage1.Controls.Add(Me.cmbDescuentaComendor)
        Me.TabPage1.Controls.Add(Me.cmbValesEfectivo)
        Me.TabPage1.Controls.Add(Me.txtAjusteNeto)
        Me.TabPage1.Controls.Add(Me.Label10)
        Me.TabPage1.Controls.Add(Me.Label9)
        Me.TabPage1.Controls.Add(Me.Label8)
        Me.TabPage1.Controls.Add(Me.Label7)
        Me.TabPage1.Controls.Add(Me.Label6)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(632, 252)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "     P1     "
        '
        'txtPValesSindicalizado
        '
        Me.txtPValesSindicalizado.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.txtPValesSindicalizado.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPValesSindicalizado.Location = New System.Drawing.Point(464, 112)
        Me.txtPValesSindicalizado.MaxLength = 8
        Me.txtPValesSindicalizado.Name = "txtPValesSindicalizado"
        Me.txtPValesSindicalizado.Size = New System.Drawing.Size(64, 21)
        Me.txtPValesSindicalizado.TabIndex = 8
        Me.txtPValesSindicalizado.Text = ""
        '
        'txtValesSindicalizado
        '
        Me.txtValesSindicalizado.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.txtValesSindicalizado.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtValesSindicalizado.Location = New System.Drawing.Point(464, 72)
        Me.txtValesSindicalizado.MaxLength = 8
        Me.txtValesSindicalizado.Name = "txtValesSindicalizado"
        Me.txtValesSindicalizado.Size = New System.Drawing.Size(64, 21)
        Me.txtValesSindicalizado.TabIndex = 7
        Me.txtValesSindicalizado.Text = ""
        '
        'txtPValesConfianza
        '
        Me.txtPValesConfianza.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.txtPValesConfianza.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPValesConfianza.Location = New System.Drawing.Point(464, 32)
        Me.txtPValesConfianza.MaxLength = 8
        Me.txtPValesConfianza.Name = "txtPValesConfianza"
        Me.txtPValesConfianza.Size = New System.Drawing.Size(64, 21)
        Me.txtPValesConfianza.TabIndex = 6
        Me.txtPValesConfianza.Text = ""
        '
        'txtValesConfianza
        '
        Me.txtValesConfianza.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.txtValesConfianza.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtValesConfianza.Location = New System.Drawing.Point(184, 192)
        Me.txtValesConfianza.MaxLength = 8
        Me.txtValesConfianza.Name = "txtValesConfianza"
        Me.txtValesConfianza.Size = New System.Drawing.Size(64, 21)
        Me.txtValesConfianza.TabIndex = 5
        Me.txtValesConfianza.Text = ""
        '
        'txtValesFiniquito
        '
        Me.txtValesFiniquito.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.txtValesFiniquito.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtValesFiniquito.Location = New System.Drawing.Point(184, 152)
        Me.txtValesFiniquito.MaxLength = 2
        Me.txtValesFiniquito.Name = "txtValesFiniquito"
        Me.txtValesFiniquito.Size = New System.Drawing.Size(64, 21)
        Me.txtValesFiniquito.TabIndex = 4
        Me.txtValesFiniquito.Text = ""
        '
        'txtPagoVales
        '
        Me.txtPagoVales.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.txtPagoVales.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPagoVales.Location = New System.Drawing.Point(184, 72)
        Me.txtPagoVales.MaxLength = 2
        Me.txtPagoVales.Name = "txtPagoVales"
        Me.txtPagoVales.Size = New System.Drawing.Size(64, 21)
        Me.txtPagoVales.TabIndex = 2
        Me.txtPagoVales.Text = ""
        '
        'cmbN2PNS
        '
        Me.cmbN2PNS.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.cmbN2PNS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbN2PNS.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbN2PNS.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbN2PNS.Location = New System.Drawing.Point(464, 192)
        Me.cmbN2PNS.Name = "cmbN2PNS"
        Me.cmbN2PNS.Size = New System.Drawing.Size(64, 23)
        Me.cmbN2PNS.TabIndex = 10
        '
        'cmbDescuentaComendor
        '
        Me.cmbDescuentaComendor.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.cmbDescuentaComendor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDescuentaComendor.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbDescuentaComendor.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbDescuentaComendor.Location = New System.Drawing.Point(464, 152)
        Me.cmbDescuentaComendor.Name = "cmbDescuentaComendor"
        Me.cmbDescuentaComendor.Size = New System.Drawing.Size(64, 23)
        Me.cmbDescuentaComendor.TabIndex = 9
        '
        'cmbValesEfectivo
        '
        Me.cmbValesEfectivo.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.cmbValesEfectivo.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.cmbValesEfectivo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbValesEfectivo.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbValesEfectivo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmbValesEfectivo.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbValesEfectivo.Location = New System.Drawing.Point(184, 112)
        Me.cmbValesEfectivo.Name = "cmbValesEfectivo"
        Me.cmbValesEfectivo.Size = New System.Drawing.Size(64, 23)
        Me.cmbValesEfectivo.TabIndex = 3
        '
        'txtAjusteNeto
        '
        Me.txtAjusteNeto.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.txtAjusteNeto.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAjusteNeto.Location = New System.Drawing.Point(184, 32)
        Me.txtAjusteNeto.MaxLength = 8
        Me.txtAjusteNeto.Name = "txtAjusteNeto"
        Me.txtAjusteNeto.Size = New System.Drawing.Size(64, 21)
        Me.txtAjusteNeto.TabIndex = 1
        Me.txtAjusteNeto.Text = ""
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(312, 192)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(50, 17)
        Me.Label10.TabIndex = 9
        Me.Label10.Text = "N2PNS:"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(312, 152)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(136, 17)
        Me.Label9.TabIndex = 8
        Me.Label9.Text = "Descuenta Comendor:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(312, 112)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(132, 17)
        Me.Label8.TabIndex = 7
        Me.Label8.Text = "PVales Sindicalizado:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(312, 72)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(123, 17)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "Vales Sindicalizado:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(312, 32)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(112, 17)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "PVales Confianza:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(80, 192)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(103, 17)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Vales Confianza:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(80, 152)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(97, 17)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Vales Finiquito:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(80, 112)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(92, 17)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Vales Efectivo:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(80, 72)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(75, 17)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Pago Vales:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(80, 32)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(77, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Ajuste Neto:"
        '
        'TabPage2
        '
        Me.TabPage2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TabPage2.Controls.Add(Me.txtFaltasPremio)
        Me.TabPage2.Controls.Add(Me.txtPremioAsistencia)
        Me.TabPage2.Controls.Add(Me.txtPremioPuntualidad)
        Me.TabPage2.Controls.Add(Me.txtPrimaDominical)
        Me.TabPage2.Controls.Add(Me.txtPCuotaSindical)
        Me.TabPage2.Controls.Add(Me.txtCuotaSindical)
        Me.TabPage2.Controls.Add(Me.txtPFondoSindicalizado)
        Me.TabPage2.Controls.Add(Me.txtPFondoConfianza)
        Me.TabPage2.Controls.Add(Me.cmbFondoFiniquito)
        Me.TabPage2.Controls.Add(Me.txtPagoFondo)
        Me.TabPage2.Controls.Add(Me.Label11)
        Me.TabPage2.Controls.Add(Me.Label12)
        Me.TabPage2.Controls.Add(Me.Label13)
        Me.TabPage2.Controls.Add(Me.Label14)
        Me.TabPage2.Controls.Add(Me.Label15)
        Me.TabPage2.Controls.Add(Me.Label16)
        Me.TabPage2.Controls.Add(Me.Label17)
        Me.TabPage2.Controls.Add(Me.Label18)
        Me.TabPage2.Controls.Add(Me.Label19)
        Me.TabPage2.Controls.Add(Me.Label20)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(632, 252)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "     P2     "
        '
        'txtFaltasPremio
        '
        Me.txtFaltasPremio.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.txtFaltasPremio.Location = New System.Drawing.Point(448, 192)
        Me.txtFaltasPremio.MaxLength = 2
        Me.txtFaltasPremio.Name = "txtFaltasPremio"
        Me.txtFaltasPremio.Size = New System.Drawing.Size(64, 21)
        Me.txtFaltasPremio.TabIndex = 20
        Me.txtFaltasPremio.Text = ""
        '
        'txtPremioAsistencia
        '
        Me.txtPremioAsistencia.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.txtPremioAsistencia.Location = New System.Drawing.Point(448, 152)
        Me.txtPremioAsistencia.MaxLength = 8
        Me.txtPremioAsistencia.Name = "txtPremioAsistencia"
        Me.txtPremioAsistencia.Size = New System.Drawing.Size(64, 21)
        Me.txtPremioAsistencia.TabIndex = 19
        Me.txtPremioAsistencia.Text = ""
        '
        'txtPremioPuntualidad
        '
        Me.txtPremioPuntualidad.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.txtPremioPuntualidad.Location = New System.Drawing.Point(448, 112)
        Me.txtPremioPuntualidad.MaxLength = 8
        Me.txtPremioPuntualidad.Name = "txtPremioPuntualidad"
        Me.txtPremioPuntualidad.Size = New System.Drawing.Size(64, 21)
        Me.txtPremioPuntualidad.TabIndex = 18
        Me.txtPremioPuntualidad.Text = ""
        '
        'txtPrimaDominical
        '
        Me.txtPrimaDominical.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.txtPrimaDominical.Location = New System.Drawing.Point(448, 72)
        Me.txtPrimaDominical.MaxLength = 8
        Me.txtPrimaDominical.Name = "txtPrimaDominical"
        Me.txtPrimaDominical.Size = New System.Drawing.Size(64, 21)
        Me.txtPrimaDominical.TabIndex = 17
        Me.txtPrimaDominical.Text = ""
        '
        'txtPCuotaSindical
        '
        Me.txtPCuotaSindical.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.txtPCuotaSindical.Location = New System.Drawing.Point(448, 32)
        Me.txtPCuotaSindical.MaxLength = 8
        Me.txtPCuotaSindical.Name = "txtPCuotaSindical"
        Me.txtPCuotaSindical.Size = New System.Drawing.Size(64, 21)
        Me.txtPCuotaSindical.TabIndex = 16
        Me.txtPCuotaSindical.Text = ""
        '
        'txtCuotaSindical
        '
        Me.txtCuotaSindical.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.txtCuotaSindical.Location = New System.Drawing.Point(216, 192)
        Me.txtCuotaSindical.MaxLength = 8
        Me.txtCuotaSindical.Name = "txtCuotaSindical"
        Me.txtCuotaSindical.Size = New System.Drawing.Size(64, 21)
        Me.txtCuotaSindical.TabIndex = 15
        Me.txtCuotaSindical.Text = ""
        '
        'txtPFondoSindicalizado
        '
        Me.txtPFondoSindicalizado.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.txtPFondoSindicalizado.Location = New System.Drawing.Point(216, 112)
        Me.txtPFondoSindicalizado.MaxLength = 8
        Me.txtPFondoSindicalizado.Name = "txtPFondoSindicalizado"
        Me.txtPFondoSindicalizado.Size = New System.Drawing.Size(64, 21)
        Me.txtPFondoSindicalizado.TabIndex = 13
        Me.txtPFondoSindicalizado.Text = ""
        '
        'txtPFondoConfianza
        '
        Me.txtPFondoConfianza.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.txtPFondoConfianza.Location = New System.Drawing.Point(216, 72)
        Me.txtPFondoConfianza.MaxLength = 8
        Me.txtPFondoConfianza.Name = "txtPFondoConfianza"
        Me.txtPFondoConfianza.Size = New System.Drawing.Size(64, 21)
        Me.txtPFondoConfianza.TabIndex = 12
        Me.txtPFondoConfianza.Text = ""
        '
        'cmbFondoFiniquito
        '
        Me.cmbFondoFiniquito.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.cmbFondoFiniquito.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFondoFiniquito.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbFondoFiniquito.Location = New System.Drawing.Point(216, 152)
        Me.cmbFondoFiniquito.Name = "cmbFondoFiniquito"
        Me.cmbFondoFiniquito.Size = New System.Drawing.Size(64, 23)
        Me.cmbFondoFiniquito.TabIndex = 14
        '
        'txtPagoFondo
        '
        Me.txtPagoFondo.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.txtPagoFondo.Location = New System.Drawing.Point(216, 32)
        Me.txtPagoFondo.MaxLength = 2
        Me.txtPagoFondo.Name = "txtPagoFondo"
        Me.txtPagoFondo.Size = New System.Drawing.Size(64, 21)
        Me.txtPagoFondo.TabIndex = 11
        Me.txtPagoFondo.Text = ""
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(315, 196)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(90, 17)
        Me.Label11.TabIndex = 29
        Me.Label11.Text = "Faltas Premio:"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(315, 156)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(116, 17)
        Me.Label12.TabIndex = 28
        Me.Label12.Text = "Premio Asistencia:"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(315, 116)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(125, 17)
        Me.Label13.TabIndex = 27
        Me.Label13.Text = "Premio Puntualidad:"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(315, 76)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(105, 17)
        Me.Label14.TabIndex = 26
        Me.Label14.Text = "Prima Dominical:"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(315, 36)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(103, 17)
        Me.Label15.TabIndex = 25
        Me.Label15.Text = "PCuota Sindical:"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(83, 196)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(94, 17)
        Me.Label16.TabIndex = 24
        Me.Label16.Text = "Cuota Sindical:"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(83, 156)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(102, 17)
        Me.Label17.TabIndex = 23
        Me.Label17.Text = "Fondo Finiquito:"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(83, 116)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(137, 17)
        Me.Label18.TabIndex = 22
        Me.Label18.Text = "PFondo Sindicalizado:"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(83, 76)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(117, 17)
        Me.Label19.TabIndex = 21
        Me.Label19.Text = "PFondo Confianza:"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(83, 36)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(80, 17)
        Me.Label20.TabIndex = 20
        Me.Label20.Text = "Pago Fondo:"
        '
        'TabPage3
        '
        Me.TabPage3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TabPage3.Controls.Add(Me.cmbDesglosarIMSS)
        Me.TabPage3.Controls.Add(Me.cmbIncapacAguin)
        Me.TabPage3.Controls.Add(Me.cmbAjusteISPTAguin)
        Me.TabPage3.Controls.Add(Me.cmbCasFinmes)
        Me.TabPage3.Controls.Add(Me.cmbAjusteMensual)
        Me.TabPage3.Controls.Add(Me.cmbExentoFestivo)
        Me.TabPage3.Controls.Add(Me.txtRecorrerFaltas1)
        Me.TabPage3.Controls.Add(Me.txtTipoFaltasAno)
        Me.TabPage3.Controls.Add(Me.txtDiasAcumISPT)
        Me.TabPage3.Controls.Add(Me.cmbAjusteAnual)
        Me.TabPage3.Controls.Add(Me.Label21)
        Me.TabPage3.Controls.Add(Me.Label22)
        Me.TabPage3.Controls.Add(Me.Label23)
        Me.TabPage3.Controls.Add(Me.Label24)
        Me.TabPage3.Controls.Add(Me.Label25)
        Me.TabPage3.Controls.Add(Me.Label26)
        Me.TabPage3.Controls.Add(Me.Label27)
        Me.TabPage3.Controls.Add(Me.Label28)
        Me.TabPage3.Controls.Add(Me.Label29)
        Me.TabPage3.Controls.Add(Me.Label30)
        Me.TabPage3.Location = New System.Drawing.Point(4, 24)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(632, 252)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "     P3     "
        '
        'cmbDesglosarIMSS
        '
        Me.cmbDesglosarIMSS.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.cmbDesglosarIMSS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDesglosarIMSS.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbDesglosarIMSS.Location = New System.Drawing.Point(432, 152)
        Me.cmbDesglosarIMSS.Name = "cmbDesglosarIMSS"
        Me.cmbDesglosarIMSS.Size = New System.Drawing.Size(64, 23)
        Me.cmbDesglosarIMSS.TabIndex = 29
        '
        'cmbIncapacAguin
        '
        Me.cmbIncapacAguin.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.cmbIncapacAguin.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbIncapacAguin.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbIncapacAguin.Location = New System.Drawing.Point(432, 112)
        Me.cmbIncapacAguin.Name = "cmbIncapacAguin"
        Me.cmbIncapacAguin.Size = New System.Drawing.Size(64, 23)
        Me.cmbIncapacAguin.TabIndex = 28
        '
        'cmbAjusteISPTAguin
        '
        Me.cmbAjusteISPTAguin.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.cmbAjusteISPTAguin.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAjusteISPTAguin.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbAjusteISPTAguin.Location = New System.Drawing.Point(216, 192)
        Me.cmbAjusteISPTAguin.Name = "cmbAjusteISPTAguin"
        Me.cmbAjusteISPTAguin.Size = New System.Drawing.Size(64, 23)
        Me.cmbAjusteISPTAguin.TabIndex = 25
        '
        'cmbCasFinmes
        '
        Me.cmbCasFinmes.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.cmbCasFinmes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCasFinmes.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbCasFinmes.Location = New System.Drawing.Point(216, 112)
        Me.cmbCasFinmes.Name = "cmbCasFinmes"
        Me.cmbCasFinmes.Size = New System.Drawing.Size(64, 23)
        Me.cmbCasFinmes.TabIndex = 23
        '
        'cmbAjusteMensual
        '
        Me.cmbAjusteMensual.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.cmbAjusteMensual.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAjusteMensual.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbAjusteMensual.Location = New System.Drawing.Point(216, 72)
        Me.cmbAjusteMensual.Name = "cmbAjusteMensual"
        Me.cmbAjusteMensual.Size = New System.Drawing.Size(64, 23)
        Me.cmbAjusteMensual.TabIndex = 22
        '
        'cmbExentoFestivo
        '
        Me.cmbExentoFestivo.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.cmbExentoFestivo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbExentoFestivo.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbExentoFestivo.Location = New System.Drawing.Point(216, 32)
        Me.cmbExentoFestivo.Name = "cmbExentoFestivo"
        Me.cmbExentoFestivo.Size = New System.Drawing.Size(64, 23)
        Me.cmbExentoFestivo.TabIndex = 21
        '
        'txtRecorrerFaltas1
        '
        Me.txtRecorrerFaltas1.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.txtRecorrerFaltas1.Location = New System.Drawing.Point(432, 192)
        Me.txtRecorrerFaltas1.MaxLength = 2
        Me.txtRecorrerFaltas1.Name = "txtRecorrerFaltas1"
        Me.txtRecorrerFaltas1.Size = New System.Drawing.Size(64, 21)
        Me.txtRecorrerFaltas1.TabIndex = 30
        Me.txtRecorrerFaltas1.Text = ""
        '
        'txtTipoFaltasAno
        '
        Me.txtTipoFaltasAno.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.txtTipoFaltasAno.Location = New System.Drawing.Point(432, 72)
        Me.txtTipoFaltasAno.MaxLength = 4
        Me.txtTipoFaltasAno.Name = "txtTipoFaltasAno"
        Me.txtTipoFaltasAno.Size = New System.Drawing.Size(64, 21)
        Me.txtTipoFaltasAno.TabIndex = 27
        Me.txtTipoFaltasAno.Text = ""
        '
        'txtDiasAcumISPT
        '
        Me.txtDiasAcumISPT.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.txtDiasAcumISPT.Location = New System.Drawing.Point(432, 32)
        Me.txtDiasAcumISPT.MaxLength = 4
        Me.txtDiasAcumISPT.Name = "txtDiasAcumISPT"
        Me.txtDiasAcumISPT.Size = New System.Drawing.Size(64, 21)
        Me.txtDiasAcumISPT.TabIndex = 26
        Me.txtDiasAcumISPT.Text = ""
        '
        'cmbAjusteAnual
        '
        Me.cmbAjusteAnual.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.cmbAjusteAnual.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAjusteAnual.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbAjusteAnual.Location = New System.Drawing.Point(216, 152)
        Me.cmbAjusteAnual.Name = "cmbAjusteAnual"
        Me.cmbAjusteAnual.Size = New System.Drawing.Size(64, 23)
        Me.cmbAjusteAnual.TabIndex = 24
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(312, 200)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(106, 17)
        Me.Label21.TabIndex = 51
        Me.Label21.Text = "Recorrer Faltas1:"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(312, 160)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(102, 17)
        Me.Label22.TabIndex = 50
        Me.Label22.Text = "Desglosar IMSS:"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(312, 120)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(86, 17)
        Me.Label23.TabIndex = 49
        Me.Label23.Text = "Icapac Aguin:"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(312, 80)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(101, 17)
        Me.Label24.TabIndex = 48
        Me.Label24.Text = "Tipo Faltas Año:"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(312, 40)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(103, 17)
        Me.Label25.TabIndex = 47
        Me.Label25.Text = "Dias Acum ISPT:"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(80, 200)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(116, 17)
        Me.Label26.TabIndex = 46
        Me.Label26.Text = "Ajuste ISPT Aguin:"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.Location = New System.Drawing.Point(80, 160)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(84, 17)
        Me.Label27.TabIndex = 45
        Me.Label27.Text = "Ajuste Anual:"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.Location = New System.Drawing.Point(80, 120)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(78, 17)
        Me.Label28.TabIndex = 44
        Me.Label28.Text = "Cas Finmes:"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label29.Location = New System.Drawing.Point(80, 80)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(99, 17)
        Me.Label29.TabIndex = 43
        Me.Label29.Text = "Ajuste Mensual:"
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label30.Location = New System.Drawing.Point(80, 40)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(97, 17)
        Me.Label30.TabIndex = 42
        Me.Label30.Text = "Exento Festivo:"
        '
        'TabPage4
        '
        Me.TabPage4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TabPage4.Controls.Add(Me.cmbPagoBajas)
        Me.TabPage4.Controls.Add(Me.cmbPagoVac)
        Me.TabPage4.Controls.Add(Me.cmbPagoConfianza)
        Me.TabPage4.Controls.Add(Me.txtRecorrerFaltas4)
        Me.TabPage4.Controls.Add(Me.txtRecorrerFaltas3)
        Me.TabPage4.Controls.Add(Me.txtRecorrerFaltas2)
        Me.TabPage4.Controls.Add(Me.cmbPagoPrimaVac)
        Me.TabPage4.Controls.Add(Me.cmbVacCheque)
        Me.TabPage4.Controls.Add(Me.cmbDesc7Sind)
        Me.TabPage4.Controls.Add(Me.cmbDesc7Conf)
        Me.TabPage4.Controls.Add(Me.Label31)
        Me.TabPage4.Controls.Add(Me.Label32)
        Me.TabPage4.Controls.Add(Me.Label33)
        Me.TabPage4.Controls.Add(Me.Label34)
        Me.TabPage4.Controls.Add(Me.Label35)
        Me.TabPage4.Controls.Add(Me.Label36)
        Me.TabPage4.Controls.Add(Me.Label37)
        Me.TabPage4.Controls.Add(Me.Label38)
        Me.TabPage4.Controls.Add(Me.Label39)
        Me.TabPage4.Controls.Add(Me.Label40)
        Me.TabPage4.Location = New System.Drawing.Point(4, 24)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(632, 252)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "     P4     "
        '
        'cmbPagoBajas
        '
        Me.cmbPagoBajas.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.cmbPagoBajas.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPagoBajas.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbPagoBajas.Location = New System.Drawing.Point(440, 192)
        Me.cmbPagoBajas.Name = "cmbPagoBajas"
        Me.cmbPagoBajas.Size = New System.Drawing.Size(64, 23)
        Me.cmbPagoBajas.TabIndex = 40
        '
        'cmbPagoVac
        '
        Me.cmbPagoVac.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.cmbPagoVac.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPagoVac.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbPagoVac.Location = New System.Drawing.Point(440, 72)
        Me.cmbPagoVac.Name = "cmbPagoVac"
        Me.cmbPagoVac.Size = New System.Drawing.Size(64, 23)
        Me.cmbPagoVac.TabIndex = 37
        '
        'cmbPagoConfianza
        '
        Me.cmbPagoConfianza.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.cmbPagoConfianza.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPagoConfianza.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbPagoConfianza.Location = New System.Drawing.Point(440, 32)
        Me.cmbPagoConfianza.Name = "cmbPagoConfianza"
        Me.cmbPagoConfianza.Size = New System.Drawing.Size(64, 23)
        Me.cmbPagoConfianza.TabIndex = 36
        '
        'txtRecorrerFaltas4
        '
        Me.txtRecorrerFaltas4.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.txtRecorrerFaltas4.Location = New System.Drawing.Point(216, 112)
        Me.txtRecorrerFaltas4.MaxLength = 2
        Me.txtRecorrerFaltas4.Name = "txtRecorrerFaltas4"
        Me.txtRecorrerFaltas4.Size = New System.Drawing.Size(64, 21)
        Me.txtRecorrerFaltas4.TabIndex = 33
        Me.txtRecorrerFaltas4.Text = ""
        '
        'txtRecorrerFaltas3
        '
        Me.txtRecorrerFaltas3.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.txtRecorrerFaltas3.Location = New System.Drawing.Point(216, 72)
        Me.txtRecorrerFaltas3.MaxLength = 2
        Me.txtRecorrerFaltas3.Name = "txtRecorrerFaltas3"
        Me.txtRecorrerFaltas3.Size = New System.Drawing.Size(64, 21)
        Me.txtRecorrerFaltas3.TabIndex = 32
        Me.txtRecorrerFaltas3.Text = ""
        '
        'txtRecorrerFaltas2
        '
        Me.txtRecorrerFaltas2.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.txtRecorrerFaltas2.Location = New System.Drawing.Point(216, 32)
        Me.txtRecorrerFaltas2.MaxLength = 2
        Me.txtRecorrerFaltas2.Name = "txtRecorrerFaltas2"
        Me.txtRecorrerFaltas2.Size = New System.Drawing.Size(64, 21)
        Me.txtRecorrerFaltas2.TabIndex = 31
        Me.txtRecorrerFaltas2.Text = ""
        '
        'cmbPagoPrimaVac
        '
        Me.cmbPagoPrimaVac.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.cmbPagoPrimaVac.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPagoPrimaVac.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbPagoPrimaVac.Location = New System.Drawing.Point(440, 152)
        Me.cmbPagoPrimaVac.Name = "cmbPagoPrimaVac"
        Me.cmbPagoPrimaVac.Size = New System.Drawing.Size(64, 23)
        Me.cmbPagoPrimaVac.TabIndex = 39
        '
        'cmbVacCheque
        '
        Me.cmbVacCheque.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.cmbVacCheque.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbVacCheque.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbVacCheque.Location = New System.Drawing.Point(440, 112)
        Me.cmbVacCheque.Name = "cmbVacCheque"
        Me.cmbVacCheque.Size = New System.Drawing.Size(64, 23)
        Me.cmbVacCheque.TabIndex = 38
        '
        'cmbDesc7Sind
        '
        Me.cmbDesc7Sind.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.cmbDesc7Sind.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDesc7Sind.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbDesc7Sind.Location = New System.Drawing.Point(216, 192)
        Me.cmbDesc7Sind.Name = "cmbDesc7Sind"
        Me.cmbDesc7Sind.Size = New System.Drawing.Size(64, 23)
        Me.cmbDesc7Sind.TabIndex = 35
        '
        'cmbDesc7Conf
        '
        Me.cmbDesc7Conf.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.cmbDesc7Conf.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDesc7Conf.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbDesc7Conf.Location = New System.Drawing.Point(216, 152)
        Me.cmbDesc7Conf.Name = "cmbDesc7Conf"
        Me.cmbDesc7Conf.Size = New System.Drawing.Size(64, 23)
        Me.cmbDesc7Conf.TabIndex = 34
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label31.Location = New System.Drawing.Point(312, 200)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(75, 17)
        Me.Label31.TabIndex = 77
        Me.Label31.Text = "Pago Bajas:"
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label32.Location = New System.Drawing.Point(312, 160)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(102, 17)
        Me.Label32.TabIndex = 76
        Me.Label32.Text = "Pago Prima Vac:"
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label33.Location = New System.Drawing.Point(312, 120)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(79, 17)
        Me.Label33.TabIndex = 75
        Me.Label33.Text = "Vac Cheque:"
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label34.Location = New System.Drawing.Point(312, 80)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(64, 17)
        Me.Label34.TabIndex = 74
        Me.Label34.Text = "Pago Vac:"
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label35.Location = New System.Drawing.Point(312, 40)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(101, 17)
        Me.Label35.TabIndex = 73
        Me.Label35.Text = "Pago Confianza:"
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label36.Location = New System.Drawing.Point(80, 200)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(79, 17)
        Me.Label36.TabIndex = 72
        Me.Label36.Text = "Desc 7 Sind:"
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label37.Location = New System.Drawing.Point(80, 160)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(80, 17)
        Me.Label37.TabIndex = 71
        Me.Label37.Text = "Desc 7 Conf:"
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label38.Location = New System.Drawing.Point(80, 120)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(106, 17)
        Me.Label38.TabIndex = 70
        Me.Label38.Text = "Recorrer Faltas4:"
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label39.Location = New System.Drawing.Point(80, 80)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(106, 17)
        Me.Label39.TabIndex = 69
        Me.Label39.Text = "Recorrer Faltas3:"
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label40.Location = New System.Drawing.Point(80, 40)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(106, 17)
        Me.Label40.TabIndex = 68
        Me.Label40.Text = "Recorrer Faltas2:"
        '
        'TabPage5
        '
        Me.TabPage5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TabPage5.Controls.Add(Me.cmbPagoVcacPeriodo)
        Me.TabPage5.Controls.Add(Me.cmbAguinaldoAnual)
        Me.TabPage5.Controls.Add(Me.cmbBisiesto)
        Me.TabPage5.Controls.Add(Me.Label48)
        Me.TabPage5.Controls.Add(Me.Label49)
        Me.TabPage5.Controls.Add(Me.Label50)
        Me.TabPage5.Controls.Add(Me.cmbPromComisiones)
        Me.TabPage5.Controls.Add(Me.cmbImpRenuncia)
        Me.TabPage5.Controls.Add(Me.cmbPagoReingresos)
        Me.TabPage5.Controls.Add(Me.cmbRetIMSSMinimos)
        Me.TabPage5.Controls.Add(Me.cmbImpCartafondo)
        Me.TabPage5.Controls.Add(Me.Label41)
        Me.TabPage5.Controls.Add(Me.Label42)
        Me.TabPage5.Controls.Add(Me.Label43)
        Me.TabPage5.Controls.Add(Me.Label44)
        Me.TabPage5.Controls.Add(Me.Label45)
        Me.TabPage5.Location = New System.Drawing.Point(4, 24)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(632, 252)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "     P5     "
        '
        'cmbPagoVcacPeriodo
        '
        Me.cmbPagoVcacPeriodo.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.cmbPagoVcacPeriodo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPagoVcacPeriodo.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbPagoVcacPeriodo.Location = New System.Drawing.Point(440, 72)
        Me.cmbPagoVcacPeriodo.Name = "cmbPagoVcacPeriodo"
        Me.cmbPagoVcacPeriodo.Size = New System.Drawing.Size(64, 23)
        Me.cmbPagoVcacPeriodo.TabIndex = 47
        '
        'cmbAguinaldoAnual
        '
        Me.cmbAguinaldoAnual.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.cmbAguinaldoAnual.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAguinaldoAnual.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbAguinaldoAnual.Location = New System.Drawing.Point(440, 32)
        Me.cmbAguinaldoAnual.Name = "cmbAguinaldoAnual"
        Me.cmbAguinaldoAnual.Size = New System.Drawing.Size(64, 23)
        Me.cmbAguinaldoAnual.TabIndex = 46
        '
        'cmbBisiesto
        '
        Me.cmbBisiesto.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.cmbBisiesto.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBisiesto.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbBisiesto.Location = New System.Drawing.Point(440, 112)
        Me.cmbBisiesto.Name = "cmbBisiesto"
        Me.cmbBisiesto.Size = New System.Drawing.Size(64, 23)
        Me.cmbBisiesto.TabIndex = 48
        '
        'Label48
        '
        Me.Label48.AutoSize = True
        Me.Label48.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label48.Location = New System.Drawing.Point(312, 120)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(57, 17)
        Me.Label48.TabIndex = 106
        Me.Label48.Text = "Bisiesto:"
        '
        'Label49
        '
        Me.Label49.AutoSize = True
        Me.Label49.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label49.Location = New System.Drawing.Point(312, 80)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(121, 17)
        Me.Label49.TabIndex = 105
        Me.Label49.Text = "Pago Vcac Periodo:"
        '
        'Label50
        '
        Me.Label50.AutoSize = True
        Me.Label50.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label50.Location = New System.Drawing.Point(312, 40)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(107, 17)
        Me.Label50.TabIndex = 104
        Me.Label50.Text = "Aguinaldo Anual:"
        '
        'cmbPromComisiones
        '
        Me.cmbPromComisiones.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.cmbPromComisiones.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPromComisiones.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbPromComisiones.Location = New System.Drawing.Point(216, 192)
        Me.cmbPromComisiones.Name = "cmbPromComisiones"
        Me.cmbPromComisiones.Size = New System.Drawing.Size(64, 23)
        Me.cmbPromComisiones.TabIndex = 45
        '
        'cmbImpRenuncia
        '
        Me.cmbImpRenuncia.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.cmbImpRenuncia.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbImpRenuncia.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbImpRenuncia.Location = New System.Drawing.Point(216, 72)
        Me.cmbImpRenuncia.Name = "cmbImpRenuncia"
        Me.cmbImpRenuncia.Size = New System.Drawing.Size(64, 23)
        Me.cmbImpRenuncia.TabIndex = 42
        '
        'cmbPagoReingresos
        '
        Me.cmbPagoReingresos.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.cmbPagoReingresos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPagoReingresos.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbPagoReingresos.Location = New System.Drawing.Point(216, 32)
        Me.cmbPagoReingresos.Name = "cmbPagoReingresos"
        Me.cmbPagoReingresos.Size = New System.Drawing.Size(64, 23)
        Me.cmbPagoReingresos.TabIndex = 41
        '
        'cmbRetIMSSMinimos
        '
        Me.cmbRetIMSSMinimos.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.cmbRetIMSSMinimos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRetIMSSMinimos.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbRetIMSSMinimos.Location = New System.Drawing.Point(216, 152)
        Me.cmbRetIMSSMinimos.Name = "cmbRetIMSSMinimos"
        Me.cmbRetIMSSMinimos.Size = New System.Drawing.Size(64, 23)
        Me.cmbRetIMSSMinimos.TabIndex = 44
        '
        'cmbImpCartafondo
        '
        Me.cmbImpCartafondo.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.cmbImpCartafondo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbImpCartafondo.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbImpCartafondo.Location = New System.Drawing.Point(216, 112)
        Me.cmbImpCartafondo.Name = "cmbImpCartafondo"
        Me.cmbImpCartafondo.Size = New System.Drawing.Size(64, 23)
        Me.cmbImpCartafondo.TabIndex = 43
        '
        'Label41
        '
        Me.Label41.AutoSize = True
        Me.Label41.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label41.Location = New System.Drawing.Point(88, 200)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(114, 17)
        Me.Label41.TabIndex = 98
        Me.Label41.Text = "Prom Comisiones:"
        '
        'Label42
        '
        Me.Label42.AutoSize = True
        Me.Label42.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label42.Location = New System.Drawing.Point(88, 160)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(116, 17)
        Me.Label42.TabIndex = 97
        Me.Label42.Text = "Ret IMSS Minimos:"
        '
        'Label43
        '
        Me.Label43.AutoSize = True
        Me.Label43.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label43.Location = New System.Drawing.Point(88, 120)
        Me.Label43.Name = "Label43"
        Me.Label43.TabIndex = 96
        Me.Label43.Text = "Imp Cartafondo:"
        '
        'Label44
        '
        Me.Label44.AutoSize = True
        Me.Label44.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label44.Location = New System.Drawing.Point(88, 80)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(90, 17)
        Me.Label44.TabIndex = 95
        Me.Label44.Text = "Imp Renuncia:"
        '
        'Label45
        '
        Me.Label45.AutoSize = True
        Me.Label45.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label45.Location = New System.Drawing.Point(88, 40)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(110, 17)
        Me.Label45.TabIndex = 94
        Me.Label45.Text = "Pago Reingresos:"
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 388)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(654, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 4
        Me.staBar.Text = "staBar"
        '
        'sbpEsc
        '
        Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Text = "<Esc> Menú anterior"
        Me.sbpEsc.Width = 119
        '
        'sbpMensaje
        '
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Width = 535
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.btnCancelar)
        Me.Panel1.Controls.Add(Me.btnGrabar)
        Me.Panel1.Location = New System.Drawing.Point(432, 336)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(216, 48)
        Me.Panel1.TabIndex = 8
        '
        'btnCancelar
        '
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar.Location = New System.Drawing.Point(112, 8)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelar.TabIndex = 2
        Me.btnCancelar.Text = "      &Cancelar"
        '
        'btnGrabar
        '
        Me.btnGrabar.Image = CType(resources.GetObject("btnGrabar.Image"), System.Drawing.Image)
        Me.btnGrabar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnGrabar.Location = New System.Drawing.Point(8, 8)
        Me.btnGrabar.Name = "btnGrabar"
        Me.btnGrabar.Size = New System.Drawing.Size(96, 32)
        Me.btnGrabar.TabIndex = 0
        Me.btnGrabar.Text = "      &Grabar"
        '
        'Panel2
        '
        Me.Panel2.BackgroundImage = CType(resources.GetObject("Panel2.BackgroundImage"), System.Drawing.Image)
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.Label46)
        Me.Panel2.Location = New System.Drawing.Point(8, 8)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(640, 32)
        Me.Panel2.TabIndex = 9
        '
        'Label46
        '
        Me.Label46.BackColor = System.Drawing.Color.Transparent
        Me.Label46.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label46.Font = New System.Drawing.Font("Arial Rounded MT Bold", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label46.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label46.Location = New System.Drawing.Point(0, 0)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(638, 30)
        Me.Label46.TabIndex = 0
        Me.Label46.Text = "CONFIGURACIÓN DE PARAMETROS"
        Me.Label46.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'NC270010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(654, 412)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.TabControl1)
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NC270010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ESPIRIT"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
