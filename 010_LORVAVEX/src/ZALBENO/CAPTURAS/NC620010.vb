' Maintains a catalog of job positions per company and department. On load it fetches the
' companies allowed for the logged-in user, then the departments of the selected company, then
' that department's positions, shown in a read-only grid. The keys CveEmpresa, CveDepto and
' CvePuesto are shared by the filter methods and the button handlers. New and edit open NC620011
' as a modal dialog, delete goes through CLS_GENERAL and writes an audit entry, and every change
' reloads the catalogs and then restores the previous selection. The grid can also be exported to
' Excel through late-bound COM.
Imports System.Resources
Imports System.Data.SqlClient
Imports LORVAVEX.MODELO
Imports LORVAVEX.LOGICANEGOCIOS
Imports LORVAVEX.DATOS
Imports CrystalDecisions.CrystalReports.Engine
Namespace ZALBENO.CAPTURAS
Partial Public Class NC620010

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

#Region "Declaraciones"
    Private dtDEPARTAMENTOS As New DataTable
    Private dtEMPRESA As New DataTable
    Private dtPUESTOS As New DataTable
    Private bContinua As Boolean = True
    Private txtCurrent As TextBox
    ''' <summary>
    ''' Stays False until the first load completes, so the combo change handlers ignore the
    ''' SelectedIndexChanged events raised while the combos are first bound.
    ''' </summary>
    Private lcontinua As Boolean = False
    ''' <summary>
    ''' Key of the selected department. FiltraPuestos sets it, and the button handlers pass it on.
    ''' </summary>
    Private CveDepto As String
    Private CveEmpresa As String
    Private CvePuesto As String
    Private Operacion As String
    Private Clave_Concepto As String
    Private _usuario As String
    Private _descripcionBITA As String
    Private _desDepto As String
    Private _desPuesto As String
    ''' <summary>
    ''' Together with _ValorSelecD, holds the company and department chosen before a refresh.
    ''' TomaCatalogo rebinds the combos to their first item, and these values are assigned back
    ''' afterwards to restore what the user had chosen.
    ''' </summary>
    Private _ValorSelec As String
    Private _ValorSelecD As String
    Dim mDEPTOS As CLS_GENERAL
    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property
#End Region

