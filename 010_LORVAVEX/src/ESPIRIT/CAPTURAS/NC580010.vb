' Shows the branches of a company picked from a combo box in a read-only grid, and lets the user
' add, edit, delete and export them to Excel, or open a help video. On load the grid column style
' is built first, then the companies for the current login are bound and the first company's
' branches are listed. Add and edit hand company and branch keys to a modal NC580011 dialog. Add,
' edit and delete each reload the company list and then restore the company that was selected,
' kept in _ValorSelec. TomaValor copies the current grid row's key and description into fields
' that the edit and delete handlers then use.
Namespace ESPIRIT.CAPTURAS

Public Class NC580010

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Branch rows for the selected company; FiltraSucursal replaces it and it serves as the grid's
    ''' data source.
    ''' </summary>
    Dim dtSUCURSALES As New DataTable
    Dim dtEMPRESA As New DataTable
    Dim bContinua As Boolean = True
    Dim txtCurrent As TextBox
    ''' <summary>
    ''' Stays False until the first load finishes, so combo changes raised while the company list is
    ''' first bound do not trigger a second branch query.
    ''' </summary>
    Dim lcontinua As Boolean = False
    ''' <summary>
    ''' Branch key of the current grid row, set by TomaValor; it keeps its previous value when the
    ''' grid has no rows.
    ''' </summary>
    Dim CveSucursal As String
    Dim _desSucursal As String
    Dim CveEmpresa As String
    Dim Operacion As String
    Dim Clave_Concepto As String
    Dim _usuario As String
    Dim _descripcionBITA As String
    ''' <summary>
    ''' Company key saved before a dialog or delete, because TomaCatalogo rebinds the combo and
    ''' moves it back to the first company.
    ''' </summary>
    Dim _ValorSelec As String
    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property
    Dim mSUCURSAL As CLS_GENERAL
    Private Sub NC580010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Show()
            SetTableStyle_()
            SetCatalogosGenerales()
            ' From here on, cmbEmpresa_SelectedIndexChanged reloads branches whenever the company
            ' changes, including changes made by later TomaCatalogo calls.
            lcontinua = True
        Catch ex As Exception
            MessageBox.Show("NC580010_Load : " & ex.Message)
        End Try
    End Sub
