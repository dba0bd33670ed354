Namespace ESPIRIT.REPRH
Partial Public Class NR720010

    ''' <summary>
    ''' The layout of the catalog transfer: the catalog and the companies it goes from and to on top,
    ''' the rows the transfer gives in the grid, the workbook they are written to and the buttons
    ''' below.
    ''' </summary>
    Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblTitulo = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbCatalogo = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmbEmpresaOri = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cmbEmpresaDes = New System.Windows.Forms.ComboBox()
        Me.chkMismaEmp = New System.Windows.Forms.CheckBox()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmbPersonal = New System.Windows.Forms.ComboBox()
        Me.chkReclaTrab = New System.Windows.Forms.CheckBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.DataGrid1 = New System.Windows.Forms.DataGrid()
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtarchivo = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnexportar = New System.Windows.Forms.Button()
        Me.btnExcel = New System.Windows.Forms.Button()
        Me.btnSalir = New System.Windows.Forms.Button()
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()

        Me.Panel1.BackColor = System.Drawing.Color.RoyalBlue
        Me.Panel1.Controls.Add(Me.lblTitulo)
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Size = New System.Drawing.Size(584, 32)
        Me.lblTitulo.AutoSize = True
        Me.lblTitulo.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold)
        Me.lblTitulo.ForeColor = System.Drawing.Color.White
        Me.lblTitulo.Location = New System.Drawing.Point(160, 5)
        Me.lblTitulo.Text = "EXPORTAR CATALOGOS"

        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.cmbCatalogo, Me.Label6, Me.cmbEmpresaOri, Me.Label7, Me.cmbEmpresaDes, Me.chkMismaEmp})
        Me.Panel3.Location = New System.Drawing.Point(8, 48)
        Me.Panel3.Size = New System.Drawing.Size(584, 88)
        Me.Label1.Location = New System.Drawing.Point(8, 10)
        Me.Label1.Size = New System.Drawing.Size(104, 16)
        Me.Label1.Text = "Catalogo"
        Me.cmbCatalogo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCatalogo.Items.AddRange(New Object() {"1.  Frecuencias de Pago", "2.  Sucursales", "3.  Centros de Costos", "4.  Divisiones", "5.  Departamentos", "6.  Factores de Integracion", "7.  Puestos", "8.  Turnos", "9.  Trabajadores", "10. Movimientos Afiliatorios", "11. Historial Sucursal / Departamento / Puesto", "12. Ausentismos", "13. Incapacidades", "14. Vacaciones", "15. Historial Infonavit", "16. Saldos", "17. Acumulados Mensuales"})
        Me.cmbCatalogo.Location = New System.Drawing.Point(120, 6)
        Me.cmbCatalogo.Size = New System.Drawing.Size(320, 22)
        Me.Label6.Location = New System.Drawing.Point(8, 36)
        Me.Label6.Size = New System.Drawing.Size(104, 16)
        Me.Label6.Text = "Empresa Origen"
        Me.cmbEmpresaOri.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresaOri.Location = New System.Drawing.Point(120, 32)
        Me.cmbEmpresaOri.Size = New System.Drawing.Size(320, 22)
        Me.Label7.Location = New System.Drawing.Point(8, 62)
        Me.Label7.Size = New System.Drawing.Size(104, 16)
        Me.Label7.Text = "Empresa Destino"
        Me.cmbEmpresaDes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresaDes.Location = New System.Drawing.Point(120, 58)
        Me.cmbEmpresaDes.Size = New System.Drawing.Size(320, 22)
        Me.chkMismaEmp.Location = New System.Drawing.Point(456, 60)
        Me.chkMismaEmp.Size = New System.Drawing.Size(120, 20)
        Me.chkMismaEmp.Text = "Misma Empresa"

        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label4, Me.cmbPersonal, Me.chkReclaTrab})
        Me.Panel5.Location = New System.Drawing.Point(8, 144)
        Me.Panel5.Size = New System.Drawing.Size(584, 34)
        Me.Label4.Location = New System.Drawing.Point(8, 9)
        Me.Label4.Size = New System.Drawing.Size(104, 16)
        Me.Label4.Text = "Personal"
        Me.cmbPersonal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPersonal.Items.AddRange(New Object() {"Activo", "No Activo", "Ambos"})
        Me.cmbPersonal.Location = New System.Drawing.Point(120, 5)
        Me.cmbPersonal.Size = New System.Drawing.Size(160, 22)
        Me.chkReclaTrab.Location = New System.Drawing.Point(296, 7)
        Me.chkReclaTrab.Size = New System.Drawing.Size(200, 20)
        Me.chkReclaTrab.Text = "Reclasificar Trabajadores"

        Me.Panel4.Controls.Add(Me.DataGrid1)
        Me.Panel4.Location = New System.Drawing.Point(8, 186)
        Me.Panel4.Size = New System.Drawing.Size(584, 256)
        Me.DataGrid1.DataMember = ""
        Me.DataGrid1.Enabled = False
        Me.DataGrid1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGrid1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGrid1.TableStyles.Add(Me.DataGridTableStyle1)
        Me.DataGridTableStyle1.DataGrid = Me.DataGrid1
        Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText

        Me.Panel6.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label2, Me.txtarchivo, Me.Label3, Me.Label5})
        Me.Panel6.Location = New System.Drawing.Point(8, 448)
        Me.Panel6.Size = New System.Drawing.Size(584, 48)
        Me.Label2.Location = New System.Drawing.Point(8, 6)
        Me.Label2.Size = New System.Drawing.Size(56, 16)
        Me.Label2.Text = "Archivo"
        Me.txtarchivo.Location = New System.Drawing.Point(72, 2)
        Me.txtarchivo.Size = New System.Drawing.Size(504, 20)
        Me.Label3.Location = New System.Drawing.Point(8, 28)
        Me.Label3.Size = New System.Drawing.Size(240, 16)
        Me.Label3.Text = "Registros : 0"
        Me.Label5.Location = New System.Drawing.Point(256, 28)
        Me.Label5.Size = New System.Drawing.Size(320, 16)
        Me.Label5.Text = "Exportando ..."
        Me.Label5.Visible = False

        Me.Panel7.Controls.Add(Me.Panel2)
        Me.Panel7.Location = New System.Drawing.Point(8, 500)
        Me.Panel7.Size = New System.Drawing.Size(584, 48)
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnexportar, Me.btnExcel, Me.btnSalir})
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnexportar.Location = New System.Drawing.Point(264, 7)
        Me.btnexportar.Size = New System.Drawing.Size(96, 32)
        Me.btnexportar.Text = "Exportar"
        Me.btnExcel.Location = New System.Drawing.Point(368, 7)
        Me.btnExcel.Size = New System.Drawing.Size(96, 32)
        Me.btnExcel.Text = "Excel"
        Me.btnSalir.Location = New System.Drawing.Point(472, 7)
        Me.btnSalir.Size = New System.Drawing.Size(96, 32)
        Me.btnSalir.Text = "Salir"

        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(600, 556)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Panel1, Me.Panel3, Me.Panel5, Me.Panel4, Me.Panel6, Me.Panel7})
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "NR720010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NR720010"
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub
End Class
End Namespace