#Region "Procedimientos"
    ''' <summary>
    ''' Order matters here: the column styles are added before any data is bound, and lcontinua
    ''' turns on only after the catalogs are loaded, so the combo events do not cascade during
    ''' loading.
    ''' </summary>
    Private Sub NC620010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Show()
            SetTableStyle_()
            SetCatalogosGenerales()
            lcontinua = True
        Catch ex As Exception
            MessageBox.Show("NC620010_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Disposing the form closes it.
        Dispose(True)
    End Sub

    Private Sub SetCatalogosGenerales()
        TomaCatalogo()
    End Sub

    Private Sub TomaCatalogo()
        Try
            ' Companies are filtered by the user's login. With none, every control that could act
            ' on data is disabled.
            dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
            If dtEMPRESA IsNot Nothing AndAlso dtEMPRESA.Rows.Count > 0 Then
                cmbEmpresa.DataSource = dtEMPRESA
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                cmbEmpresa.SelectedIndex = 0
                ' The first company key is read directly here because the change handler is
                ' suppressed during load.
                CveEmpresa = CStr(cmbEmpresa.SelectedValue)
                FiltraDeptos()
            Else
                cmbEmpresa.Enabled = False
                cmbDepartamentos.Enabled = False
                dgDatos.Enabled = False
                btnNuevo.Enabled = False
                btnEditar.Enabled = False
                btnBorrar.Enabled = False
                btnExcel.Enabled = False
            End If
        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try
    End Sub

    Private Sub FiltraDeptos()
        Try
            ' The "cve3" column becomes the department value, and FiltraPuestos reads it back as
            ' CveDepto.
            dtDEPARTAMENTOS = CLS_GENERAL.GetCatDepartamentos(CveEmpresa.Trim, "")
            If dtDEPARTAMENTOS IsNot Nothing AndAlso dtDEPARTAMENTOS.Rows.Count > 0 Then
                cmbDepartamentos.Enabled = True
                cmbDepartamentos.DataSource = dtDEPARTAMENTOS
                cmbDepartamentos.DisplayMember = "descripcion"
                cmbDepartamentos.ValueMember = "cve3"
                cmbDepartamentos.SelectedIndex = 0
                btnNuevo.Enabled = True
                btnEditar.Enabled = True
                btnBorrar.Enabled = True
                btnExcel.Enabled = True
                ' The Nuevo button is enabled whenever a department exists, even if it has no
                ' positions yet. FiltraPuestos only toggles edit, delete and export.
                FiltraPuestos()
            Else
                cmbDepartamentos.Enabled = False
                cmbDepartamentos.DataSource = Nothing
                dgDatos.Enabled = False
                dgDatos.DataSource = Nothing
                btnNuevo.Enabled = False
                btnEditar.Enabled = False
                btnBorrar.Enabled = False
                btnExcel.Enabled = False
            End If
        Catch ex As Exception
            MessageBox.Show("FiltraDeptos : " & ex.Message)
        End Try
    End Sub

    Private Sub FiltraPuestos()
        Try
            CveDepto = CStr(cmbDepartamentos.SelectedValue)
            _desDepto = cmbDepartamentos.Text.Trim
            ' Positions are filtered by both the company and the department key.
            dtPUESTOS = CLS_GENERAL.GetCatPuestos(CveEmpresa.Trim, CveDepto.Trim, "")
            If dtPUESTOS IsNot Nothing AndAlso dtPUESTOS.Rows.Count > 0 Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dtPUESTOS
                ' Highlights the first row so edit and delete have a current row to act on.
                dgDatos.Select(0)
                btnEditar.Enabled = True
                btnBorrar.Enabled = True
                btnExcel.Enabled = True

            Else
                dgDatos.Enabled = False
                dgDatos.DataSource = Nothing
                btnEditar.Enabled = False
                btnBorrar.Enabled = False
                btnExcel.Enabled = False
            End If
        Catch ex As Exception
            MessageBox.Show("FiltraPuestos : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds seven columns to the first table style on the grid. Each MappingName must match a
    ''' column name in the table returned by GetCatPuestos, or that column is not shown. The export
    ''' routine reuses these headers and mapping names.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            Dim tsGrid As DataGridTableStyle
            Dim teColum As DataGridTextBoxColumn
            dgDatos.AllowNavigation = True
            tsGrid = dgDatos.TableStyles(0)
            teColum = New DataGridTextBoxColumn()

            teColum.MappingName = "cve10"
            teColum.HeaderText = "Clave"
            teColum.Alignment = HorizontalAlignment.Left
            teColum.Width = 55
            tsGrid.GridColumnStyles.Add(teColum)

            teColum = New DataGridTextBoxColumn()
            teColum.MappingName = "txt6"
            teColum.HeaderText = "Descripcion"
            teColum.Alignment = HorizontalAlignment.Left
            teColum.Width = 235
            teColum.NullText = ""
            tsGrid.GridColumnStyles.Add(teColum)

            teColum = New DataGridTextBoxColumn()
            teColum.MappingName = "txt342"
            teColum.HeaderText = "Factor"
            teColum.Alignment = HorizontalAlignment.Left
            teColum.Width = 50
            teColum.NullText = ""
            tsGrid.GridColumnStyles.Add(teColum)

            teColum = New DataGridTextBoxColumn()
            teColum.MappingName = "num9"
            teColum.HeaderText = "Sueldo Base"
            teColum.Alignment = HorizontalAlignment.Right
            teColum.Width = 75
            teColum.NullText = ""
            ' The format groups thousands and keeps two decimals, so 12345.5 is shown as
            ' 12,345.50.
            teColum.Format = "##,###0.00"
            tsGrid.GridColumnStyles.Add(teColum)

            teColum = New DataGridTextBoxColumn()
            teColum.MappingName = "num10"
            teColum.HeaderText = "Plazas"
            teColum.Alignment = HorizontalAlignment.Right
            teColum.Width = 45
            teColum.Format = "##,###0"
            teColum.NullText = ""
            tsGrid.GridColumnStyles.Add(teColum)

            teColum = New DataGridTextBoxColumn()
            teColum.MappingName = "cuota_sindical"
            teColum.HeaderText = "Cuota Sindical"
            teColum.Alignment = HorizontalAlignment.Right
            teColum.Width = 83
            teColum.Format = "##,###0.000"
            ' Unlike the other columns, a null union fee is shown as 0 rather than blank.
            teColum.NullText = "0"
            tsGrid.GridColumnStyles.Add(teColum)

            teColum = New DataGridTextBoxColumn()
            teColum.MappingName = "OCUP_STPS"
            teColum.HeaderText = "Clave STPS"
            teColum.Alignment = HorizontalAlignment.Right
            teColum.Width = 88
            teColum.NullText = ""
            tsGrid.GridColumnStyles.Add(teColum)

            ' The grid is display-only. All changes go through the NC620011 dialog.
            tsGrid.ReadOnly = True
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the row under the grid's currency manager, which can differ from the first row after
    ''' sorting or navigation. It fills the position key and description used by edit, delete and
    ''' the audit text. With an empty table the previous values are kept.
    ''' </summary>
    Private Sub TomaValor()
        Try
            Dim dtDatos As DataTable = CType(dgDatos.DataSource, DataTable)
            If dtDatos IsNot Nothing AndAlso dtDatos.Rows.Count > 0 Then
                Dim drContabi As DataRow = CType(Me.dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current, DataRowView).Row
                CvePuesto = CStr(drContabi.Item("cve10"))
                _desPuesto = CStr(drContabi.Item("txt6"))
            End If
        Catch ex As Exception
            MessageBox.Show("TomaValor : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the dialog in "A" mode with an empty position key. After it closes, the catalogs are
    ''' reloaded and the saved company and department are reassigned. Those assignments fire the
    ''' combo handlers and refilter the grid.
    ''' </summary>
    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        Operacion = "A"
        _ValorSelec = CveEmpresa.Trim
        _ValorSelecD = CveDepto.Trim
        Dim frm As New NC620011
        With frm
            .Operacion = Operacion.Trim
            .CveEmpresa = CveEmpresa.Trim
            .cveDepto = CveDepto.Trim
            .cvePuesto = ""
            .usuario = gUSUARIO.Login
            .OrigenOperacion = "C"
        End With

        frm.ShowDialog()
        frm.Dispose()
        TomaCatalogo()
        cmbEmpresa.SelectedValue = _ValorSelec.Trim
        cmbDepartamentos.SelectedValue = _ValorSelecD.Trim
    End Sub

    ''' <summary>
    ''' Also runs on a grid double-click. It exits when nothing is bound.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick
        If dgDatos.DataSource Is Nothing Then Exit Sub
        TomaValor()
        Operacion = "E"
        _ValorSelec = CveEmpresa.Trim
        _ValorSelecD = CveDepto.Trim
        Dim frm As New NC620011
        With frm
            .Operacion = Operacion.Trim
            .CveEmpresa = CveEmpresa.Trim
            .cveDepto = CveDepto.Trim
            .cvePuesto = CvePuesto.Trim
            .usuario = gUSUARIO.Login
            .OrigenOperacion = "C"
        End With

        frm.ShowDialog()
        frm.Dispose()
        TomaCatalogo()
        cmbEmpresa.SelectedValue = _ValorSelec.Trim
        cmbDepartamentos.SelectedValue = _ValorSelecD.Trim
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        TomaValor()
        mDEPTOS = New CLS_GENERAL()
        _ValorSelec = CveEmpresa.Trim
        _ValorSelecD = CveDepto.Trim

        Try
            ' A True result is treated as the position still being referenced by workers. In that
            ' case no audit entry is written and the grid is not reloaded.
            If mDEPTOS.BorraPuestos(CveEmpresa.Trim, CvePuesto.Trim, CveDepto.Trim) Then
                MessageBox.Show("El Puesto tiene referencias en trabajadores, no se puede borrar.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                ' The audit text records the company, department and position keys with their
                ' descriptions, captured before the reload clears them from the grid.
                _descripcionBITA = "CATALOGO PUESTOS, Operacion: BORRAR"
                _descripcionBITA &= ", Empresa: " & CveEmpresa.Trim
                _descripcionBITA &= ", Departamento: " & CveDepto.Trim & "-" & _desDepto.Trim
                _descripcionBITA &= ", Puesto : " & CvePuesto.Trim & "-" & _desPuesto.Trim
                CreaBitacora()
                MessageBox.Show("Puesto Borrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                dgDatos.UnSelect(dgDatos.CurrentRowIndex)
                TomaCatalogo()
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click  : " & ex.Message)
        End Try

        ' The selection is restored even when deletion failed or threw an exception.
        cmbEmpresa.SelectedValue = _ValorSelec.Trim
        cmbDepartamentos.SelectedValue = _ValorSelecD.Trim
    End Sub

    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        ' The buttons are disabled while Excel is being filled and re-enabled unconditionally
        ' afterwards.
        btnNuevo.Enabled = False
        btnEditar.Enabled = False
        btnBorrar.Enabled = False
        btnCerrar.Enabled = False
        ExportaDataGridToExcel(dgDatos)
        btnNuevo.Enabled = True
        btnEditar.Enabled = True
        btnBorrar.Enabled = True
        btnCerrar.Enabled = True
    End Sub

    Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim iRow As Int32
        Dim dtRow As DataRow
        Dim objApp As Object = Nothing
        Dim indice As Integer
        Dim objColumnas As DataGridTableStyle
        Dim objItem As DataGridColumnStyle

        ' Fixed arrays with 201 slots hold the grid's header texts and mapping names, collected in
        ' display order.
        Dim objColumnTitle(200) As String
        Dim objColumnMappingName(200) As String
        Dim i As Integer
        Dim MappingName As String


        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            iRow = 1
            indice = 0

            i = 0
            If Not Datos.TableStyles(0) Is Nothing Then
                objColumnas = Datos.TableStyles(0)
                For Each objItem In objColumnas.GridColumnStyles
                    objColumnTitle(i) = objItem.HeaderText
                    objColumnMappingName(i) = objItem.MappingName
                    ' After the loop, i holds the number of grid columns, which is 7 with the
                    ' styles added in SetTableStyle_.
                    i = i + 1
                Next
            End If
            'creating new Excelapplication
            objApp = CreateObject("Excel.Application")
            'Adding a new workbook
            With objApp
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' Row 1 receives the headers. Excel cells are 1-based, hence indice + 1.
                For indice = 0 To (i - 1)
                    MappingName = objColumnTitle(indice)
                    .Cells(iRow, indice + 1).Value = MappingName
                Next
                'Incrementing RowCounter
                iRow = iRow + 1
                'Writing detail
                For Each dtRow In CType(Datos.DataSource, DataTable).Rows
                    'setting ColumnCounter to 1 for each row
                    indice = 1
                    'Copying DataRow to Excel
                    For indice = 0 To (i - 1)
                        ' Values are read from the DataTable by mapping name, in the table's row
                        ' order rather than the grid's display order, and written one cell at a
                        ' time.
                        .Cells(iRow, indice + 1).Value = dtRow(objColumnMappingName(indice).Trim)
                    Next

                    iRow = iRow + 1
                Next
                'making Excelapplication visible
                objApp.Visible = True
            End With

        Catch exconvert As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & exconvert.Message)
        Finally
            ' Only the .NET reference is released. The workbook stays open and visible for the
            ' user.
            If objApp IsNot Nothing Then
                If System.Runtime.InteropServices.Marshal.IsComObject(objApp) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objApp)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Forces the current cell to the first column and selects the whole row, so clicking any cell
    ''' highlights the full row.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim Celda As DataGridCell
        'row
        Celda.RowNumber = Me.dgDatos.CurrentRowIndex
        'Primera Columna del grid
        Celda.ColumnNumber = 0
        Me.dgDatos.CurrentCell = Celda
        Me.dgDatos.Select(Celda.RowNumber)
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lcontinua Then
            ' Changing the company reloads its departments, which in turn reloads the positions.
            CveEmpresa = CStr(cmbEmpresa.SelectedValue)
            FiltraDeptos()
        End If

    End Sub

    Private Sub cmbDepartamentos_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDepartamentos.SelectedIndexChanged
        If lcontinua Then
            ' Refilters positions only when there are departments to choose from.
            If dtDEPARTAMENTOS IsNot Nothing AndAlso dtDEPARTAMENTOS.Rows.Count > 0 Then
                FiltraPuestos()
            End If
        End If

    End Sub

    Private Sub CreaBitacora()
        Try
            Dim oBitacora As New CLS_PARAMETROS
            ' The description is cut to its first 2000 characters before it is stored.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            oBitacora.Bita_Fecha = Now.Date
            ' The time is stored separately from the date, in 24-hour format, for example
            ' 14:05:09.
            oBitacora.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            oBitacora.Bita_Usuario = gUSUARIO.Login.Trim
            ' Records the executable path together with the form name, so the entry identifies
            ' which screen did the deletion.
            oBitacora.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            oBitacora.Bita_Descripcion = _descripcionBITA
            oBitacora.Bita_NombrePc = Environ("COMPUTERNAME")
            ' A failure here only shows a message. The deletion already done is not undone.
            oBitacora.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try

    End Sub

    Private Sub LinkLabel1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel1.Click
        Ejecuta_Link_Video(0)
    End Sub

    ''' <summary>
    ''' Looks up a help video by executable name, form name and sequence number. An empty result
    ''' means the screen has no video.
    ''' </summary>
    Private Sub Ejecuta_Link_Video(ByVal Secuencia As Integer)
        Try
            Dim strRuta As String
            Dim strName As String
            Dim strNameExe As String

            strName = Me.Name.Trim
            strNameExe = System.IO.Path.GetFileName(Application.ExecutablePath)
            ' Drops the last four characters to remove the extension, for example "app.exe" (7
            ' characters) becomes "app".
            strNameExe = Mid(strNameExe.Trim, 1, Len(strNameExe.Trim) - 4)
            strRuta = CLS_CATALOGOS.GetLinkURLVideo(strNameExe.Trim, strName.Trim, Secuencia)
            If strRuta.Trim <> String.Empty Then
                ' The link is opened in Internet Explorer through a new process.
                Process.Start("Iexplore.exe", strRuta.Trim)
            Else
                MessageBox.Show("La Pantalla " & strName.Trim & " no Cuenta con Video de Ayuda.", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        Catch ex As Exception
            ' Any failure, including a lookup error, produces the same generic message without
            ' details.
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

End Class
End Namespace
