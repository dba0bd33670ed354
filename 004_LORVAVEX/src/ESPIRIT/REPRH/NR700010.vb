' Imports one of 27 catalogues from a file into database tables, one catalogue at a time, through
' three buttons that each dispatch on the catalogue combo's index. Abrir runs the catalogue's load
' routine, Revisar optionally warns about existing rows and then runs its review routine, and
' Importar runs its import routine and then empties the grid and the shared table. The normal
' order is Abrir, then Revisar, then Importar; catalogue 26, and catalogue 8 with the Remplazar
' operation, go straight from Abrir to Importar. The three Select Case blocks, the dt table and
' TableStyle1 are the state the handlers share, and the button enabled flags enforce the order.
Imports System.Data.SqlClient
Imports System.Data.Odbc
Namespace ESPIRIT.REPRH
Partial Public Class NR700010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared result table for whichever catalogue is loaded; its name is what
    ''' TableStyle1.MappingName matches. Importar empties both its rows and its columns, so it holds
    ''' one catalogue's data at a time.
    ''' </summary>
    Private dt As DataTable = New DataTable("Resultado")
    ''' <summary>
    ''' Grid style shared by every catalogue; its column styles are cleared after each import so the
    ''' next catalogue's columns do not mix with the last one's.
    ''' </summary>
    Private TableStyle1 As DataGridTableStyle = New DataGridTableStyle

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The controls are declared WithEvents so the Handles clauses on the click and load handlers
    ''' below can attach to them.
    ''' </summary>
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtarchivo As System.Windows.Forms.TextBox
    Friend WithEvents DataGrid1 As System.Windows.Forms.DataGrid
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents btnexportar As System.Windows.Forms.Button
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblTitulo As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents pbar As System.Windows.Forms.ProgressBar
    Friend WithEvents lblcargando As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbCatalogo As System.Windows.Forms.ComboBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmbOperacion As System.Windows.Forms.ComboBox
    Friend WithEvents btnRevisar As System.Windows.Forms.Button
    Friend WithEvents chkAplicaRef As System.Windows.Forms.CheckBox
    Friend WithEvents chkForzar As System.Windows.Forms.CheckBox
    Friend WithEvents chkResAnt As System.Windows.Forms.CheckBox
    Friend WithEvents chkAfectar As System.Windows.Forms.CheckBox

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NR700010))
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtarchivo = New System.Windows.Forms.TextBox()
        Me.DataGrid1 = New System.Windows.Forms.DataGrid()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.btnexportar = New System.Windows.Forms.Button()
        Me.btnSalir = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblTitulo = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnRevisar = New System.Windows.Forms.Button()
        Me.lblcargando = New System.Windows.Forms.Label()
        Me.pbar = New System.Windows.Forms.ProgressBar()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.chkResAnt = New System.Windows.Forms.CheckBox()
        Me.chkForzar = New System.Windows.Forms.CheckBox()
        Me.chkAplicaRef = New System.Windows.Forms.CheckBox()
        Me.chkAfectar = New System.Windows.Forms.CheckBox()
        Me.cmbOperacion = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmbCatalogo = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(8, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(49, 14)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Archivo"
        '
        'txtarchivo
        '
        Me.txtarchivo.BackColor = System.Drawing.Color.White
        Me.txtarchivo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtarchivo.Location = New System.Drawing.Point(72, 38)
        Me.txtarchivo.Name = "txtarchivo"
        Me.txtarchivo.ReadOnly = True
        Me.txtarchivo.Size = New System.Drawing.Size(504, 20)
        Me.txtarchivo.TabIndex = 0
        '
        'DataGrid1
        '
        Me.DataGrid1.AlternatingBackColor = System.Drawing.Color.Lavender
        Me.DataGrid1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DataGrid1.BackgroundColor = System.Drawing.Color.LightGray
        Me.DataGrid1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGrid1.CaptionBackColor = System.Drawing.Color.LightSteelBlue
        Me.DataGrid1.CaptionForeColor = System.Drawing.Color.MidnightBlue
        Me.DataGrid1.CaptionText = "Percepciones y Deducciones"
        Me.DataGrid1.CaptionVisible = False
        Me.DataGrid1.DataMember = ""
        Me.DataGrid1.Enabled = False
        Me.DataGrid1.FlatMode = True
        Me.DataGrid1.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.DataGrid1.ForeColor = System.Drawing.Color.MidnightBlue
        Me.DataGrid1.GridLineColor = System.Drawing.Color.MidnightBlue
        Me.DataGrid1.HeaderBackColor = System.Drawing.Color.MidnightBlue
        Me.DataGrid1.HeaderFont = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.DataGrid1.HeaderForeColor = System.Drawing.Color.WhiteSmoke
        Me.DataGrid1.LinkColor = System.Drawing.Color.Teal
        Me.DataGrid1.Location = New System.Drawing.Point(8, 198)
        Me.DataGrid1.Name = "DataGrid1"
        Me.DataGrid1.ParentRowsBackColor = System.Drawing.Color.Gainsboro
        Me.DataGrid1.ParentRowsForeColor = System.Drawing.Color.MidnightBlue
        Me.DataGrid1.ReadOnly = True
        Me.DataGrid1.SelectionBackColor = System.Drawing.Color.CadetBlue
        Me.DataGrid1.SelectionForeColor = System.Drawing.Color.WhiteSmoke
        Me.DataGrid1.Size = New System.Drawing.Size(584, 264)
        Me.DataGrid1.TabIndex = 5
        '
        'btnAceptar
        '
        Me.btnAceptar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAceptar.Location = New System.Drawing.Point(8, 8)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(72, 24)
        Me.btnAceptar.TabIndex = 6
        Me.btnAceptar.Text = "Abrir"
        '
        'btnexportar
        '
        Me.btnexportar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnexportar.Location = New System.Drawing.Point(164, 8)
        Me.btnexportar.Name = "btnexportar"
        Me.btnexportar.Size = New System.Drawing.Size(72, 24)
        Me.btnexportar.TabIndex = 8
        Me.btnexportar.Text = "Importar"
        '
        'btnSalir
        '
        Me.btnSalir.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSalir.Image = CType(resources.GetObject("btnSalir.Image"), System.Drawing.Image)
        Me.btnSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSalir.Location = New System.Drawing.Point(8, 7)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(96, 32)
        Me.btnSalir.TabIndex = 11
        Me.btnSalir.Text = "Salir"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.RoyalBlue
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.Controls.Add(Me.lblTitulo)
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(584, 32)
        Me.Panel1.TabIndex = 25
        '
        'lblTitulo
        '
        Me.lblTitulo.AutoSize = True
        Me.lblTitulo.BackColor = System.Drawing.Color.Transparent
        Me.lblTitulo.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitulo.ForeColor = System.Drawing.Color.White
        Me.lblTitulo.Location = New System.Drawing.Point(168, 5)
        Me.lblTitulo.Name = "lblTitulo"
        Me.lblTitulo.Size = New System.Drawing.Size(237, 22)
        Me.lblTitulo.TabIndex = 0
        Me.lblTitulo.Text = "IMPORTAR CATALOGOS"
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.btnRevisar)
        Me.Panel2.Controls.Add(Me.lblcargando)
        Me.Panel2.Controls.Add(Me.pbar)
        Me.Panel2.Controls.Add(Me.btnexportar)
        Me.Panel2.Controls.Add(Me.btnAceptar)
        Me.Panel2.Location = New System.Drawing.Point(8, 151)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(385, 40)
        Me.Panel2.TabIndex = 28
        '
        'btnRevisar
        '
        Me.btnRevisar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRevisar.Location = New System.Drawing.Point(86, 8)
        Me.btnRevisar.Name = "btnRevisar"
        Me.btnRevisar.Size = New System.Drawing.Size(72, 24)
        Me.btnRevisar.TabIndex = 14
        Me.btnRevisar.Text = "Revisar"
        '
        'lblcargando
        '
        Me.lblcargando.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblcargando.Location = New System.Drawing.Point(248, 0)
        Me.lblcargando.Name = "lblcargando"
        Me.lblcargando.Size = New System.Drawing.Size(72, 13)
        Me.lblcargando.TabIndex = 13
        Me.lblcargando.Text = "Cargando ..."
        Me.lblcargando.Visible = False
        '
        'pbar
        '
        Me.pbar.Location = New System.Drawing.Point(248, 16)
        Me.pbar.Name = "pbar"
        Me.pbar.Size = New System.Drawing.Size(128, 16)
        Me.pbar.Step = 1
        Me.pbar.TabIndex = 12
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.chkResAnt)
        Me.Panel4.Controls.Add(Me.chkForzar)
        Me.Panel4.Controls.Add(Me.chkAplicaRef)
        Me.Panel4.Controls.Add(Me.chkAfectar)
        Me.Panel4.Controls.Add(Me.cmbOperacion)
        Me.Panel4.Controls.Add(Me.Label5)
        Me.Panel4.Controls.Add(Me.cmbCatalogo)
        Me.Panel4.Controls.Add(Me.Label1)
        Me.Panel4.Controls.Add(Me.txtarchivo)
        Me.Panel4.Controls.Add(Me.Label2)
        Me.Panel4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel4.Location = New System.Drawing.Point(8, 48)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(584, 96)
        Me.Panel4.TabIndex = 30
        '
        'chkResAnt
        '
        Me.chkResAnt.AutoSize = True
        Me.chkResAnt.Location = New System.Drawing.Point(247, 67)
        Me.chkResAnt.Name = "chkResAnt"
        Me.chkResAnt.Size = New System.Drawing.Size(137, 18)
        Me.chkResAnt.TabIndex = 10
        Me.chkResAnt.Text = "Respeta Antiguedad"
        Me.chkResAnt.UseVisualStyleBackColor = True
        '
        'chkForzar
        '
        Me.chkForzar.AutoSize = True
        Me.chkForzar.Location = New System.Drawing.Point(250, 67)
        Me.chkForzar.Name = "chkForzar"
        Me.chkForzar.Size = New System.Drawing.Size(136, 18)
        Me.chkForzar.TabIndex = 9
        Me.chkForzar.Text = "Forzar Trabajadores"
        Me.chkForzar.UseVisualStyleBackColor = True
        '
        'chkAplicaRef
        '
        Me.chkAplicaRef.AutoSize = True
        Me.chkAplicaRef.Location = New System.Drawing.Point(387, 68)
        Me.chkAplicaRef.Name = "chkAplicaRef"
        Me.chkAplicaRef.Size = New System.Drawing.Size(169, 18)
        Me.chkAplicaRef.TabIndex = 8
        Me.chkAplicaRef.Text = "Aplica Referencia Cruzada"
        Me.chkAplicaRef.UseVisualStyleBackColor = True
        '
        'chkAfectar
        '
        Me.chkAfectar.Location = New System.Drawing.Point(387, 69)
        Me.chkAfectar.Name = "chkAfectar"
        Me.chkAfectar.Size = New System.Drawing.Size(173, 16)
        Me.chkAfectar.TabIndex = 7
        Me.chkAfectar.Text = "Afectar Sueldos en Kardex Trabajador"
        Me.chkAfectar.Visible = False
        '
        'cmbOperacion
        '
        Me.cmbOperacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOperacion.Items.AddRange(New Object() {"Carga Inicial", "Complemento", "Remplazar"})
        Me.cmbOperacion.Location = New System.Drawing.Point(72, 66)
        Me.cmbOperacion.Name = "cmbOperacion"
        Me.cmbOperacion.Size = New System.Drawing.Size(168, 22)
        Me.cmbOperacion.TabIndex = 6
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(8, 68)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(64, 16)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "Operacion"
        '
        'cmbCatalogo
        '
        Me.cmbCatalogo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCatalogo.Items.AddRange(New Object() {"1.  Grupos", "2.  Empresas", "3.  Frecuencias de Pago", "4.  Registros Patronales", "5.  Sucursales", "6.  Centros de Costos", "7.  Divisiones", "8.  Departamentos", "9.  Factores de Integracion", "10. Puestos", "11. Turnos", "12. Trabajadores", "13. Movimientos Afiliatorios", "14. Historial Sucursal / Departamento / Puesto", "15. Ausentismos", "16. Incapacidades", "17. Vacaciones", "18. Historial Infonavit", "19. Saldos", "20. Acumulados Mensuales", "21. Finiquitos", "22. Cursos de Capacitacion", "23. Instructores de Capacitacion", "24. Relacion Instructores - Cursos", "25. Programacion de Cursos", "26. Relacion ProgramacionCurso - Trabajadores", "27. Trabajadores - Carga Integral"})
        Me.cmbCatalogo.Location = New System.Drawing.Point(72, 7)
        Me.cmbCatalogo.Name = "cmbCatalogo"
        Me.cmbCatalogo.Size = New System.Drawing.Size(332, 22)
        Me.cmbCatalogo.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 16)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Catalogo"
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.btnSalir)
        Me.Panel3.Location = New System.Drawing.Point(480, 469)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(112, 48)
        Me.Panel3.TabIndex = 31
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Black
        Me.Label3.Location = New System.Drawing.Point(8, 472)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(184, 16)
        Me.Label3.TabIndex = 32
        Me.Label3.Text = "Cargando Linea : 0"
        Me.Label3.Visible = False
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(399, 163)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(184, 16)
        Me.Label4.TabIndex = 33
        Me.Label4.Text = "Registros leidos : "
        '
        'NR700010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(600, 528)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.DataGrid1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NR700010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NR700010"
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Puts the screen in its starting state: first catalogue and Carga Inicial selected, option
    ''' boxes hidden, and only Abrir and Revisar usable.
    ''' </summary>
    Private Sub NR700010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim aut As String = Global.LORVAVEX.My.Application.Info.Copyright.ToString.Trim

        ' Starts both combos on their first item, so the dispatchers in the click handlers always
        ' see a valid index.
        cmbCatalogo.SelectedIndex = 0
        cmbOperacion.SelectedIndex = 0
        ' The option check boxes start hidden and unchecked, so any code that reads them sees
        ' False until something shows them.
        chkAplicaRef.Visible = False
        chkAplicaRef.Checked = False
        chkForzar.Visible = False
        chkForzar.Checked = False
        chkAfectar.Visible = False
        ' Importar stays disabled until a load or review path enables it.
        btnexportar.Enabled = False

        ' The style only applies when MappingName equals the bound table's name.
        TableStyle1.MappingName = dt.TableName
        TableStyle1.AlternatingBackColor = Color.GhostWhite
        TableStyle1.BackColor = Color.GhostWhite
        TableStyle1.ForeColor = Color.MidnightBlue
        TableStyle1.GridLineColor = Color.RoyalBlue
        TableStyle1.HeaderBackColor = Color.MidnightBlue
        TableStyle1.HeaderFont = New Font("Tahoma", 8, FontStyle.Bold)
        TableStyle1.HeaderForeColor = Color.Lavender
        TableStyle1.LinkColor = Color.Teal
        TableStyle1.SelectionBackColor = Color.MediumSlateBlue
        TableStyle1.SelectionForeColor = Color.White

    End Sub

    ''' <summary>
    ''' Abrir: runs the load routine for the selected catalogue, then decides whether the next step
    ''' is Revisar or Importar.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        ' Revisar is off while the load routine runs and is switched back on once it returns.
        btnRevisar.Enabled = False

        ' Each index is the combo item's position minus one (index 7 is "8.  Departamentos"). The
        ' same numbering drives the Select Case blocks in btnexportar_Click and btnRevisar_Click,
        ' so reordering the items means changing all three.
        Select Case cmbCatalogo.SelectedIndex

            Case 0 : Cargar_CatGrupos()
            Case 1 : Cargar_CatEmpresa()
            Case 2 : Cargar_FrecuenciaPago()
            Case 3 : Cargar_RegPatronal()
            Case 4 : Cargar_Sucursales()
            Case 5 : Cargar_CenCostos()
            Case 6 : Cargar_Divisiones()
            Case 7 : Cargar_Deptos()
            Case 8 : Cargar_Factores()
            Case 9 : Cargar_Puestos()
            Case 10 : Cargar_Turnos()
            Case 11 : Cargar_Trabajadores()
            Case 12 : Cargar_Movimientos_Afiliatorios()
            Case 13 : Cargar_HistorialSDP()
            Case 14 : Cargar_RegistroAusentismos()
            Case 15 : Cargar_RegistroIncapacidades()
            Case 16 : Cargar_RegistroVacaciones()
            Case 17 : Cargar_HistInfonavit()
            Case 18 : Cargar_Saldos()
            Case 19 : Cargar_Acumulados()
            Case 20 : Cargar_Finiquitos()
            Case 21 : Cargar_Cursos()
            Case 22 : Cargar_Intructores()
            Case 23 : Cargar_RelacionInstCurso()
            Case 24 : Cargar_ProgramacionCurso()
            Case 25 : Cargar_RelacionProgTrabajadores()
            Case 26 : Cargar_Trabajadores_Integral()

        End Select

        ' Review is re-enabled after any load, except for the cases below, which import without
        ' it.
        btnRevisar.Enabled = True

        ' Index 26 (Trabajadores - Carga Integral), and index 8 (Factores) with operation 2
        ' (Remplazar), skip the review step. Importar is enabled right after the file is opened.
        If cmbCatalogo.SelectedIndex = 26 Or (cmbCatalogo.SelectedIndex = 8 And cmbOperacion.SelectedIndex = 2) Then
            ' For example, Factores with Complemento (indexes 8 and 1) fails the And test and
            ' keeps the review path. Both sides of Or and And are always evaluated here, which
            ' does no harm because they are plain index comparisons.
            btnRevisar.Enabled = False
            btnexportar.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Importar: runs the import routine for the selected catalogue, then resets the grid, the
    ''' table and the counter for the next file.
    ''' </summary>
    Private Sub btnexportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnexportar.Click

        ' Buttons are disabled during the import so no other action can start while it runs.
        Label3.Visible = True
        btnSalir.Enabled = False
        btnAceptar.Enabled = False
        btnexportar.Enabled = False


        ' The same index as in Abrir picks the routine, so the import always matches the catalogue
        ' that was loaded, provided the combo was not changed in between.
        Select Case cmbCatalogo.SelectedIndex

            Case 0 : Exportar_CatGrupos()
            Case 1 : Exportar_CatEmpresa()
            Case 2 : Exportar_FrecuenciaPago()
            Case 3 : Exportar_RegPatronal()
            Case 4 : Exportar_Sucursales()
            Case 5 : Exportar_CenCostos()
            Case 6 : Exportar_Divisiones()
            Case 7 : Exportar_Deptos()
            Case 8 : Exportar_Factores()
            Case 9 : Exportar_Puestos()
            Case 10 : Exportar_Turnos()
            Case 11 : Exportar_Trabajadores()
            Case 12 : Exportar_Movimientos_Afiliatorios()
            Case 13 : Exportar_HistorialesSDP()
            Case 14 : Exportar_RegistroAusentismos()
            Case 15 : Exportar_RegistroIncapacidades()
            Case 16 : Exportar_RegistroVacaciones()
            Case 17 : Exportar_HistInfonavit()
            Case 18 : Exportar_Saldos()
            Case 19 : Exportar_Acumulados()
            Case 20 : Exportar_Finiquitos()
            Case 21 : Exportar_Cursos()
            Case 22 : Exportar_Instructores()
            Case 23 : Exportar_RelacionInstCurso()
            Case 24 : Exportar_ProgramacionCurso()
            Case 25 : Exportar_RelacionProgTrabajadores()
            Case 26 : Exportar_Trabajadores_Integral()

        End Select

        ' Only Salir and Abrir come back on. Importar stays off, so another import needs a new
        ' Abrir (and a review where it applies).
        btnSalir.Enabled = True
        btnAceptar.Enabled = True

        ' The grid is unbound before the table loses its rows and columns. The next catalogue has
        ' a different column layout, and clearing the column styles lets it build its own.
        DataGrid1.Enabled = False
        DataGrid1.DataSource = Nothing

        ' After an import the loaded data is discarded, so importing again requires reopening the
        ' file.
        dt.Clear()

        ' Clear drops the rows and Columns.Clear drops the schema, leaving an empty table with no
        ' columns that the next load routine can define from scratch.
        dt.Columns.Clear()

        TableStyle1.GridColumnStyles.Clear()

        ' Resets the counter to match the now-empty table.
        Label4.Text = "Registros leidos : 0"

        ' Lets the cleared grid and the reset counter repaint before the handler returns.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Revisar: checks the target table for existing rows when the operation is Carga Inicial, asks
    ''' for confirmation if there are any, and then runs the catalogue's review routine.
    ''' </summary>
    Private Sub btnRevisar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRevisar.Click

        btnSalir.Enabled = False
        btnAceptar.Enabled = False
        btnexportar.Enabled = False

        ' Set for every index from 0 to 26 by the Select Case below, so it is never empty when it
        ' reaches the row check.
        Dim tmpTabla As String
        ' Starts False as a Boolean default, so the review runs only when one of the paths below
        ' sets it True.
        Dim tmpValida As Boolean

        ' Picks the table whose existing rows trigger the overwrite warning. Some catalogues share
        ' a table: 21 and 23 use dbENC_CURSOS, 24 and 25 use dbENC_PROGRA, and 11 and 26 use
        ' dbENC77.
        Select Case cmbCatalogo.SelectedIndex
            Case 0
                tmpTabla = "dbCAT_GRUPOS"
            Case 1
                tmpTabla = "dbENC102"
            Case 2
                tmpTabla = "dbENC46"
            Case 3
                tmpTabla = "dbENC128"
            Case 4
                tmpTabla = "dbENC7"
            Case 5
                tmpTabla = "dbENC1"
            Case 6
                tmpTabla = "dbDIVISIONES"
            Case 7
                tmpTabla = "dbENC2"
            Case 8
                tmpTabla = "dbENC4"
            Case 9
                tmpTabla = "dbENC5"
            Case 10
                tmpTabla = "dbHORARIO"
            Case 11
                tmpTabla = "dbENC77"
            Case 12
                tmpTabla = "dbENC89"
            Case 13
                tmpTabla = "dbENC121"
            Case 14
                tmpTabla = "dbENC97"

            Case 15
                tmpTabla = "dbTRABINCA"
            Case 16
                tmpTabla = "dbTRABVACA"
            Case 17
                tmpTabla = "dbINFONAVIT_HIST"
            Case 18
                tmpTabla = "dbTRABPRESTAMO"
            Case 19
                tmpTabla = "dbTRABACUM_M"

            Case 20
                tmpTabla = "dbFINIQUITOS"
            Case 21
                tmpTabla = "dbENC_CURSOS"
            Case 22
                tmpTabla = "dbINSTRUCTORES"
            Case 23
                tmpTabla = "dbENC_CURSOS"
            Case 24
                tmpTabla = "dbENC_PROGRA"
            Case 25
                tmpTabla = "dbENC_PROGRA"
            Case 26
                tmpTabla = "dbENC77"


        End Select

        ' Only Carga Inicial (index 0) checks for existing rows and asks before continuing. The
        ' default button is No, so pressing Enter cancels.
        If cmbOperacion.SelectedIndex = 0 Then
            ' ValidaExisteRegistros receives the table chosen above, and a True result is what
            ' brings up the overwrite prompt.
            If CLS_CATALOGOS.ValidaExisteRegistros(tmpTabla) Then
                ' Mid from position 5 drops the numbering prefix: "8.  Departamentos" and "10.
                ' Puestos" both lose their first four characters, giving "Departamentos" and
                ' "Puestos".
                If MessageBox.Show("Existen Registros en <" & Mid(cmbCatalogo.Text.Trim, 5, 50) & ">" & vbCrLf & "Si Continua se Perderan Registros ... Desea Continuar ?", "Importar Catalogos", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                    tmpValida = True
                Else
                    ' When the user answers No, only Salir and Abrir come back on. Importar stays
                    ' off, and Revisar was never disabled in this handler, so the user can review
                    ' again or open another file.
                    tmpValida = False
                    btnSalir.Enabled = True
                    btnAceptar.Enabled = True
                End If
            Else
                ' The table has no rows, so Carga Inicial goes ahead without asking.
                tmpValida = True
            End If
        End If

        ' Complemento and Remplazar go on to review without checking for existing rows.
        If cmbOperacion.SelectedIndex = 1 Or cmbOperacion.SelectedIndex = 2 Then
            tmpValida = True
        End If


        ' tmpValida is only set True by the paths above. When the user answers No, nothing is
        ' reviewed.
        If tmpValida = True Then


            ' Index 26 has no review step here; its import is enabled directly from Abrir.
            Select Case cmbCatalogo.SelectedIndex

                Case 0 : Revisar_CatGrupos()
                Case 1 : Revisar_CatEmpresa()
                Case 2 : Revisar_FrecuenciaPago()
                Case 3 : Revisar_RegPatronal()
                Case 4 : Revisar_Sucursales()
                Case 5 : Revisar_CenCostos()
                Case 6 : Revisar_Divisiones()
                Case 7 : Revisar_Deptos()
                Case 8 : Revisar_Factores()
                Case 9 : Revisar_Puestos()
                Case 10 : Revisar_Turnos()
                Case 11 : Revisar_Trabajadores()
                Case 12 : Revisar_Movimientos_Afiliatorios()
                Case 13 : Revisar_HistorialesSDP()
                Case 14 : Revisar_RegistroAusentismos()
                Case 15 : Revisar_RegistroIncapacidades()
                Case 16 : Revisar_RegistroVacaciones()
                Case 17 : Revisar_HistInfonavit()
                Case 18 : Revisar_Saldos()
                Case 19 : Revisar_Acumulados()
                Case 20 : Revisar_Finiquitos()
                Case 21 : Revisar_Cursos()
                Case 22 : Revisar_Instructores()
                Case 23 : Revisar_RelacionInstCurso()
                Case 24 : Revisar_ProgramacionCurso()
                Case 25 : Revisar_RelacionProgTrabajadores()

            End Select

            ' Importar is not switched on here; it stays in whatever state the review routine left
            ' it.
            btnSalir.Enabled = True
            btnAceptar.Enabled = True

        End If

    End Sub

    ''' <summary>
    ''' Closes the screen by disposing the form and its controls. Nothing asks for confirmation,
    ''' even when a file has been loaded but not imported.
    ''' </summary>
    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click

        Dispose()

    End Sub

End Class
End Namespace
