<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CTRL_PREFILTRO2EMP_TN
    Inherits System.Windows.Forms.UserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents chklCompanias As System.Windows.Forms.CheckedListBox
    Friend WithEvents chklSucursales As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnSeleccion1 As System.Windows.Forms.Button
    Friend WithEvents btnSeleccion2 As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents cmbAgrupacion As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents chklTrabajadores As System.Windows.Forms.CheckedListBox
    Friend WithEvents chklConceptos As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnSeleccion3 As System.Windows.Forms.Button
    Friend WithEvents pnlAgrupacion As System.Windows.Forms.Panel
    Friend WithEvents pnlCombos As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents cmbNivel As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmbTipoNomina As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cmbPeriodos As System.Windows.Forms.ComboBox
    Friend WithEvents cmbOperacion As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cmbImportes As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox
    Friend WithEvents Panel6 As System.Windows.Forms.Panel

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.chklCompanias = New System.Windows.Forms.CheckedListBox()
        Me.chklSucursales = New System.Windows.Forms.CheckedListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnSeleccion1 = New System.Windows.Forms.Button()
        Me.btnSeleccion2 = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.chklTrabajadores = New System.Windows.Forms.CheckedListBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.cmbAgrupacion = New System.Windows.Forms.ComboBox()
        Me.chklConceptos = New System.Windows.Forms.CheckedListBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.btnSeleccion3 = New System.Windows.Forms.Button()
        Me.pnlAgrupacion = New System.Windows.Forms.Panel()
        Me.pnlCombos = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.cmbNivel = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmbTipoNomina = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmbPeriodos = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmbOperacion = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cmbImportes = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Panel1.SuspendLayout()
        Me.pnlAgrupacion.SuspendLayout()
        Me.pnlCombos.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'chklCompanias
        '
        Me.chklCompanias.CheckOnClick = True
        Me.chklCompanias.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chklCompanias.Location = New System.Drawing.Point(16, 72)
        Me.chklCompanias.Name = "chklCompanias"
        Me.chklCompanias.Size = New System.Drawing.Size(288, 34)
        Me.chklCompanias.TabIndex = 1
        '
        'chklSucursales
        '
        Me.chklSucursales.CheckOnClick = True
        Me.chklSucursales.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chklSucursales.Location = New System.Drawing.Point(16, 152)
        Me.chklSucursales.Name = "chklSucursales"
        Me.chklSucursales.Size = New System.Drawing.Size(288, 139)
        Me.chklSucursales.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(16, 48)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 17)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Compañía :"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(16, 128)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 17)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Sucursal :"
        '
        'btnSeleccion1
        '
        Me.btnSeleccion1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccion1.Location = New System.Drawing.Point(16, 296)
        Me.btnSeleccion1.Name = "btnSeleccion1"
        Me.btnSeleccion1.Size = New System.Drawing.Size(288, 23)
        Me.btnSeleccion1.TabIndex = 3
        Me.btnSeleccion1.Text = "Deseleccionar Todas las Sucursales"
        '
        'btnSeleccion2
        '
        Me.btnSeleccion2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccion2.Location = New System.Drawing.Point(8, 192)
        Me.btnSeleccion2.Name = "btnSeleccion2"
        Me.btnSeleccion2.Size = New System.Drawing.Size(232, 23)
        Me.btnSeleccion2.TabIndex = 9
        Me.btnSeleccion2.Text = "Seleccionar Todas las Opciones"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel1.Location = New System.Drawing.Point(8, 112)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(304, 4)
        Me.Panel1.TabIndex = 14
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Location = New System.Drawing.Point(-1, 24)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(304, 8)
        Me.Panel2.TabIndex = 15
        '
        'Panel5
        '
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel5.Location = New System.Drawing.Point(319, 48)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(4, 309)
        Me.Panel5.TabIndex = 98
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(264, 8)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(198, 17)
        Me.Label7.TabIndex = 119
        Me.Label7.Text = "Seleccione el tipo de Trabajador:"
        '
        'chklTrabajadores
        '
        Me.chklTrabajadores.CheckOnClick = True
        Me.chklTrabajadores.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chklTrabajadores.Location = New System.Drawing.Point(264, 32)
        Me.chklTrabajadores.Name = "chklTrabajadores"
        Me.chklTrabajadores.Size = New System.Drawing.Size(184, 154)
        Me.chklTrabajadores.TabIndex = 10
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(15, 12)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(80, 17)
        Me.Label12.TabIndex = 116
        Me.Label12.Text = "Agrupar por:"
        '
        'cmbAgrupacion
        '
        Me.cmbAgrupacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAgrupacion.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbAgrupacion.ItemHeight = 14
        Me.cmbAgrupacion.Location = New System.Drawing.Point(96, 8)
        Me.cmbAgrupacion.Name = "cmbAgrupacion"
        Me.cmbAgrupacion.Size = New System.Drawing.Size(128, 22)
        Me.cmbAgrupacion.TabIndex = 6
        '
        'chklConceptos
        '
        Me.chklConceptos.CheckOnClick = True
        Me.chklConceptos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chklConceptos.Location = New System.Drawing.Point(8, 32)
        Me.chklConceptos.Name = "chklConceptos"
        Me.chklConceptos.Size = New System.Drawing.Size(232, 154)
        Me.chklConceptos.TabIndex = 8
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(32, 8)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(184, 17)
        Me.Label10.TabIndex = 118
        Me.Label10.Text = "Seleccione el (las) Opcion(es):"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnSeleccion3
        '
        Me.btnSeleccion3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccion3.Location = New System.Drawing.Point(264, 192)
        Me.btnSeleccion3.Name = "btnSeleccion3"
        Me.btnSeleccion3.Size = New System.Drawing.Size(184, 23)
        Me.btnSeleccion3.TabIndex = 11
        Me.btnSeleccion3.Text = "Seleccionar Todo"
        '
        'pnlAgrupacion
        '
        Me.pnlAgrupacion.Controls.Add(Me.Label12)
        Me.pnlAgrupacion.Controls.Add(Me.cmbAgrupacion)
        Me.pnlAgrupacion.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlAgrupacion.Location = New System.Drawing.Point(560, 73)
        Me.pnlAgrupacion.Name = "pnlAgrupacion"
        Me.pnlAgrupacion.Size = New System.Drawing.Size(230, 40)
        Me.pnlAgrupacion.TabIndex = 5
        '
        'pnlCombos
        '
        Me.pnlCombos.Controls.Add(Me.Label7)
        Me.pnlCombos.Controls.Add(Me.chklTrabajadores)
        Me.pnlCombos.Controls.Add(Me.btnSeleccion3)
        Me.pnlCombos.Controls.Add(Me.Label10)
        Me.pnlCombos.Controls.Add(Me.chklConceptos)
        Me.pnlCombos.Controls.Add(Me.btnSeleccion2)
        Me.pnlCombos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlCombos.Location = New System.Drawing.Point(331, 144)
        Me.pnlCombos.Name = "pnlCombos"
        Me.pnlCombos.Size = New System.Drawing.Size(452, 217)
        Me.pnlCombos.TabIndex = 7
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel3.Controls.Add(Me.Panel4)
        Me.Panel3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel3.Location = New System.Drawing.Point(8, 328)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(304, 4)
        Me.Panel3.TabIndex = 99
        Me.Panel3.Visible = False
        '
        'Panel4
        '
        Me.Panel4.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Location = New System.Drawing.Point(-1, 24)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(304, 8)
        Me.Panel4.TabIndex = 15
        '
        'cmbNivel
        '
        Me.cmbNivel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNivel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbNivel.Items.AddRange(New Object() {"Empresa", "Sucursal"})
        Me.cmbNivel.Location = New System.Drawing.Point(112, 336)
        Me.cmbNivel.Name = "cmbNivel"
        Me.cmbNivel.Size = New System.Drawing.Size(144, 22)
        Me.cmbNivel.TabIndex = 4
        Me.cmbNivel.Visible = False
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(56, 336)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(42, 17)
        Me.Label3.TabIndex = 101
        Me.Label3.Text = "Nivel :"
        Me.Label3.Visible = False
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(336, 51)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(77, 16)
        Me.Label4.TabIndex = 103
        Me.Label4.Text = "Tipo Nomina:"
        '
        'cmbTipoNomina
        '
        Me.cmbTipoNomina.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoNomina.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbTipoNomina.Location = New System.Drawing.Point(424, 48)
        Me.cmbTipoNomina.Name = "cmbTipoNomina"
        Me.cmbTipoNomina.Size = New System.Drawing.Size(152, 22)
        Me.cmbTipoNomina.TabIndex = 104
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(338, 84)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(56, 16)
        Me.Label5.TabIndex = 105
        Me.Label5.Text = "Periodo:"
        '
        'cmbPeriodos
        '
        Me.cmbPeriodos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPeriodos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbPeriodos.Location = New System.Drawing.Point(424, 80)
        Me.cmbPeriodos.Name = "cmbPeriodos"
        Me.cmbPeriodos.Size = New System.Drawing.Size(121, 22)
        Me.cmbPeriodos.TabIndex = 106
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(608, 51)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(64, 16)
        Me.Label6.TabIndex = 107
        Me.Label6.Text = "Operacion:"
        '
        'cmbOperacion
        '
        Me.cmbOperacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOperacion.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbOperacion.Items.AddRange(New Object() {"Calculada", "Cancelada", "Ambas"})
        Me.cmbOperacion.Location = New System.Drawing.Point(680, 48)
        Me.cmbOperacion.Name = "cmbOperacion"
        Me.cmbOperacion.Size = New System.Drawing.Size(104, 22)
        Me.cmbOperacion.TabIndex = 108
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(339, 114)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(72, 16)
        Me.Label8.TabIndex = 109
        Me.Label8.Text = "Importes:"
        '
        'cmbImportes
        '
        Me.cmbImportes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbImportes.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbImportes.Items.AddRange(New Object() {"Todos", "Netos a Pagar", "En Cero", "Negativos"})
        Me.cmbImportes.Location = New System.Drawing.Point(424, 112)
        Me.cmbImportes.Name = "cmbImportes"
        Me.cmbImportes.Size = New System.Drawing.Size(121, 22)
        Me.cmbImportes.TabIndex = 110
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(10, 11)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(62, 16)
        Me.Label9.TabIndex = 111
        Me.Label9.Text = "Empresa"
        '
        'cmbEmpresa
        '
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.Location = New System.Drawing.Point(80, 9)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Size = New System.Drawing.Size(656, 22)
        Me.cmbEmpresa.TabIndex = 112
        '
        'Panel6
        '
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel6.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel6.Location = New System.Drawing.Point(8, 39)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(776, 4)
        Me.Panel6.TabIndex = 113
        '
        'CTRL_PREFILTRO2EMP_TN
        '
        Me.Controls.Add(Me.Panel6)
        Me.Controls.Add(Me.cmbEmpresa)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.cmbImportes)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.cmbOperacion)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.cmbPeriodos)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.cmbTipoNomina)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmbNivel)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.pnlAgrupacion)
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnSeleccion1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.chklSucursales)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chklCompanias)
        Me.Controls.Add(Me.pnlCombos)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "CTRL_PREFILTRO2EMP_TN"
        Me.Size = New System.Drawing.Size(792, 360)
        Me.Panel1.ResumeLayout(False)
        Me.pnlAgrupacion.ResumeLayout(False)
        Me.pnlCombos.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