#Region "General"

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Closing the form means disposing it, which also releases its controls.
        Me.Dispose(True)
    End Sub
    Private Sub SetCatalogosGenerales()
        'para la pantalla
        TomaCatalogo()
    End Sub
    Private Sub TomaCatalogo()
        Try
            ' Only the companies returned for this login are offered; a Nothing or empty result
            ' disables the combo, the grid and all action buttons except Cerrar.
            dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
            If Not dtEMPRESA Is Nothing AndAlso dtEMPRESA.Rows.Count > 0 Then
                'posiciona en la primera ROW
                cmbEmpresa.DataSource = dtEMPRESA
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                ' Selecting index 0 and then reading SelectedValue gives the first company's
                ' CLAVE_COMPANIA, which drives the branch query below.
                cmbEmpresa.SelectedIndex = 0
                HabilitaDesa(True)
                CveEmpresa = cmbEmpresa.SelectedValue
                FiltraSucursal()
            Else
                HabilitaDesa(False)
            End If
        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try
    End Sub
    Private Sub FiltraSucursal()
        Try
            ' With no branches the grid is cleared and edit, delete and export are disabled, but
            ' Nuevo stays enabled so a first branch can be added.
            dtSUCURSALES = CLS_General.GetCatSucursales(CveEmpresa.Trim, "")
            If Not dtSUCURSALES Is Nothing AndAlso dtSUCURSALES.Rows.Count > 0 Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dtSUCURSALES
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
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try
    End Sub
    Private Sub SetTableStyle_()
        Try
            dgDatos.AllowNavigation = True
            ' Relies on a table style already defined on the grid; the three columns added here
            ' map to the cve16, txt12 and txt163 fields of the branch table.
            Dim tsLancha As DataGridTableStyle = dgDatos.TableStyles(0)
            Dim tcDispat As DataGridTextBoxColumn
            tcDispat = New DataGridTextBoxColumn()
            tcDispat.MappingName = "cve16"
            tcDispat.HeaderText = "Clave"
            tcDispat.Alignment = HorizontalAlignment.Left
            tcDispat.Width = 60
            tsLancha.GridColumnStyles.Add(tcDispat)
            tcDispat = New DataGridTextBoxColumn()
            tcDispat.MappingName = "txt12"
            tcDispat.HeaderText = "Descripcion"
            tcDispat.Alignment = HorizontalAlignment.Left
            tcDispat.Width = 383
            ' An empty NullText shows null descriptions as blank cells instead of the grid's
            ' default null text.
            tcDispat.NullText = ""
            tsLancha.GridColumnStyles.Add(tcDispat)
            tcDispat = New DataGridTextBoxColumn()
            tcDispat.MappingName = "txt163"
            tcDispat.HeaderText = "Registro"
            tcDispat.Alignment = HorizontalAlignment.Left
            tcDispat.Width = 100
            tcDispat.NullText = ""
            tsLancha.GridColumnStyles.Add(tcDispat)
            tsLancha.ReadOnly = True
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub
    Private Sub TomaValor()
        Try
            Dim dt As DataTable
            Dim drv As DataRowView
            Dim dr As DataRow
            dt = CType(dgDatos.DataSource, DataTable)
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                ' The row is taken from the grid's binding position, so it follows the row the
                ' user moved to rather than the first row of the table.
                drv = CType(Me.dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current, DataRowView)
                dr = drv.Row
                ' Assigned without ToString, so a null key raises an error that the handler
                ' catches and shows.
                CveSucursal = dr("cve16")
                _desSucursal = dr("txt12").ToString()
            End If
        Catch ex As Exception
            MessageBox.Show("TomaValor : " & ex.Message)
        End Try
    End Sub
    Private Sub btnNuevo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        Dim ShowFrm As NC580011
        ' "A" with an empty branch key asks the dialog for a new branch in the current company.
        Operacion = "A"
        _ValorSelec = CveEmpresa.Trim
        ShowFrm = New NC580011
        ShowFrm.Operacion = Operacion.Trim
        ShowFrm.CveEmpresa = CveEmpresa.Trim
        ShowFrm.CveSucursal = ""
        ShowFrm.usuario = gUSUARIO.Login
        ShowFrm.ShowDialog()
        ShowFrm.Dispose()

        TomaCatalogo()
        ' The reload above resets the combo to the first company; setting SelectedValue brings
        ' back the one the user was working in.
        cmbEmpresa.SelectedValue = _ValorSelec.Trim
    End Sub

    ''' <summary>
    ''' Also bound to double-clicking the grid; it exits early when the grid has no data, so the
    ''' dialog never opens without a branch.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick
        Dim ShowFrm As NC580011
        If dgDatos.DataSource Is Nothing Then Exit Sub
        TomaValor()
        _ValorSelec = CveEmpresa.Trim
        Operacion = "E"
        ShowFrm = New NC580011
        ShowFrm.Operacion = Operacion.Trim
        ShowFrm.CveEmpresa = CveEmpresa.Trim
        ShowFrm.CveSucursal = CveSucursal.Trim
        ShowFrm.usuario = gUSUARIO.Login
        ShowFrm.ShowDialog()
        ShowFrm.Dispose()
        TomaCatalogo()
        cmbEmpresa.SelectedValue = _ValorSelec.Trim
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        TomaValor()
        mSUCURSAL = New CLS_General
        _ValorSelec = CveEmpresa.Trim
        Try
            ' A True result means the branch still has employee references and was not deleted;
            ' only the False path writes the audit entry and reloads.
            If mSUCURSAL.BorraSucursales(CveEmpresa.Trim, CveSucursal.Trim) = True Then
                MessageBox.Show("La Sucursal Tiene Referencias en Empleados, no se puede borrar.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                _descripcionBITA = "CATALOGO SUCURSALES, Operacion: BORRAR"
                _descripcionBITA &= ", Empresa: " & CveEmpresa.Trim
                _descripcionBITA &= ", Sucursal: " & CveSucursal.Trim & "-" & _desSucursal.Trim
                CreaBitacora()
                MessageBox.Show("Sucursal Borrada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                dgDatos.UnSelect(dgDatos.CurrentRowIndex)
                TomaCatalogo()
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click  : " & ex.Message)
        End Try
        ' Runs after success, refusal or error alike, so the user stays on the same company.
        cmbEmpresa.SelectedValue = _ValorSelec.Trim
    End Sub

    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        ' The buttons are disabled while the export runs and re-enabled once it returns.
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

    ''' <summary>
    ''' Drives Excel through late-bound automation: row 1 gets the column headers and each row of
    ''' the bound DataTable follows in table order. For example, 3 columns and 2 branches fill A1:C1
    ''' with headers and A2:C3 with data. Cells are read by each column's mapping name, so only
    ''' columns with a style are exported. The header arrays hold 201 entries.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim r As Integer = 1
        Dim i As Integer = 0
        Dim Fila As DataRow
        Dim ExcelApp = Nothing
        Dim tsDatosGrid As DataGridTableStyle
        Dim tcDatosGrid As DataGridColumnStyle
        Dim pcHeader(200) As String, pcMapping(200) As String
        Dim pcColumnas As Integer = 0
        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                'Crear los Encabezados
                If Not Datos.TableStyles(0) Is Nothing Then
                    tsDatosGrid = Datos.TableStyles(0)
                    For Each tcDatosGrid In tsDatosGrid.GridColumnStyles
                        pcHeader(pcColumnas) = tcDatosGrid.HeaderText
                        pcMapping(pcColumnas) = tcDatosGrid.MappingName
                        pcColumnas += 1
                    Next
                End If
                'Cargar el controlador de Excel
                ExcelApp = CreateObject("Excel.Application")
                'Indicar el numero de libros 
                With ExcelApp
                    .SheetsInNewWorkbook = 1
                    .Workbooks.add()
                    .Worksheets(1).select()
                    MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    For i = 0 To pcColumnas - 1
                        .Cells(r, i + 1).Value = pcHeader(i)
                    Next i
                    r += 1
                    For Each Fila In CType(Datos.DataSource, DataTable).Rows
                        i = 1
                        For i = 0 To pcColumnas - 1
                            .Cells(r, i + 1).Value = Fila(pcMapping(i).Trim)
                        Next i
                        r += 1
                    Next
                    ' Excel becomes visible only after every cell is written; on success it stays
                    ' open for the user.
                    .Visible = True
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
            If ExcelApp IsNot Nothing Then
                ' On error Excel is closed without save prompts. The Finally block below releases
                ' the COM reference on both paths.
                ExcelApp.DisplayAlerts = False
                ExcelApp.Quit()
            End If
        Finally
            If ExcelApp IsNot Nothing Then
                If Runtime.InteropServices.Marshal.IsComObject(ExcelApp) Then Runtime.InteropServices.Marshal.ReleaseComObject(ExcelApp)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Moves focus to column 0 of the current row and highlights the whole row, so clicking any
    ''' cell selects the full branch.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim dgCelda As DataGridCell
        dgCelda.RowNumber = dgDatos.CurrentRowIndex
        dgCelda.ColumnNumber = 0
        dgDatos.CurrentCell = dgCelda
        dgDatos.Select(dgCelda.RowNumber)
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lcontinua Then
            CveEmpresa = cmbEmpresa.SelectedValue
            FiltraSucursal()
        End If
    End Sub

#End Region
#Region "GENERALES"
    Private Sub CreaBitacora()
        Try
            Dim mBitacora As New CLS_PARAMETROS
            ' Mid keeps at most the first 2000 characters of the description.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            mBitacora.Bita_Fecha = Date.Now.Date
            ' Time is stored apart from the date in 24-hour form, for example 14:05:09.
            mBitacora.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            mBitacora.Bita_Usuario = gUSUARIO.Login.Trim()
            ' Records the running executable's path together with this form's name.
            mBitacora.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            mBitacora.Bita_Descripcion = _descripcionBITA
            mBitacora.Bita_NombrePc = Environ("COMPUTERNAME")
            ' Failures are shown but not rethrown, so a delete that succeeded still completes its
            ' flow.
            mBitacora.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Toggles the combo, the grid and the four action buttons together; Cerrar is never disabled
    ''' here.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        dgDatos.Enabled = Valor
        btnNuevo.Enabled = Valor
        btnEditar.Enabled = Valor
        btnBorrar.Enabled = Valor
        btnExcel.Enabled = Valor
    End Sub
