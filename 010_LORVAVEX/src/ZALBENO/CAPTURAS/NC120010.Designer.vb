Namespace ZALBENO.CAPTURAS
Partial Class NC120010
#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Friend WithEvents Panel2 As System.Windows.Forms.Panel
	Friend WithEvents Label46 As System.Windows.Forms.Label
	Friend WithEvents pnlDatos As System.Windows.Forms.Panel
	Friend WithEvents staBar As System.Windows.Forms.StatusBar
	Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
	Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
	Friend WithEvents Panel1 As System.Windows.Forms.Panel
	Friend WithEvents Button1 As System.Windows.Forms.Button
	Friend WithEvents Button2 As System.Windows.Forms.Button
	Friend WithEvents Panel3 As System.Windows.Forms.Panel
	Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblClave As System.Windows.Forms.Label
    Friend WithEvents lblNombre As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NC120010))
		Me.Panel2 = New System.Windows.Forms.Panel()
		Me.Label46 = New System.Windows.Forms.Label()
		Me.pnlDatos = New System.Windows.Forms.Panel()
		Me.staBar = New System.Windows.Forms.StatusBar()
		Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
		Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
		Me.Panel1 = New System.Windows.Forms.Panel()
		Me.Button2 = New System.Windows.Forms.Button()
		Me.Button1 = New System.Windows.Forms.Button()
		Me.Panel3 = New System.Windows.Forms.Panel()
		Me.lblNombre = New System.Windows.Forms.Label()
		Me.lblClave = New System.Windows.Forms.Label()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.Panel2.SuspendLayout()
		CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.Panel1.SuspendLayout()
		Me.Panel3.SuspendLayout()
		Me.SuspendLayout()
		'
		'Panel2
		'
		Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
		  Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Panel2.BackgroundImage = CType(resources.GetObject("Panel2.BackgroundImage"), System.Drawing.Image)
		Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.Panel2.Controls.Add(Me.Label46)
		Me.Panel2.Location = New System.Drawing.Point(8, 8)
		Me.Panel2.Name = "Panel2"
		Me.Panel2.Size = New System.Drawing.Size(600, 32)
		Me.Panel2.TabIndex = 10
		'
		'Label46
		'
		Me.Label46.BackColor = System.Drawing.Color.Transparent
		Me.Label46.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Label46.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label46.ForeColor = System.Drawing.SystemColors.HighlightText
		Me.Label46.Location = New System.Drawing.Point(0, 0)
		Me.Label46.Name = "Label46"
		Me.Label46.Size = New System.Drawing.Size(598, 30)
		Me.Label46.TabIndex = 0
		Me.Label46.Text = "DATOS EXTRAS..."
		Me.Label46.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'pnlDatos
		'
		Me.pnlDatos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
		  Or System.Windows.Forms.AnchorStyles.Left) _
		  Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.pnlDatos.AutoScroll = True
		Me.pnlDatos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pnlDatos.Location = New System.Drawing.Point(8, 104)
		Me.pnlDatos.Name = "pnlDatos"
		Me.pnlDatos.Size = New System.Drawing.Size(600, 248)
		Me.pnlDatos.TabIndex = 11
		'
		'staBar
		'
		Me.staBar.Location = New System.Drawing.Point(0, 414)
		Me.staBar.Name = "staBar"
		Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
		Me.staBar.ShowPanels = True
		Me.staBar.Size = New System.Drawing.Size(616, 24)
		Me.staBar.SizingGrip = False
		Me.staBar.TabIndex = 12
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
		Me.sbpMensaje.Width = 497
		'
		'Panel1
		'
		Me.Panel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.Panel1.Controls.Add(Me.Button2)
		Me.Panel1.Controls.Add(Me.Button1)
		Me.Panel1.Location = New System.Drawing.Point(376, 360)
		Me.Panel1.Name = "Panel1"
		Me.Panel1.Size = New System.Drawing.Size(232, 48)
		Me.Panel1.TabIndex = 13
		'
		'Button2
		'
		Me.Button2.Image = CType(resources.GetObject("Button2.Image"), System.Drawing.Image)
		Me.Button2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.Button2.Location = New System.Drawing.Point(120, 8)
		Me.Button2.Name = "Button2"
		Me.Button2.Size = New System.Drawing.Size(104, 32)
		Me.Button2.TabIndex = 1
		Me.Button2.Text = "       &Salir"
		'
		'Button1
		'
		Me.Button1.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
		Me.Button1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.Button1.Location = New System.Drawing.Point(8, 8)
		Me.Button1.Name = "Button1"
		Me.Button1.Size = New System.Drawing.Size(104, 32)
		Me.Button1.TabIndex = 0
		Me.Button1.Text = "       &Aceptar"
		'
		'Panel3
		'
		Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.Panel3.Controls.Add(Me.lblNombre)
		Me.Panel3.Controls.Add(Me.lblClave)
		Me.Panel3.Controls.Add(Me.Label1)
		Me.Panel3.Location = New System.Drawing.Point(8, 48)
		Me.Panel3.Name = "Panel3"
		Me.Panel3.Size = New System.Drawing.Size(600, 48)
		Me.Panel3.TabIndex = 14
		'
		'lblNombre
		'
		Me.lblNombre.BackColor = System.Drawing.Color.White
		Me.lblNombre.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.lblNombre.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblNombre.Location = New System.Drawing.Point(192, 14)
		Me.lblNombre.Name = "lblNombre"
		Me.lblNombre.Size = New System.Drawing.Size(392, 21)
		Me.lblNombre.TabIndex = 2
		Me.lblNombre.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'lblClave
		'
		Me.lblClave.BackColor = System.Drawing.Color.White
		Me.lblClave.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.lblClave.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblClave.Location = New System.Drawing.Point(104, 14)
		Me.lblClave.Name = "lblClave"
		Me.lblClave.Size = New System.Drawing.Size(80, 21)
		Me.lblClave.TabIndex = 1
		Me.lblClave.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'Label1
		'
		Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label1.Location = New System.Drawing.Point(16, 16)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(80, 16)
		Me.Label1.TabIndex = 0
		Me.Label1.Text = "Trabajador :"
		Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'NC120010
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
		Me.ClientSize = New System.Drawing.Size(616, 438)
		Me.Controls.Add(Me.Panel3)
		Me.Controls.Add(Me.Panel1)
		Me.Controls.Add(Me.staBar)
		Me.Controls.Add(Me.pnlDatos)
		Me.Controls.Add(Me.Panel2)
		Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "NC120010"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "NC120010"
		Me.Panel2.ResumeLayout(False)
		CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
		Me.Panel1.ResumeLayout(False)
		Me.Panel3.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
#End Region
End Class
End Namespace
