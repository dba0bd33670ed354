Namespace ZALBENO.CAPTURAS
Partial Class CTRL_INFONAVIT
    Inherits System.Windows.Forms.UserControl

    'UserControl1 overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnNuevo As System.Windows.Forms.Button
    Friend WithEvents pnlCatalogo As System.Windows.Forms.Panel
    Friend WithEvents pnlBotones1 As System.Windows.Forms.Panel
    Friend WithEvents btnBorrar As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pnlNuevo As System.Windows.Forms.Panel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents pnlBotones2 As System.Windows.Forms.Panel
    Friend WithEvents btnGrabar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnEditar As System.Windows.Forms.Button
    Friend WithEvents dgDatos As ExDataGrid
    Friend WithEvents dgtsMovimientos As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents btnAgregar As System.Windows.Forms.Button
    Friend WithEvents dtpFechaOtor As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpInicio As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtNumCred As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents dtpMovimiento As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cmbTipoCredito As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cmbTipoMovimiento As System.Windows.Forms.ComboBox
    Friend WithEvents txtValor As System.Windows.Forms.TextBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CTRL_INFONAVIT))
        Me.pnlCatalogo = New System.Windows.Forms.Panel()
        Me.pnlBotones1 = New System.Windows.Forms.Panel()
        Me.btnBorrar = New System.Windows.Forms.Button()
        Me.btnEditar = New System.Windows.Forms.Button()
        Me.btnAgregar = New System.Windows.Forms.Button()
        Me.pnlNuevo = New System.Windows.Forms.Panel()
        Me.cmbTipoMovimiento = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.cmbTipoCredito = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.dtpMovimiento = New System.Windows.Forms.DateTimePicker()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtNumCred = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtValor = New System.Windows.Forms.TextBox()
        Me.dtpInicio = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dtpFechaOtor = New System.Windows.Forms.DateTimePicker()
        Me.pnlBotones2 = New System.Windows.Forms.Panel()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnGrabar = New System.Windows.Forms.Button()
        Me.btnNuevo = New System.Windows.Forms.Button()
        Me.dgDatos = New ExDataGrid()
        Me.dgtsMovimientos = New System.Windows.Forms.DataGridTableStyle()
        Me.pnlCatalogo.SuspendLayout()
        Me.pnlBotones1.SuspendLayout()
        Me.pnlNuevo.SuspendLayout()
        Me.pnlBotones2.SuspendLayout()
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlCatalogo
        '
        Me.pnlCatalogo.Controls.Add(Me.dgDatos)
        Me.pnlCatalogo.Controls.Add(Me.pnlBotones1)
        Me.pnlCatalogo.Location = New System.Drawing.Point(8, 8)
        Me.pnlCatalogo.Name = "pnlCatalogo"
        Me.pnlCatalogo.Size = New System.Drawing.Size(720, 232)
        Me.pnlCatalogo.TabIndex = 0
        '
        'pnlBotones1
        '
        Me.pnlBotones1.Controls.Add(Me.btnNuevo)
        Me.pnlBotones1.Controls.Add(Me.btnBorrar)
        Me.pnlBotones1.Controls.Add(Me.btnEditar)
        Me.pnlBotones1.Controls.Add(Me.btnAgregar)
        Me.pnlBotones1.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlBotones1.Location = New System.Drawing.Point(680, 0)
        Me.pnlBotones1.Name = "pnlBotones1"
        Me.pnlBotones1.Size = New System.Drawing.Size(40, 232)
        Me.pnlBotones1.TabIndex = 0
        '
        'btnBorrar
        '
        Me.btnBorrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBorrar.Image = CType(resources.GetObject("btnBorrar.Image"), System.Drawing.Image)
        Me.btnBorrar.Location = New System.Drawing.Point(0, 120)
        Me.btnBorrar.Name = "btnBorrar"
        Me.btnBorrar.Size = New System.Drawing.Size(40, 40)
        Me.btnBorrar.TabIndex = 3
        '
        'btnEditar
        '
        Me.btnEditar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnEditar.Image = CType(resources.GetObject("btnEditar.Image"), System.Drawing.Image)
        Me.btnEditar.Location = New System.Drawing.Point(0, 80)
        Me.btnEditar.Name = "btnEditar"
        Me.btnEditar.Size = New System.Drawing.Size(40, 40)
        Me.btnEditar.TabIndex = 2
        '
        'btnAgregar
        '
        Me.btnAgregar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAgregar.Image = CType(resources.GetObject("btnAgregar.Image"), System.Drawing.Image)
        Me.btnAgregar.Location = New System.Drawing.Point(0, 40)
        Me.btnAgregar.Name = "btnAgregar"
        Me.btnAgregar.Size = New System.Drawing.Size(40, 40)
        Me.btnAgregar.TabIndex = 1
        '
        'pnlNuevo
        '
        Me.pnlNuevo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlNuevo.Controls.Add(Me.cmbTipoMovimiento)
        Me.pnlNuevo.Controls.Add(Me.Label10)
        Me.pnlNuevo.Controls.Add(Me.cmbTipoCredito)
        Me.pnlNuevo.Controls.Add(Me.Label9)
        Me.pnlNuevo.Controls.Add(Me.dtpMovimiento)
        Me.pnlNuevo.Controls.Add(Me.Label4)
        Me.pnlNuevo.Controls.Add(Me.txtNumCred)
        Me.pnlNuevo.Controls.Add(Me.Label3)
        Me.pnlNuevo.Controls.Add(Me.Label5)
        Me.pnlNuevo.Controls.Add(Me.txtValor)
        Me.pnlNuevo.Controls.Add(Me.dtpInicio)
        Me.pnlNuevo.Controls.Add(Me.Label2)
        Me.pnlNuevo.Controls.Add(Me.Label1)
        Me.pnlNuevo.Controls.Add(Me.dtpFechaOtor)
        Me.pnlNuevo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlNuevo.Location = New System.Drawing.Point(8, 144)
        Me.pnlNuevo.Name = "pnlNuevo"
        Me.pnlNuevo.Size = New System.Drawing.Size(680, 96)
        Me.pnlNuevo.TabIndex = 1
        Me.pnlNuevo.Visible = False
        '
        'cmbTipoMovimiento
        '
        Me.cmbTipoMovimiento.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoMovimiento.Items.AddRange(New Object() {"0-Inicio de Credito", "1-Suspension", "2-Reinicio", "3-Mod. Tipo Credito", "4-Mod. Valor Descuento", "5-Mod. Num. Credito"})
        Me.cmbTipoMovimiento.Location = New System.Drawing.Point(109, 66)
        Me.cmbTipoMovimiento.Name = "cmbTipoMovimiento"
        Me.cmbTipoMovimiento.Size = New System.Drawing.Size(195, 22)
        Me.cmbTipoMovimiento.TabIndex = 27
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(109, 52)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(100, 16)
        Me.Label10.TabIndex = 26
        Me.Label10.Text = "Tipo Movimiento"
        '
        'cmbTipoCredito
        '
        Me.cmbTipoCredito.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoCredito.Items.AddRange(New Object() {"Sin Credito", "Porcentaje Variable", "Cuota Fija", "Veces Salario", "Porcentaje Fijo"})
        Me.cmbTipoCredito.Location = New System.Drawing.Point(360, 19)
        Me.cmbTipoCredito.Name = "cmbTipoCredito"
        Me.cmbTipoCredito.Size = New System.Drawing.Size(144, 22)
        Me.cmbTipoCredito.TabIndex = 25
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(360, 4)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(100, 16)
        Me.Label9.TabIndex = 24
        Me.Label9.Text = "Tipo de Credito"
        '
        'dtpMovimiento
        '
        Me.dtpMovimiento.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpMovimiento.Location = New System.Drawing.Point(9, 67)
        Me.dtpMovimiento.Name = "dtpMovimiento"
        Me.dtpMovimiento.Size = New System.Drawing.Size(88, 20)
        Me.dtpMovimiento.TabIndex = 23
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(9, 52)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(79, 16)
        Me.Label4.TabIndex = 22
        Me.Label4.Text = "Movimiento"
        '
        'txtNumCred
        '
        Me.txtNumCred.Location = New System.Drawing.Point(8, 21)
        Me.txtNumCred.MaxLength = 12
        Me.txtNumCred.Name = "txtNumCred"
        Me.txtNumCred.Size = New System.Drawing.Size(120, 20)
        Me.txtNumCred.TabIndex = 21
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 5)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(100, 16)
        Me.Label3.TabIndex = 20
        Me.Label3.Text = "Num. Credito"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(325, 49)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(35, 14)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "Valor"
        '
        'txtValor
        '
        Me.txtValor.Location = New System.Drawing.Point(322, 65)
        Me.txtValor.Name = "txtValor"
        Me.txtValor.Size = New System.Drawing.Size(64, 20)
        Me.txtValor.TabIndex = 9
        Me.txtValor.Text = "0.00"
        Me.txtValor.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'dtpInicio
        '
        Me.dtpInicio.CustomFormat = "dd/MM/yyyy"
        Me.dtpInicio.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpInicio.Location = New System.Drawing.Point(256, 20)
        Me.dtpInicio.Name = "dtpInicio"
        Me.dtpInicio.Size = New System.Drawing.Size(88, 20)
        Me.dtpInicio.TabIndex = 7
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(256, 5)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(94, 14)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Inicio Retencion"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(152, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(83, 14)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Otorgamiento"
        '
        'dtpFechaOtor
        '
        Me.dtpFechaOtor.CustomFormat = "dd/MM/yyyy"
        Me.dtpFechaOtor.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFechaOtor.Location = New System.Drawing.Point(152, 21)
        Me.dtpFechaOtor.Name = "dtpFechaOtor"
        Me.dtpFechaOtor.Size = New System.Drawing.Size(88, 20)
        Me.dtpFechaOtor.TabIndex = 6
        '
        'pnlBotones2
        '
        Me.pnlBotones2.Controls.Add(Me.btnCancelar)
        Me.pnlBotones2.Controls.Add(Me.btnGrabar)
        Me.pnlBotones2.Location = New System.Drawing.Point(688, 8)
        Me.pnlBotones2.Name = "pnlBotones2"
        Me.pnlBotones2.Size = New System.Drawing.Size(40, 232)
        Me.pnlBotones2.TabIndex = 2
        '
        'btnCancelar
        '
        Me.btnCancelar.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnCancelar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.Location = New System.Drawing.Point(0, 40)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(40, 40)
        Me.btnCancelar.TabIndex = 1
        '
        'btnGrabar
        '
        Me.btnGrabar.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnGrabar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGrabar.Image = CType(resources.GetObject("btnGrabar.Image"), System.Drawing.Image)
        Me.btnGrabar.Location = New System.Drawing.Point(0, 0)
        Me.btnGrabar.Name = "btnGrabar"
        Me.btnGrabar.Size = New System.Drawing.Size(40, 40)
        Me.btnGrabar.TabIndex = 0
        '
        'btnNuevo
        '
        Me.btnNuevo.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnNuevo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnNuevo.Font = New System.Drawing.Font("Arial", 6.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnNuevo.Location = New System.Drawing.Point(0, 0)
        Me.btnNuevo.Name = "btnNuevo"
        Me.btnNuevo.Size = New System.Drawing.Size(40, 40)
        Me.btnNuevo.TabIndex = 4
        Me.btnNuevo.Text = "Nuevo Cred"
        '
        'dgDatos
        '
        Me.dgDatos.CaptionVisible = False
        Me.dgDatos.DataMember = ""
        Me.dgDatos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgDatos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDatos.Location = New System.Drawing.Point(0, 0)
        Me.dgDatos.Name = "dgDatos"
        Me.dgDatos.Size = New System.Drawing.Size(680, 232)
        Me.dgDatos.TabIndex = 2
        Me.dgDatos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.dgtsMovimientos})
        '
        'dgtsMovimientos
        '
        Me.dgtsMovimientos.DataGrid = Me.dgDatos
        Me.dgtsMovimientos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'CTRL_INFONAVIT
        '
        Me.Controls.Add(Me.pnlNuevo)
        Me.Controls.Add(Me.pnlCatalogo)
        Me.Controls.Add(Me.pnlBotones2)
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "CTRL_INFONAVIT"
        Me.Size = New System.Drawing.Size(736, 244)
        Me.pnlCatalogo.ResumeLayout(False)
        Me.pnlBotones1.ResumeLayout(False)
        Me.pnlNuevo.ResumeLayout(False)
        Me.pnlNuevo.PerformLayout()
        Me.pnlBotones2.ResumeLayout(False)
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