#End Region
#Region "Videos"

    Private Sub LinkLabel1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel1.Click
        ' Sequence 0 asks for this form's first help video.
        Ejecuta_Link_Video(0)
    End Sub

    Private Sub Ejecuta_Link_Video(ByVal Secuencia As Integer)
        Try
            Dim pcNombePantalla, pcPath, Ruta As String
            pcNombePantalla = Me.Name.Trim
            pcPath = System.IO.Path.GetFileName(System.Windows.Forms.Application.ExecutablePath)
            ' Drops the last four characters of the file name, so "app.exe" becomes "app", which
            ' is the key used for the video lookup.
            pcPath = Mid(pcPath.Trim, 1, Len(pcPath.Trim) - 4)  ' Quitar la extension exe
            Ruta = CLS_CATALOGOS.GetLinkURLVideo(pcPath.Trim, pcNombePantalla.Trim, Secuencia)
            ' A non-empty URL is opened in Internet Explorer; otherwise the user is told that this
            ' form has no help video.
            If Ruta.Trim <> String.Empty Then
                System.Diagnostics.Process.Start("Iexplore.exe", Ruta.Trim())
            Else
                MessageBox.Show("La Pantalla " & pcNombePantalla.Trim & " no Cuenta con Video de Ayuda.", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            ' Any failure in the lookup or launch produces the same generic message.
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region
End Class
End Namespace
