<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NR990015
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbOperacion As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cmbUUID As System.Windows.Forms.ComboBox
    Friend WithEvents pnlPoliza As System.Windows.Forms.Panel
    Friend WithEvents txtNumPoliza As System.Windows.Forms.TextBox
    Friend WithEvents dtpPoliza As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cmbEjercicio As System.Windows.Forms.ComboBox
    Friend WithEvents cmbRecibos As System.Windows.Forms.ComboBox
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cmbNomina As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPeriodos As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents chkSucursales As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnSeleccion2 As System.Windows.Forms.Button
    Friend WithEvents pnlFiniquitos As System.Windows.Forms.Panel
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents dtpFechaIni As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpFechaFin As System.Windows.Forms.DateTimePicker
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox
    Friend WithEvents Label17 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NR990015))
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.chkSucursales = New System.Windows.Forms.CheckedListBox()
        Me.btnSeleccion2 = New System.Windows.Forms.Button()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmbPeriodos = New System.Windows.Forms.ComboBox()
        Me.cmbNomina = New System.Windows.Forms.ComboBox()
        Me.pnlFiniquitos = New System.Windows.Forms.Panel()
        Me.dtpFechaFin = New System.Windows.Forms.DateTimePicker()
        Me.dtpFechaIni = New System.Windows.Forms.DateTimePicker()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbRecibos = New System.Windows.Forms.ComboBox()
        Me.cmbOperacion = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cmbUUID = New System.Windows.Forms.ComboBox()
        Me.pnlPoliza = New System.Windows.Forms.Panel()
        Me.txtNumPoliza = New System.Windows.Forms.TextBox()
        Me.dtpPoliza = New System.Windows.Forms.DateTimePicker()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.cmbEjercicio = New System.Windows.Forms.ComboBox()
        Me.Panel3.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.pnlFiniquitos.SuspendLayout()
        Me.pnlPoliza.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel3
        '
        Me.Panel3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.btnCancelar)
        Me.Panel3.Controls.Add(Me.btnAceptar)
        Me.Panel3.Location = New System.Drawing.Point(459, 435)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(216, 48)
        Me.Panel3.TabIndex = 5
        '
        'btnCancelar
        '
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar.Location = New System.Drawing.Point(112, 7)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelar.TabIndex = 8
        Me.btnCancelar.Text = "      &Cancelar"
        '
        'btnAceptar
        '
        Me.btnAceptar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAceptar.Image = CType(resources.GetObject("btnAceptar.Image"), System.Drawing.Image)
        Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAceptar.Location = New System.Drawing.Point(8, 7)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(96, 32)
        Me.btnAceptar.TabIndex = 7
        Me.btnAceptar.Text = "      &Aceptar"
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 487)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(681, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 11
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
        Me.sbpMensaje.Width = 562
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.chkSucursales)
        Me.Panel2.Controls.Add(Me.btnSeleccion2)
        Me.Panel2.Location = New System.Drawing.Point(8, 133)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(666, 295)
        Me.Panel2.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(5, 10)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(74, 13)
        Me.Label2.TabIndex = 121
        Me.Label2.Text = "Sucursales"
        '
        'chkSucursales
        '
        Me.chkSucursales.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSucursales.Location = New System.Drawing.Point(3, 31)
        Me.chkSucursales.Name = "chkSucursales"
        Me.chkSucursales.Size = New System.Drawing.Size(386, 229)
        Me.chkSucursales.TabIndex = 122
        '
        'btnSeleccion2
        '
        Me.btnSeleccion2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccion2.Location = New System.Drawing.Point(100, 265)
        Me.btnSeleccion2.Name = "btnSeleccion2"
        Me.btnSeleccion2.Size = New System.Drawing.Size(220, 22)
        Me.btnSeleccion2.TabIndex = 123
        Me.btnSeleccion2.Text = "Deseleccionar Todos"
        '
        'Panel6
        '
        Me.Panel6.BackgroundImage = CType(resources.GetObject("Panel6.BackgroundImage"), System.Drawing.Image)
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel6.Controls.Add(Me.Label3)
        Me.Panel6.Location = New System.Drawing.Point(8, 8)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(664, 32)
        Me.Panel6.TabIndex = 12
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label3.Location = New System.Drawing.Point(0, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(662, 30)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "SINCRONIZAR UUID"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(185, 80)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(55, 16)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "Nomina"
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(538, 80)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(54, 16)
        Me.Label6.TabIndex = 87
        Me.Label6.Text = "Periodo"
        '
        'cmbPeriodos
        '
        Me.cmbPeriodos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPeriodos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbPeriodos.Items.AddRange(New Object() {"Actual", "Anterior"})
        Me.cmbPeriodos.Location = New System.Drawing.Point(594, 77)
        Me.cmbPeriodos.Name = "cmbPeriodos"
        Me.cmbPeriodos.Size = New System.Drawing.Size(78, 22)
        Me.cmbPeriodos.TabIndex = 89
        '
        'cmbNomina
        '
        Me.cmbNomina.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNomina.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbNomina.Location = New System.Drawing.Point(240, 77)
        Me.cmbNomina.Name = "cmbNomina"
        Me.cmbNomina.Size = New System.Drawing.Size(158, 22)
        Me.cmbNomina.TabIndex = 90
        '
        'pnlFiniquitos
        '
        Me.pnlFiniquitos.Controls.Add(Me.dtpFechaFin)
        Me.pnlFiniquitos.Controls.Add(Me.dtpFechaIni)
        Me.pnlFiniquitos.Controls.Add(Me.Label15)
        Me.pnlFiniquitos.Location = New System.Drawing.Point(187, 69)
        Me.pnlFiniquitos.Name = "pnlFiniquitos"
        Me.pnlFiniquitos.Size = New System.Drawing.Size(487, 31)
        Me.pnlFiniquitos.TabIndex = 143
        '
        'dtpFechaFin
        '
        Me.dtpFechaFin.CalendarFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFechaFin.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpFechaFin.Location = New System.Drawing.Point(234, 8)
        Me.dtpFechaFin.Name = "dtpFechaFin"
        Me.dtpFechaFin.Size = New System.Drawing.Size(112, 20)
        Me.dtpFechaFin.TabIndex = 5
        '
        'dtpFechaIni
        '
        Me.dtpFechaIni.CalendarFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFechaIni.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpFechaIni.Location = New System.Drawing.Point(94, 8)
        Me.dtpFechaIni.Name = "dtpFechaIni"
        Me.dtpFechaIni.Size = New System.Drawing.Size(112, 20)
        Me.dtpFechaIni.TabIndex = 4
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(7, 10)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(236, 14)
        Me.Label15.TabIndex = 1
        Me.Label15.Text = "Finiquitos   Del                                         Al"
        '
        'cmbEmpresa
        '
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.Location = New System.Drawing.Point(79, 46)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Size = New System.Drawing.Size(593, 22)
        Me.cmbEmpresa.TabIndex = 144
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(5, 49)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(62, 16)
        Me.Label17.TabIndex = 145
        Me.Label17.Text = "Empresa"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(5, 79)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(68, 14)
        Me.Label1.TabIndex = 146
        Me.Label1.Text = "Recibos de"
        '
        'cmbRecibos
        '
        Me.cmbRecibos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRecibos.FormattingEnabled = True
        Me.cmbRecibos.Items.AddRange(New Object() {"Nomina", "Finiquitos"})
        Me.cmbRecibos.Location = New System.Drawing.Point(80, 76)
        Me.cmbRecibos.Name = "cmbRecibos"
        Me.cmbRecibos.Size = New System.Drawing.Size(101, 22)
        Me.cmbRecibos.TabIndex = 147
        '
        'cmbOperacion
        '
        Me.cmbOperacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOperacion.FormattingEnabled = True
        Me.cmbOperacion.Items.AddRange(New Object() {"Sincronizar Recibos Timbrados", "Consultar", "Sincronizar Cancelaciones"})
        Me.cmbOperacion.Location = New System.Drawing.Point(81, 105)
        Me.cmbOperacion.Name = "cmbOperacion"
        Me.cmbOperacion.Size = New System.Drawing.Size(205, 22)
        Me.cmbOperacion.TabIndex = 148
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(5, 108)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(63, 14)
        Me.Label4.TabIndex = 149
        Me.Label4.Text = "Operacion"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(292, 108)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(61, 14)
        Me.Label7.TabIndex = 150
        Me.Label7.Text = "Consultar"
        '
        'cmbUUID
        '
        Me.cmbUUID.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbUUID.FormattingEnabled = True
        Me.cmbUUID.Items.AddRange(New Object() {"Todos los Empleados", "Empleados con UUID Sincronizado", "Empleados Pendientes de UUID", "Diferencias en Pago UUID", "Empleados en Cero o Negativo", "Solo Canceladas"})
        Me.cmbUUID.Location = New System.Drawing.Point(356, 105)
        Me.cmbUUID.Name = "cmbUUID"
        Me.cmbUUID.Size = New System.Drawing.Size(231, 22)
        Me.cmbUUID.TabIndex = 151
        '
        'pnlPoliza
        '
        Me.pnlPoliza.Controls.Add(Me.txtNumPoliza)
        Me.pnlPoliza.Controls.Add(Me.dtpPoliza)
        Me.pnlPoliza.Controls.Add(Me.Label9)
        Me.pnlPoliza.Controls.Add(Me.Label8)
        Me.pnlPoliza.Location = New System.Drawing.Point(292, 104)
        Me.pnlPoliza.Name = "pnlPoliza"
        Me.pnlPoliza.Size = New System.Drawing.Size(332, 24)
        Me.pnlPoliza.TabIndex = 152
        '
        'txtNumPoliza
        '
        Me.txtNumPoliza.Location = New System.Drawing.Point(96, 2)
        Me.txtNumPoliza.MaxLength = 20
        Me.txtNumPoliza.Name = "txtNumPoliza"
        Me.txtNumPoliza.Size = New System.Drawing.Size(87, 20)
        Me.txtNumPoliza.TabIndex = 3
        '
        'dtpPoliza
        '
        Me.dtpPoliza.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpPoliza.Location = New System.Drawing.Point(229, 2)
        Me.dtpPoliza.Name = "dtpPoliza"
        Me.dtpPoliza.Size = New System.Drawing.Size(95, 20)
        Me.dtpPoliza.TabIndex = 2
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(185, 5)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(39, 14)
        Me.Label9.TabIndex = 1
        Me.Label9.Text = "Fecha"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 5)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(86, 14)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "Numero Poliza"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(402, 81)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(53, 14)
        Me.Label10.TabIndex = 153
        Me.Label10.Text = "Ejercicio"
        '
        'cmbEjercicio
        '
        Me.cmbEjercicio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEjercicio.FormattingEnabled = True
        Me.cmbEjercicio.Location = New System.Drawing.Point(456, 77)
        Me.cmbEjercicio.Name = "cmbEjercicio"
        Me.cmbEjercicio.Size = New System.Drawing.Size(76, 22)
        Me.cmbEjercicio.TabIndex = 154
        '
        'NR990015
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(681, 511)
        Me.Controls.Add(Me.cmbEjercicio)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.pnlPoliza)
        Me.Controls.Add(Me.cmbUUID)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.cmbOperacion)
        Me.Controls.Add(Me.cmbRecibos)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.pnlFiniquitos)
        Me.Controls.Add(Me.cmbEmpresa)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.cmbNomina)
        Me.Controls.Add(Me.cmbPeriodos)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Panel6)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NR990015"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NR990015"
        Me.Panel3.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.pnlFiniquitos.ResumeLayout(False)
        Me.pnlPoliza.ResumeLayout(False)
        Me.pnlPoliza.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
