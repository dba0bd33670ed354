Namespace ESPIRIT.CAPTURAS
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class CTRL_TRABAJADORES
    Inherits System.Windows.Forms.UserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CTRL_TRABAJADORES))
        Me.dgDatos = New System.Windows.Forms.DataGrid()
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtClave = New System.Windows.Forms.TextBox()
        Me.lblNombre = New System.Windows.Forms.Label()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.cmbReFiltro = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtnomcomp = New System.Windows.Forms.TextBox()
        Me.lblTotal = New System.Windows.Forms.Label()
        Me.lblInactivos = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblrequisicion = New System.Windows.Forms.Label()
        Me.lblActivos = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmbSucursales = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmbGrupo = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgDatos
        '
        Me.dgDatos.CaptionFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgDatos.CaptionVisible = False
        Me.dgDatos.DataMember = ""
        Me.dgDatos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDatos.Location = New System.Drawing.Point(8, 118)
        Me.dgDatos.Name = "dgDatos"
        Me.dgDatos.Size = New System.Drawing.Size(592, 277)
        Me.dgDatos.TabIndex = 3
        Me.dgDatos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle1})
        Me.dgDatos.TabStop = False
        '
        'DataGridTableStyle1
        '
        Me.DataGridTableStyle1.DataGrid = Me.dgDatos
        Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGridTableStyle1.RowHeadersVisible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 94)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(104, 14)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Clave Trabajador :"
        '
        'txtClave
        '
        Me.txtClave.Location = New System.Drawing.Point(124, 93)
        Me.txtClave.MaxLength = 8
        Me.txtClave.Name = "txtClave"
        Me.txtClave.Size = New System.Drawing.Size(72, 20)
        Me.txtClave.TabIndex = 0
        '
        'lblNombre
        '
        Me.lblNombre.Location = New System.Drawing.Point(224, 95)
        Me.lblNombre.Name = "lblNombre"
        Me.lblNombre.Size = New System.Drawing.Size(312, 16)
        Me.lblNombre.TabIndex = 1
        Me.lblNombre.Text = "lblNombre"
        '
        'btnAceptar
        '
        Me.btnAceptar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAceptar.Image = CType(resources.GetObject("btnAceptar.Image"), System.Drawing.Image)
        Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAceptar.Location = New System.Drawing.Point(500, 399)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(96, 32)
        Me.btnAceptar.TabIndex = 4
        Me.btnAceptar.Text = "      &Aceptar"
        '
        'cmbReFiltro
        '
        Me.cmbReFiltro.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbReFiltro.Items.AddRange(New Object() {"TODOS", "ACTIVOS", "INACTIVOS", "REQUISICION"})
        Me.cmbReFiltro.Location = New System.Drawing.Point(480, 92)
        Me.cmbReFiltro.Name = "cmbReFiltro"
        Me.cmbReFiltro.Size = New System.Drawing.Size(120, 22)
        Me.cmbReFiltro.TabIndex = 2
        Me.cmbReFiltro.Visible = False
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(11, 94)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 16)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Nombre :"
        Me.Label2.Visible = False
        '
        'txtnomcomp
        '
        Me.txtnomcomp.Location = New System.Drawing.Point(184, 93)
        Me.txtnomcomp.Name = "txtnomcomp"
        Me.txtnomcomp.Size = New System.Drawing.Size(192, 20)
        Me.txtnomcomp.TabIndex = 6
        Me.txtnomcomp.Visible = False
        '
        'lblTotal
        '
        Me.lblTotal.Location = New System.Drawing.Point(0, 3)
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Size = New System.Drawing.Size(114, 16)
        Me.lblTotal.TabIndex = 7
        Me.lblTotal.Text = "Empleados : "
        '
        'lblInactivos
        '
        Me.lblInactivos.Location = New System.Drawing.Point(242, 3)
        Me.lblInactivos.Name = "lblInactivos"
        Me.lblInactivos.Size = New System.Drawing.Size(101, 16)
        Me.lblInactivos.TabIndex = 9
        Me.lblInactivos.Text = "Inactivos : "
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.lblrequisicion)
        Me.Panel1.Controls.Add(Me.lblActivos)
        Me.Panel1.Controls.Add(Me.lblTotal)
        Me.Panel1.Controls.Add(Me.lblInactivos)
        Me.Panel1.Location = New System.Drawing.Point(9, 400)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(479, 25)
        Me.Panel1.TabIndex = 10
        '
        'lblrequisicion
        '
        Me.lblrequisicion.AutoSize = True
        Me.lblrequisicion.Location = New System.Drawing.Point(357, 3)
        Me.lblrequisicion.Name = "lblrequisicion"
        Me.lblrequisicion.Size = New System.Drawing.Size(80, 14)
        Me.lblrequisicion.TabIndex = 10
        Me.lblrequisicion.Text = "Requisicion : "
        '
        'lblActivos
        '
        Me.lblActivos.Location = New System.Drawing.Point(129, 3)
        Me.lblActivos.Name = "lblActivos"
        Me.lblActivos.Size = New System.Drawing.Size(99, 16)
        Me.lblActivos.TabIndex = 9
        Me.lblActivos.Text = "Activos : "
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(9, 39)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(63, 16)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "Empresa"
        '
        'cmbEmpresa
        '
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.Location = New System.Drawing.Point(72, 36)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Size = New System.Drawing.Size(528, 22)
        Me.cmbEmpresa.TabIndex = 13
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(9, 67)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(55, 14)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "Sucursal"
        '
        'cmbSucursales
        '
        Me.cmbSucursales.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSucursales.FormattingEnabled = True
        Me.cmbSucursales.Location = New System.Drawing.Point(72, 64)
        Me.cmbSucursales.Name = "cmbSucursales"
        Me.cmbSucursales.Size = New System.Drawing.Size(528, 22)
        Me.cmbSucursales.TabIndex = 15
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(429, 97)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(44, 14)
        Me.Label5.TabIndex = 16
        Me.Label5.Text = "Estado"
        Me.Label5.Visible = False
        '
        'cmbGrupo
        '
        Me.cmbGrupo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbGrupo.FormattingEnabled = True
        Me.cmbGrupo.Location = New System.Drawing.Point(72, 8)
        Me.cmbGrupo.Name = "cmbGrupo"
        Me.cmbGrupo.Size = New System.Drawing.Size(528, 22)
        Me.cmbGrupo.TabIndex = 17
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(9, 13)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(41, 14)
        Me.Label6.TabIndex = 18
        Me.Label6.Text = "Grupo"
        '
        'CTRL_TRABAJADORES
        '
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.cmbGrupo)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.cmbSucursales)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.cmbEmpresa)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.txtnomcomp)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmbReFiltro)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.lblNombre)
        Me.Controls.Add(Me.txtClave)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.dgDatos)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "CTRL_TRABAJADORES"
        Me.Size = New System.Drawing.Size(607, 439)
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblNombre As System.Windows.Forms.Label
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents txtClave As System.Windows.Forms.TextBox
    Friend WithEvents dgDatos As System.Windows.Forms.DataGrid
    Friend WithEvents cmbReFiltro As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtnomcomp As System.Windows.Forms.TextBox
    Friend WithEvents lblTotal As System.Windows.Forms.Label
    Friend WithEvents lblInactivos As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblActivos As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmbSucursales As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmbGrupo As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblrequisicion As Label
End Class
End Namespace
