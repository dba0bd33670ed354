<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NR720010
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents txtTitulo1 As System.Windows.Forms.TextBox
    Friend WithEvents txtSub4B As System.Windows.Forms.TextBox
    Friend WithEvents txtSub4A As System.Windows.Forms.TextBox
    Friend WithEvents txtRaya4 As System.Windows.Forms.TextBox
    Friend WithEvents txtTitulo4 As System.Windows.Forms.TextBox
    Friend WithEvents txtSub3B As System.Windows.Forms.TextBox
    Friend WithEvents txtSub3A As System.Windows.Forms.TextBox
    Friend WithEvents txtRaya3 As System.Windows.Forms.TextBox
    Friend WithEvents txtTitulo3 As System.Windows.Forms.TextBox
    Friend WithEvents txtSub2B As System.Windows.Forms.TextBox
    Friend WithEvents txtSub2A As System.Windows.Forms.TextBox
    Friend WithEvents txtRaya2 As System.Windows.Forms.TextBox
    Friend WithEvents txtTitulo2 As System.Windows.Forms.TextBox
    Friend WithEvents txtSub1B As System.Windows.Forms.TextBox
    Friend WithEvents txtSub1A As System.Windows.Forms.TextBox
    Friend WithEvents txtRaya1 As System.Windows.Forms.TextBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbOperacion As System.Windows.Forms.ComboBox
    'Necesario para el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NR720010))
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.txtSub4B = New System.Windows.Forms.TextBox()
        Me.txtSub4A = New System.Windows.Forms.TextBox()
        Me.txtRaya4 = New System.Windows.Forms.TextBox()
        Me.txtTitulo4 = New System.Windows.Forms.TextBox()
        Me.txtSub3B = New System.Windows.Forms.TextBox()
        Me.txtSub3A = New System.Windows.Forms.TextBox()
        Me.txtRaya3 = New System.Windows.Forms.TextBox()
        Me.txtTitulo3 = New System.Windows.Forms.TextBox()
        Me.txtSub2B = New System.Windows.Forms.TextBox()
        Me.txtSub2A = New System.Windows.Forms.TextBox()
        Me.txtRaya2 = New System.Windows.Forms.TextBox()
        Me.txtTitulo2 = New System.Windows.Forms.TextBox()
        Me.txtSub1B = New System.Windows.Forms.TextBox()
        Me.txtSub1A = New System.Windows.Forms.TextBox()
        Me.txtRaya1 = New System.Windows.Forms.TextBox()
        Me.txtTitulo1 = New System.Windows.Forms.TextBox()
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbOperacion = New System.Windows.Forms.ComboBox()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 262)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(881, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 4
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
        Me.sbpMensaje.Width = 762
        '
        'Panel1
        '
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Location = New System.Drawing.Point(8, 4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(864, 32)
        Me.Panel1.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Arial Rounded MT Bold", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(862, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "FIRMAS"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel3
        '
        Me.Panel3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.btnCancelar)
        Me.Panel3.Controls.Add(Me.btnAceptar)
        Me.Panel3.Location = New System.Drawing.Point(657, 208)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(216, 48)
        Me.Panel3.TabIndex = 3
        '
        'btnCancelar
        '
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar.Location = New System.Drawing.Point(112, 8)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelar.TabIndex = 5
        Me.btnCancelar.Text = "      &Cancelar"
        '
        'btnAceptar
        '
        Me.btnAceptar.Image = CType(resources.GetObject("btnAceptar.Image"), System.Drawing.Image)
        Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAceptar.Location = New System.Drawing.Point(8, 8)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(96, 32)
        Me.btnAceptar.TabIndex = 4
        Me.btnAceptar.Text = "      &Aceptar"
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.txtSub4B)
        Me.Panel2.Controls.Add(Me.txtSub4A)
        Me.Panel2.Controls.Add(Me.txtRaya4)
        Me.Panel2.Controls.Add(Me.txtTitulo4)
        Me.Panel2.Controls.Add(Me.txtSub3B)
        Me.Panel2.Controls.Add(Me.txtSub3A)
        Me.Panel2.Controls.Add(Me.txtRaya3)
        Me.Panel2.Controls.Add(Me.txtTitulo3)
        Me.Panel2.Controls.Add(Me.txtSub2B)
        Me.Panel2.Controls.Add(Me.txtSub2A)
        Me.Panel2.Controls.Add(Me.txtRaya2)
        Me.Panel2.Controls.Add(Me.txtTitulo2)
        Me.Panel2.Controls.Add(Me.txtSub1B)
        Me.Panel2.Controls.Add(Me.txtSub1A)
        Me.Panel2.Controls.Add(Me.txtRaya1)
        Me.Panel2.Controls.Add(Me.txtTitulo1)
        Me.Panel2.Location = New System.Drawing.Point(8, 73)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(864, 128)
        Me.Panel2.TabIndex = 1
        '
        'txtSub4B
        '
        Me.txtSub4B.Location = New System.Drawing.Point(648, 92)
        Me.txtSub4B.MaxLength = 30
        Me.txtSub4B.Name = "txtSub4B"
        Me.txtSub4B.Size = New System.Drawing.Size(205, 20)
        Me.txtSub4B.TabIndex = 15
        '
        'txtSub4A
        '
        Me.txtSub4A.Location = New System.Drawing.Point(648, 66)
        Me.txtSub4A.MaxLength = 30
        Me.txtSub4A.Name = "txtSub4A"
        Me.txtSub4A.Size = New System.Drawing.Size(205, 20)
        Me.txtSub4A.TabIndex = 14
        '
        'txtRaya4
        '
        Me.txtRaya4.Location = New System.Drawing.Point(648, 40)
        Me.txtRaya4.MaxLength = 30
        Me.txtRaya4.Name = "txtRaya4"
        Me.txtRaya4.Size = New System.Drawing.Size(205, 20)
        Me.txtRaya4.TabIndex = 13
        '
        'txtTitulo4
        '
        Me.txtTitulo4.Location = New System.Drawing.Point(648, 14)
        Me.txtTitulo4.MaxLength = 30
        Me.txtTitulo4.Name = "txtTitulo4"
        Me.txtTitulo4.Size = New System.Drawing.Size(205, 20)
        Me.txtTitulo4.TabIndex = 12
        '
        'txtSub3B
        '
        Me.txtSub3B.Location = New System.Drawing.Point(437, 92)
        Me.txtSub3B.MaxLength = 30
        Me.txtSub3B.Name = "txtSub3B"
        Me.txtSub3B.Size = New System.Drawing.Size(205, 20)
        Me.txtSub3B.TabIndex = 11
        '
        'txtSub3A
        '
        Me.txtSub3A.Location = New System.Drawing.Point(437, 66)
        Me.txtSub3A.MaxLength = 30
        Me.txtSub3A.Name = "txtSub3A"
        Me.txtSub3A.Size = New System.Drawing.Size(205, 20)
        Me.txtSub3A.TabIndex = 10
        '
        'txtRaya3
        '
        Me.txtRaya3.Location = New System.Drawing.Point(437, 40)
        Me.txtRaya3.MaxLength = 30
        Me.txtRaya3.Name = "txtRaya3"
        Me.txtRaya3.Size = New System.Drawing.Size(205, 20)
        Me.txtRaya3.TabIndex = 9
        '
        'txtTitulo3
        '
        Me.txtTitulo3.Location = New System.Drawing.Point(437, 14)
        Me.txtTitulo3.MaxLength = 30
        Me.txtTitulo3.Name = "txtTitulo3"
        Me.txtTitulo3.Size = New System.Drawing.Size(205, 20)
        Me.txtTitulo3.TabIndex = 8
        '
        'txtSub2B
        '
        Me.txtSub2B.Location = New System.Drawing.Point(226, 92)
        Me.txtSub2B.MaxLength = 30
        Me.txtSub2B.Name = "txtSub2B"
        Me.txtSub2B.Size = New System.Drawing.Size(205, 20)
        Me.txtSub2B.TabIndex = 7
        '
        'txtSub2A
        '
        Me.txtSub2A.Location = New System.Drawing.Point(226, 66)
        Me.txtSub2A.MaxLength = 30
        Me.txtSub2A.Name = "txtSub2A"
        Me.txtSub2A.Size = New System.Drawing.Size(205, 20)
        Me.txtSub2A.TabIndex = 6
        '
        'txtRaya2
        '
        Me.txtRaya2.Location = New System.Drawing.Point(226, 40)
        Me.txtRaya2.MaxLength = 30
        Me.txtRaya2.Name = "txtRaya2"
        Me.txtRaya2.Size = New System.Drawing.Size(205, 20)
        Me.txtRaya2.TabIndex = 5
        '
        'txtTitulo2
        '
        Me.txtTitulo2.Location = New System.Drawing.Point(226, 14)
        Me.txtTitulo2.MaxLength = 30
        Me.txtTitulo2.Name = "txtTitulo2"
        Me.txtTitulo2.Size = New System.Drawing.Size(205, 20)
        Me.txtTitulo2.TabIndex = 4
        '
        'txtSub1B
        '
        Me.txtSub1B.Location = New System.Drawing.Point(15, 92)
        Me.txtSub1B.MaxLength = 30
        Me.txtSub1B.Name = "txtSub1B"
        Me.txtSub1B.Size = New System.Drawing.Size(205, 20)
        Me.txtSub1B.TabIndex = 3
        '
        'txtSub1A
        '
        Me.txtSub1A.Location = New System.Drawing.Point(15, 66)
        Me.txtSub1A.MaxLength = 30
        Me.txtSub1A.Name = "txtSub1A"
        Me.txtSub1A.Size = New System.Drawing.Size(205, 20)
        Me.txtSub1A.TabIndex = 2
        '
        'txtRaya1
        '
        Me.txtRaya1.Location = New System.Drawing.Point(15, 40)
        Me.txtRaya1.MaxLength = 30
        Me.txtRaya1.Name = "txtRaya1"
        Me.txtRaya1.Size = New System.Drawing.Size(205, 20)
        Me.txtRaya1.TabIndex = 1
        '
        'txtTitulo1
        '
        Me.txtTitulo1.Location = New System.Drawing.Point(15, 14)
        Me.txtTitulo1.MaxLength = 30
        Me.txtTitulo1.Name = "txtTitulo1"
        Me.txtTitulo1.Size = New System.Drawing.Size(205, 20)
        Me.txtTitulo1.TabIndex = 0
        '
        'cmbEmpresa
        '
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.FormattingEnabled = True
        Me.cmbEmpresa.Location = New System.Drawing.Point(77, 42)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Size = New System.Drawing.Size(561, 22)
        Me.cmbEmpresa.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 45)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(56, 14)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Empresa"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(644, 46)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 14)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Formato"
        '
        'cmbOperacion
        '
        Me.cmbOperacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOperacion.FormattingEnabled = True
        Me.cmbOperacion.Items.AddRange(New Object() {"Detalle de Nomina", "Caratula de Finiquito", "Liquidacion Fondo de Ahorro"})
        Me.cmbOperacion.Location = New System.Drawing.Point(701, 43)
        Me.cmbOperacion.Name = "cmbOperacion"
        Me.cmbOperacion.Size = New System.Drawing.Size(171, 22)
        Me.cmbOperacion.TabIndex = 8
        '
        'NR720010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(881, 286)
        Me.Controls.Add(Me.cmbOperacion)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmbEmpresa)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NR720010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NR720010"
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
