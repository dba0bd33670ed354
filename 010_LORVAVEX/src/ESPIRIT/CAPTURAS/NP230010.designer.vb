Namespace ESPIRIT.CAPTURAS
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NP230010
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

    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lnkAyuda As System.Windows.Forms.LinkLabel
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnCerrar As System.Windows.Forms.Button
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkTieExtra As System.Windows.Forms.CheckBox
    Friend WithEvents chkPercdeduc As System.Windows.Forms.CheckBox
    Friend WithEvents chkIntRel As System.Windows.Forms.CheckBox
    Friend WithEvents chkCapTra As System.Windows.Forms.CheckBox
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents chkMarcarTodo As System.Windows.Forms.CheckBox
    Friend WithEvents chkCapCon As System.Windows.Forms.CheckBox
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NP230010))
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.lnkAyuda = New System.Windows.Forms.LinkLabel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.btnCerrar = New System.Windows.Forms.Button()
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkTieExtra = New System.Windows.Forms.CheckBox()
        Me.chkPercdeduc = New System.Windows.Forms.CheckBox()
        Me.chkIntRel = New System.Windows.Forms.CheckBox()
        Me.chkCapTra = New System.Windows.Forms.CheckBox()
        Me.chkCapCon = New System.Windows.Forms.CheckBox()
        Me.chkMarcarTodo = New System.Windows.Forms.CheckBox()
        Me.Panel3.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel3
        '
        Me.Panel3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel3.BackgroundImage = CType(resources.GetObject("Panel3.BackgroundImage"), System.Drawing.Image)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.lnkAyuda)
        Me.Panel3.Controls.Add(Me.Label7)
        Me.Panel3.Location = New System.Drawing.Point(8, 7)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(560, 30)
        Me.Panel3.TabIndex = 88
        '
        'lnkAyuda
        '
        Me.lnkAyuda.BackColor = System.Drawing.Color.Transparent
        Me.lnkAyuda.Dock = System.Windows.Forms.DockStyle.Right
        Me.lnkAyuda.Image = CType(resources.GetObject("lnkAyuda.Image"), System.Drawing.Image)
        Me.lnkAyuda.Location = New System.Drawing.Point(526, 0)
        Me.lnkAyuda.Name = "lnkAyuda"
        Me.lnkAyuda.Size = New System.Drawing.Size(32, 28)
        Me.lnkAyuda.TabIndex = 85
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label7.Font = New System.Drawing.Font("Arial Rounded MT Bold", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label7.Location = New System.Drawing.Point(0, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(558, 28)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "BLOQUEO DE PATALLAS"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'staBar
        '
        Me.staBar.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.staBar.Location = New System.Drawing.Point(0, 382)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(576, 22)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 89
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
        Me.sbpMensaje.Width = 454
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.btnAceptar)
        Me.Panel1.Controls.Add(Me.btnCerrar)
        Me.Panel1.Location = New System.Drawing.Point(366, 329)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(205, 47)
        Me.Panel1.TabIndex = 92
        '
        'btnAceptar
        '
        Me.btnAceptar.Image = Global.LORVAVEX.My.Resources.Resources.Aceptar
        Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAceptar.Location = New System.Drawing.Point(4, 4)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(96, 37)
        Me.btnAceptar.TabIndex = 7
        Me.btnAceptar.Text = "Aceptar"
        Me.btnAceptar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'btnCerrar
        '
        Me.btnCerrar.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold)
        Me.btnCerrar.Image = CType(resources.GetObject("btnCerrar.Image"), System.Drawing.Image)
        Me.btnCerrar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCerrar.Location = New System.Drawing.Point(103, 4)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(96, 37)
        Me.btnCerrar.TabIndex = 6
        Me.btnCerrar.Text = "Cancelar"
        Me.btnCerrar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbEmpresa
        '
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.FormattingEnabled = True
        Me.cmbEmpresa.Location = New System.Drawing.Point(73, 46)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Size = New System.Drawing.Size(495, 22)
        Me.cmbEmpresa.TabIndex = 93
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 49)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 14)
        Me.Label1.TabIndex = 94
        Me.Label1.Text = "Empresa"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkMarcarTodo)
        Me.GroupBox1.Controls.Add(Me.chkTieExtra)
        Me.GroupBox1.Controls.Add(Me.chkPercdeduc)
        Me.GroupBox1.Controls.Add(Me.chkIntRel)
        Me.GroupBox1.Controls.Add(Me.chkCapTra)
        Me.GroupBox1.Controls.Add(Me.chkCapCon)
        Me.GroupBox1.Location = New System.Drawing.Point(15, 79)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(553, 238)
        Me.GroupBox1.TabIndex = 95
        Me.GroupBox1.TabStop = False
        '
        'chkTieExtra
        '
        Me.chkTieExtra.AutoSize = True
        Me.chkTieExtra.Location = New System.Drawing.Point(10, 112)
        Me.chkTieExtra.Name = "chkTieExtra"
        Me.chkTieExtra.Size = New System.Drawing.Size(133, 18)
        Me.chkTieExtra.TabIndex = 9
        Me.chkTieExtra.Text = "Carga Tiempo Extra"
        Me.chkTieExtra.UseVisualStyleBackColor = True
        '
        'chkPercdeduc
        '
        Me.chkPercdeduc.AutoSize = True
        Me.chkPercdeduc.Location = New System.Drawing.Point(10, 89)
        Me.chkPercdeduc.Name = "chkPercdeduc"
        Me.chkPercdeduc.Size = New System.Drawing.Size(133, 18)
        Me.chkPercdeduc.TabIndex = 8
        Me.chkPercdeduc.Text = "Carga PERC / DEDUC"
        Me.chkPercdeduc.UseVisualStyleBackColor = True
        '
        'chkIntRel
        '
        Me.chkIntRel.AutoSize = True
        Me.chkIntRel.Location = New System.Drawing.Point(10, 66)
        Me.chkIntRel.Name = "chkIntRel"
        Me.chkIntRel.Size = New System.Drawing.Size(105, 18)
        Me.chkIntRel.TabIndex = 7
        Me.chkIntRel.Text = "Interface Reloj"
        Me.chkIntRel.UseVisualStyleBackColor = True
        '
        'chkCapTra
        '
        Me.chkCapTra.AutoSize = True
        Me.chkCapTra.Location = New System.Drawing.Point(10, 43)
        Me.chkCapTra.Name = "chkCapTra"
        Me.chkCapTra.Size = New System.Drawing.Size(152, 18)
        Me.chkCapTra.TabIndex = 6
        Me.chkCapTra.Text = "Captura por Trabajador"
        Me.chkCapTra.UseVisualStyleBackColor = True
        '
        'chkCapCon
        '
        Me.chkCapCon.AutoSize = True
        Me.chkCapCon.Location = New System.Drawing.Point(10, 20)
        Me.chkCapCon.Name = "chkCapCon"
        Me.chkCapCon.Size = New System.Drawing.Size(147, 18)
        Me.chkCapCon.TabIndex = 5
        Me.chkCapCon.Text = "Captura por Concepto"
        Me.chkCapCon.UseVisualStyleBackColor = True
        '
        'chkMarcarTodo
        '
        Me.chkMarcarTodo.AutoSize = True
        Me.chkMarcarTodo.Location = New System.Drawing.Point(446, -2)
        Me.chkMarcarTodo.Name = "chkMarcarTodo"
        Me.chkMarcarTodo.Size = New System.Drawing.Size(94, 18)
        Me.chkMarcarTodo.TabIndex = 10
        Me.chkMarcarTodo.Text = "Marcar Todo"
        Me.chkMarcarTodo.UseVisualStyleBackColor = True
        '
        'NP230010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(576, 404)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmbEmpresa)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel3)
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NP230010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NP230010"
        Me.Panel3.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
