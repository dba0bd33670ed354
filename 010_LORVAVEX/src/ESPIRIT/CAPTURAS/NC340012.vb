' Maintains staffing figures for one company at a time: for each branch, department and
' job-position key it stores twenty-one numeric values, shown in the grid under headers 0% to 100%
' in steps of 5. Load styles the four grids and then fills the company combo, which triggers
' FiltraSDP to load the company's full staffing table plus the branch, cost-centre, department and
' position catalogs, and to filter the staffing grid by the first branch and department. Selecting
' a row in a catalog grid reloads the catalogs below it and refilters the staffing grid through
' SetViewStaffing_. New, Edit and Save share the capture panel. Save inserts or updates through
' CLS_STAFFING, writes an audit entry through CreaBitacora, reloads the staffing table and
' restores the current filter. The methods share state through CveEmpresa, dtSTAFFING, dtPUESTOS
' and the two lContinua flags, so the order of those calls matters.
Imports System.Data
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports LORVAVEX.PROCNASA.Funciones

Namespace ESPIRIT.CAPTURAS
''' <summary>
''' Each catalog DataTable is given a TableName that must equal the MappingName of its grid's first
''' table style, otherwise the column layouts set at load are not applied.
''' </summary>
Public Class NC340012

    ''' <summary>
    ''' InitializeComponent has to run first, because the SetTableStyle methods index TableStyles(0)
    ''' on each grid and expect a table style to be there already.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The catalog tables are replaced whenever the company or a grid selection changes. dtSTAFFING
    ''' always holds every staffing row of the current company, and only its DefaultView is
    ''' filtered.
    ''' </summary>
    Dim dtSUCURSALES, dtDEPTOS, dtPUESTOS, dtSTAFFING, dtEMPRESA, dtCENTROCOSTO As DataTable
    Dim dsTABLAS As DataSet
    Dim daSTAFF As SqlClient.SqlDataAdapter
    ''' <summary>
    ''' Set to False while the position help dialog is open, so that the LostFocus validation on
    ''' txtPuesto does not run when focus moves to the dialog.
    ''' </summary>
    Dim lContinua As Boolean = True
    ''' <summary>
    ''' Stays False until Load finishes, so SelectedIndexChanged events raised while the company
    ''' combo is being bound do not call FiltraSDP. SetCatalogosGenerales calls FiltraSDP itself
    ''' once binding is done.
    ''' </summary>
    Dim lContinua2 As Boolean = False
    Dim newCurrentRow, newCurrentCol, oldCurrentRow, oldCurrentCol As Integer
    ''' <summary>
    ''' Company key taken from the combo by SetStaffing_ and FiltraSDP. Every catalog query, filter
    ''' and save uses it.
    ''' </summary>
    Dim CveEmpresa As String
    ''' <summary>
    ''' Audit text assembled by Save and Edit, then truncated and stored by CreaBitacora.
    ''' </summary>
    Private _descripcionBITA As String
    ''' <summary>
    ''' Keys captured from the grids and the position textbox at Save or Edit time. Save always
    ''' re-reads them before use, so earlier values left by other handlers do not reach the
    ''' database.
    ''' </summary>
    Private m_CLAVE_SUCURSAL As String
    Private m_CLAVE_DEPTO As String
    Private m_CLAVE_PUESTO As String
    ''' <summary>
    ''' Company key remembered at the start of Save, Delete and Edit, and written back to the combo
    ''' afterwards. If that write changes the combo's index, SelectedIndexChanged runs FiltraSDP
    ''' again because lContinua2 is True by then.
    ''' </summary>
    Private _ValorSelec As String


    ''' <summary>
    ''' The table styles are set before any data is bound, so each grid picks up its layout on first
    ''' bind. The catalogs are loaded next, and lContinua2 is raised last so that later company
    ''' changes refilter the form.
    ''' </summary>
    Private Sub NC340012_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SetTableStyleSucursal()
        SetTableStyleCentrosCosto()
        SetTableStyleDepartamento()
        SetTableStyleStaffing()
        SetCatalogosGenerales() 'Empresas
        lContinua2 = True

    End Sub

    Private Sub NC340012_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Turns Enter into Tab so data entry moves from field to field.
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    Private Sub NC340012_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing

    End Sub

    Private Sub txtPuesto_KeyDown(sender As Object, e As KeyEventArgs) Handles txtPuesto.KeyDown
        ' F4 opens the position lookup. The flag is cleared around the call so the LostFocus check
        ' is skipped while the dialog takes focus.
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            Call ayudaPuestos()
            lContinua = True
        End If
    End Sub

    Private Sub txtPuesto_DoubleClick(sender As Object, e As EventArgs) Handles txtPuesto.DoubleClick
        ' Double-click opens the same lookup, under the same flag guard as F4.
        lContinua = False
        Call ayudaPuestos()
        lContinua = True
    End Sub

    ''' <summary>
    ''' Checks a typed position key against dtPUESTOS, the catalog last loaded for the selected
    ''' department. An empty box is accepted without a lookup. A match writes back the stored key
    ''' and name. No match warns, clears both boxes and returns focus to the key.
    ''' </summary>
    Private Sub txtPuesto_LostFocus(sender As Object, e As EventArgs) Handles txtPuesto.LostFocus
        Dim ddRow As DataRow()
        Try
            If lContinua Then
                If txtPuesto.Text.Trim = String.Empty Then
                    Exit Sub
                End If
                ' Single quotes are doubled so the text stays one literal in the Select
                ' expression; for example, A'1 becomes cve10='A''1'.
                ddRow = dtPUESTOS.Select("cve10='" + txtPuesto.Text.Trim.Replace("'", "''") + "'")
                If ddRow.Length > 0 Then
                    ' The catalog value replaces the typed text, so surrounding spaces the user
                    ' entered are not kept.
                    txtPuesto.Text = ddRow(0).Item("cve10")
                    txtNombrePuesto.Text = ddRow(0).Item("txt6")
                Else
                    MessageBox.Show("Clave del Puesto no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtPuesto.Text = ""
                    txtNombrePuesto.Text = ""
                    txtPuesto.Focus()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtPuesto_LostFocus : " + ex.Message)
        End Try

    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        ' Hides the capture panel without saving and without clearing the fields. New clears them
        ' on the next use.
        pnlNew.Visible = False
        pnlBotones.Visible = True
    End Sub

    Private Sub btnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
        ' Disposing the form closes it.
        Dispose(True)
    End Sub


    ''' <summary>
    ''' Saves the capture panel. The branch and department come from column 0 of the current rows of
    ''' their grids, and the position from the textbox. Insert or update is chosen by whether that
    ''' key combination already exists for the company. The action is then logged, and the staffing
    ''' grid is reloaded from the database with the same branch and department filter.
    ''' </summary>
    Private Sub btnGrabar_Click(sender As Object, e As EventArgs) Handles btnGrabar.Click
        Dim objStaffing As CLS_STAFFING
        Dim cOperacion As String
        ' Stored before the Try block so the combo can be reset even if saving fails.
        _ValorSelec = CveEmpresa.Trim
        Try
            m_CLAVE_SUCURSAL = dgSucursales.Item(dgSucursales.CurrentRowIndex, 0)
            m_CLAVE_DEPTO = dgDeptos.Item(dgDeptos.CurrentRowIndex, 0)
            m_CLAVE_PUESTO = txtPuesto.Text
            objStaffing = New CLS_STAFFING
            objStaffing.ClaveEmpresa = CveEmpresa.Trim
            objStaffing.ClaveSucursal = m_CLAVE_SUCURSAL
            objStaffing.ClaveDepartamento = m_CLAVE_DEPTO
            objStaffing.ClavePuesto = m_CLAVE_PUESTO
            ' Val reads the leading numeric part of the text: "12" gives 12, "12abc" gives 12, and
            ' "" or "abc" give 0.
            objStaffing.Ocupacion0 = Val(Txt0.Text)
            objStaffing.Ocupacion5 = Val(Txt5.Text)
            objStaffing.Ocupacion10 = Val(Txt10.Text)
            objStaffing.Ocupacion15 = Val(Txt15.Text)
            objStaffing.Ocupacion20 = Val(Txt20.Text)
            objStaffing.Ocupacion25 = Val(Txt25.Text)
            objStaffing.Ocupacion30 = Val(Txt30.Text)
            objStaffing.Ocupacion35 = Val(Txt35.Text)
            objStaffing.Ocupacion40 = Val(Txt40.Text)
            objStaffing.Ocupacion45 = Val(Txt45.Text)
            objStaffing.Ocupacion50 = Val(txt50.Text)
            objStaffing.Ocupacion55 = Val(txt55.Text)
            objStaffing.Ocupacion60 = Val(txt60.Text)
            objStaffing.Ocupacion65 = Val(txt65.Text)
            objStaffing.Ocupacion70 = Val(txt70.Text)
            objStaffing.Ocupacion75 = Val(txt75.Text)
            objStaffing.Ocupacion80 = Val(txt80.Text)
            objStaffing.Ocupacion85 = Val(txt85.Text)
            objStaffing.Ocupacion90 = Val(txt90.Text)
            objStaffing.Ocupacion95 = Val(txt95.Text)
            objStaffing.Ocupacion100 = Val(txt100.Text)
            ' DataTable.Select ignores the DefaultView RowFilter, so this search covers all
            ' staffing rows of the company, not just the visible ones. For example, branch 01,
            ' department D5 and position P3 in company E1 match any row with exactly those four
            ' keys, and a match leads to UpdateRegistro.
            If dtSTAFFING.Select("CLAVE_SUCURSAL='" + m_CLAVE_SUCURSAL.Trim + "' AND CLAVE_DEPTO='" + m_CLAVE_DEPTO.Trim + "' AND CLAVE_PUESTO='" + m_CLAVE_PUESTO.Trim + "' AND clave_empresa = '" + CveEmpresa.Trim + "'").Length > 0 Then
                objStaffing.UpdateRegistro()
                cOperacion = "EDITAR "
            Else
                objStaffing.InsertRegistro()
                cOperacion = "NUEVO "
            End If

            ' The log records the raw textbox text, not the Val result, so it shows exactly what
            ' the user typed.
            _descripcionBITA = "STAFFING, GRABA Operacion: " + cOperacion
            _descripcionBITA += ", Empresa: " + CveEmpresa.Trim
            _descripcionBITA += ", Sucursal: " + m_CLAVE_SUCURSAL.Trim
            _descripcionBITA += ", Departamento: " + m_CLAVE_DEPTO.Trim
            _descripcionBITA += ", Puesto: " + m_CLAVE_PUESTO.Trim
            _descripcionBITA += ", Porc0: " + Txt0.Text.Trim
            _descripcionBITA += ", Porc5: " + Txt5.Text.Trim
            _descripcionBITA += ", Porc10: " + Txt10.Text.Trim
            _descripcionBITA += ", Porc15: " + Txt15.Text.Trim
            _descripcionBITA += ", Porc20: " + Txt20.Text.Trim
            _descripcionBITA += ", Porc25: " + Txt25.Text.Trim
            _descripcionBITA += ", Porc30: " + Txt30.Text.Trim
            _descripcionBITA += ", Porc35: " + Txt35.Text.Trim
            _descripcionBITA += ", Porc40: " + Txt40.Text.Trim
            _descripcionBITA += ", Porc45: " + Txt45.Text.Trim
            _descripcionBITA += ", Porc50: " + txt50.Text.Trim
            _descripcionBITA += ", Porc55: " + txt55.Text.Trim
            _descripcionBITA += ", Porc60: " + txt60.Text.Trim
            _descripcionBITA += ", Porc65: " + txt65.Text.Trim
            _descripcionBITA += ", Porc70: " + txt70.Text.Trim
            _descripcionBITA += ", Porc75: " + txt75.Text.Trim
            _descripcionBITA += ", Porc80: " + txt80.Text.Trim
            _descripcionBITA += ", Porc85: " + txt85.Text.Trim
            _descripcionBITA += ", Porc90: " + txt90.Text.Trim
            _descripcionBITA += ", Porc95: " + txt95.Text.Trim
            _descripcionBITA += ", Porc100: " + txt100.Text.Trim

            ' Called only after the insert or update returns without an exception, so a failed
            ' write is not logged as done.
            CreaBitacora()

            ' The staffing table is re-fetched after clearing the panel. SetStaffing_ replaces
            ' dtSTAFFING, so the branch and department filter has to be applied again afterwards,
            ' using the keys captured for this save.
            LimpiaCaptura_()
            txtPuesto.Focus()
            SetStaffing_()
            Call SetViewStaffing_(m_CLAVE_SUCURSAL, m_CLAVE_DEPTO)
            pnlNew.Visible = False
            pnlBotones.Visible = True
        Catch ex As Exception
            MessageBox.Show("btnGrabar_Click : " + ex.Message)
        End Try
        ' Outside the Try block, so the company selection is restored whether or not the save
        ' succeeded.
        cmbEmpresa.SelectedValue = _ValorSelec.Trim

    End Sub

    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        ' Opens the capture panel for a new record. The position key is enabled here because Edit
        ' disables it.
        Try
            pnlNew.Visible = True
            txtPuesto.Enabled = True
            pnlBotones.Visible = False
            Call LimpiaCaptura_()
            txtPuesto.Focus()
        Catch ex As Exception
            MessageBox.Show(" : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the selected staffing row. The table bound to the grid is read back, and the current
    ''' row comes from the grid's BindingContext, which follows the filtered DefaultView. Its ID is
    ''' deleted in the database first, and the row is then removed locally, so the screen changes
    ''' only after the database call returns.
    ''' </summary>
    Private Sub btnBorrar_Click(sender As Object, e As EventArgs) Handles btnBorrar.Click
        Dim objStaffing As CLS_STAFFING
        Dim drCurrent As DataRow
        Dim IDREGISTRO As Double
        Dim dtStaffView As DataTable
        _ValorSelec = CveEmpresa.Trim
        Try
            dtStaffView = dgStaffing.DataSource
            If dtStaffView IsNot Nothing Then
                ' Nothing is asked or deleted when the filter leaves no visible rows.
                If dtStaffView.DefaultView.Count > 0 Then
                    If MessageBox.Show("¿Desea borrar este registro?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        drCurrent = CType(dgStaffing.BindingContext(dgStaffing.DataSource, dgStaffing.DataMember).Current, DataRowView).Row
                        IDREGISTRO = CType(drCurrent("ID"), Double)
                        objStaffing = New CLS_STAFFING
                        objStaffing.DeleteRegistro(IDREGISTRO)
                        ' Rows.Remove takes the row out of the table at once, without leaving a
                        ' pending deleted row in the DataTable.
                        dtStaffView.Rows.Remove(drCurrent)
                        ' Moves the selection to the last remaining visible row. If none remain,
                        ' Edit is disabled because it reads the current grid row by index.
                        If dtStaffView.DefaultView.Count > 0 Then
                            dgStaffing.Select(dtStaffView.DefaultView.Count - 1)
                        Else
                            BtnEditar.Enabled = False
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " + ex.Message)
        Finally
            If objStaffing IsNot Nothing Then
                objStaffing = Nothing
            End If
        End Try
        ' Outside the Try block, so the company selection is restored after a cancelled, failed or
        ' successful delete.
        cmbEmpresa.SelectedValue = _ValorSelec.Trim
    End Sub

    ''' <summary>
    ''' Runs when the branch selection moves. It pins the current cell to the key column, highlights
    ''' the whole row, re-highlights the current department, reloads positions for that department
    ''' and refilters staffing by branch and department.
    ''' </summary>
    Private Sub dgSucursales_CurrentCellChanged(sender As Object, e As EventArgs) Handles dgSucursales.CurrentCellChanged
        Dim uCell As DataGridCell
        Dim cDepto As String
        uCell.RowNumber = dgSucursales.CurrentRowIndex
        uCell.ColumnNumber = 0
        dgSucursales.CurrentCell = uCell
        dgSucursales.Select(uCell.RowNumber)

        Dim dCell As DataGridCell
        cDepto = ""
        ' With no departments loaded, cDepto stays empty, and SetViewStaffing_ then takes its
        ' empty-department branch.
        If dtDEPTOS.Rows.Count > 0 Then
            dCell.RowNumber = dgDeptos.CurrentRowIndex
            dCell.ColumnNumber = 0
            dgDeptos.CurrentCell = dCell
            dgDeptos.Select(dCell.RowNumber)
        End If

        Dim cSucursal As String = dgSucursales.Item(dgSucursales.CurrentRowIndex, 0)
        If dtDEPTOS.Rows.Count > 0 Then
            cDepto = dgDeptos.Item(dgDeptos.CurrentRowIndex, 0)
        End If

        ' This loader is CLS_GENERAL.GetCatPuestos, while FiltraSDP and the cost-centre handler
        ' use CLS_CATALOGOS.GetCatalogoPuestosDeptoPfl. The position lookup and LostFocus read
        ' columns cve10 and txt6, so any table loaded here must provide those columns.
        dtPUESTOS = CLS_GENERAL.GetCatPuestos(CveEmpresa.Trim, cDepto.Trim, "")
        dtPUESTOS.TableName = "PUESTOS"
        dtPUESTOS.DefaultView.AllowNew = False

        Call SetViewStaffing_(cSucursal, cDepto)
    End Sub

    ''' <summary>
    ''' Same sequence as the branch handler for a department change, except the department grid is
    ''' read without checking whether the department table has rows.
    ''' </summary>
    Private Sub dgDeptos_CurrentCellChanged(sender As Object, e As EventArgs) Handles dgDeptos.CurrentCellChanged
        Dim uCell, dCell As DataGridCell

        uCell.RowNumber = dgSucursales.CurrentRowIndex
        uCell.ColumnNumber = 0
        dgSucursales.CurrentCell = uCell
        dgSucursales.Select(uCell.RowNumber)

        dCell.RowNumber = dgDeptos.CurrentRowIndex
        dCell.ColumnNumber = 0
        dgDeptos.CurrentCell = dCell
        dgDeptos.Select(dCell.RowNumber)

        Dim cSucursal As String = dgSucursales.Item(dgSucursales.CurrentRowIndex, 0)
        Dim cDepto As String = dgDeptos.Item(dgDeptos.CurrentRowIndex, 0)

        dtPUESTOS = CLS_GENERAL.GetCatPuestos(CveEmpresa.Trim, cDepto.Trim, "")
        dtPUESTOS.TableName = "PUESTOS"
        dtPUESTOS.DefaultView.AllowNew = False

        Call SetViewStaffing_(cSucursal, cDepto)
    End Sub

    Private Sub dgStaffing_CurrentCellChanged(sender As Object, e As EventArgs) Handles dgStaffing.CurrentCellChanged
        ' Keeps the staffing grid's current cell on column 0 with the full row highlighted. Edit
        ' and Delete read their data from this current row.
        Dim uCell As DataGridCell

        uCell.RowNumber = dgStaffing.CurrentRowIndex
        uCell.ColumnNumber = 0
        dgStaffing.CurrentCell = uCell
        dgStaffing.Select(uCell.RowNumber)
    End Sub

    ''' <summary>
    ''' Loads the companies allowed for the logged-in user. If there are any, the combo is bound,
    ''' the first company is selected, the controls are enabled and everything below is loaded. If
    ''' the table is empty or Nothing, the controls are disabled and no catalog is loaded.
    ''' </summary>
    Private Sub SetCatalogosGenerales()
        Try
            ''' CARGA CATALOGOS GENERALES
            dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
            If dtEMPRESA IsNot Nothing AndAlso dtEMPRESA.Rows.Count > 0 Then
                ''' CARGA COMBO EMPRESAS
                cmbEmpresa.DataSource = dtEMPRESA
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                ' lContinua2 is still False here, so any SelectedIndexChanged raised by this line
                ' is ignored, and FiltraSDP is called explicitly below.
                cmbEmpresa.SelectedIndex = 0
                Call HabilitaDesa(True)
                Call FiltraSDP()
            Else
                Call HabilitaDesa(False)
            End If
        Catch ex As Exception
            MessageBox.Show("SetCatalogosGenerales : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Re-reads the company from the combo and fetches all of its staffing rows. Setting the grid's
    ''' DataSource to Nothing before rebinding forces the grid to take the new table.
    ''' </summary>
    Private Sub SetStaffing_()
        Try
            CveEmpresa = cmbEmpresa.SelectedValue
            ' OBTIENE EL STAFFING DE LA EMPRESA
            dtSTAFFING = CLS_STAFFING.GetStaffing2(CveEmpresa.Trim)
            dtSTAFFING.TableName = "STAFF"
            ' AllowNew False stops the bound grid from offering a blank row for new entries.
            ' Records are added only through the capture panel.
            dtSTAFFING.DefaultView.AllowNew = False
            dgStaffing.DataSource = Nothing
            dgStaffing.DataSource = dtSTAFFING
        Catch ex As Exception
            MessageBox.Show("SetStaffing_ : " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Filters the company's staffing table down to one branch and department. For example, branch
    ''' 01 and department D5 give CLAVE_SUCURSAL='01' AND CLAVE_DEPTO='D5'. The filter stays on
    ''' dtSTAFFING.DefaultView until the next call, or until SetStaffing_ replaces the table. Edit
    ''' is enabled only when at least one row is visible.
    ''' </summary>
    Private Sub SetViewStaffing_(ClaveSucursal As String, ClaveDepto As String)
        Dim cStrFilter As String
        Dim iNumRows As Integer
        Try
            If ClaveDepto = "" Then
                ' RowFilter treats = as a plain comparison, so this branch shows only rows whose
                ' department key is the one-character text *.
                cStrFilter = "CLAVE_SUCURSAL='" + ClaveSucursal.Trim + "' AND CLAVE_DEPTO='" + "*" + "'"
            Else
                cStrFilter = "CLAVE_SUCURSAL='" + ClaveSucursal.Trim + "' AND CLAVE_DEPTO='" + ClaveDepto.Trim + "'"
            End If
            dtSTAFFING.DefaultView.RowFilter = cStrFilter
            iNumRows = dtSTAFFING.DefaultView.Count
            dgStaffing.DataSource = Nothing
            dgStaffing.DataSource = dtSTAFFING
            If iNumRows > 0 Then
                dgStaffing.Select(0)
                BtnEditar.Enabled = True
            Else
                BtnEditar.Enabled = False
            End If
        Catch ex As Exception
            MessageBox.Show("SetViewStaffing_ : " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Lays out the branch grid as key plus name, read-only, with no row headers and no sorting.
    ''' The column order keeps the branch key at index 0, which the other handlers read with
    ''' Item(row, 0).
    ''' </summary>
    Private Sub SetTableStyleSucursal()
        Dim ColumnTextBox As New DataGridTextBoxColumn
        Try
            '' DEFINE TABLE STYLE PARA GRID SUCURSALES
            Dim cTableStyle As DataGridTableStyle = dgSucursales.TableStyles(0)
            cTableStyle.MappingName = "SUCURSALES"
            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "CLAVE_SUCURSAL"
            ColumnTextBox.HeaderText = "Clave"
            ColumnTextBox.Alignment = HorizontalAlignment.Left
            ColumnTextBox.Width = 50
            ColumnTextBox.NullText = ""
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)
            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "nombre_sucursal"
            ColumnTextBox.HeaderText = "Sucursal"
            ColumnTextBox.Alignment = HorizontalAlignment.Left
            ColumnTextBox.Width = 200
            ColumnTextBox.NullText = ""
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)
            cTableStyle.ReadOnly = True
            cTableStyle.RowHeadersVisible = False
            cTableStyle.AllowSorting = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyleSucursal : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Same layout for cost centres. The cost-centre handler reads the centre key from column 0.
    ''' </summary>
    Private Sub SetTableStyleCentrosCosto()
        Dim ColumnTextBox As New DataGridTextBoxColumn
        Try
            '' DEFINE TABLE STYLE PARA GRID CENTROS DE COSTO
            Dim cTableStyle As DataGridTableStyle = dgCentroCosto.TableStyles(0)
            cTableStyle.MappingName = "CENTROS"
            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "CLAVE_CENTRO"
            ColumnTextBox.HeaderText = "Clave"
            ColumnTextBox.Alignment = HorizontalAlignment.Left
            ColumnTextBox.Width = 50
            ColumnTextBox.NullText = ""
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)
            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "nombre_centro"
            ColumnTextBox.HeaderText = "Centro Costo"
            ColumnTextBox.Alignment = HorizontalAlignment.Left
            ColumnTextBox.Width = 200
            ColumnTextBox.NullText = ""
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)
            cTableStyle.ReadOnly = True
            cTableStyle.RowHeadersVisible = False
            cTableStyle.AllowSorting = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyleCentrosCosto : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Same layout for departments. The key at column 0 is what Save, Edit and the selection
    ''' handlers read.
    ''' </summary>
    Private Sub SetTableStyleDepartamento()
        Dim ColumnTextBox As New DataGridTextBoxColumn
        Try
            '' DEFINE TABLE STYLE PARA GRID DEPARTAMENTOS
            Dim cTableStyle As DataGridTableStyle = dgDeptos.TableStyles(0)
            cTableStyle.MappingName = "DEPTOS"
            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "CLAVE_DEPTO"
            ColumnTextBox.HeaderText = "Clave"
            ColumnTextBox.Alignment = HorizontalAlignment.Left
            ColumnTextBox.Width = 50
            ColumnTextBox.NullText = ""
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)
            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "nombre_depto"
            ColumnTextBox.HeaderText = "Departamento"
            ColumnTextBox.Alignment = HorizontalAlignment.Left
            ColumnTextBox.Width = 200
            ColumnTextBox.NullText = ""
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)
            cTableStyle.ReadOnly = True
            cTableStyle.RowHeadersVisible = False
            cTableStyle.AllowSorting = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyleDepto_ : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Sets the staffing grid columns. Edit depends on this order: index 0 is the ID, 1 the
    ''' position key, 2 the position name, and 3 to 23 are porc0 to porc100 in steps of 5. Adding,
    ''' removing or reordering a column shifts the values Edit loads into the textboxes.
    ''' </summary>
    Private Sub SetTableStyleStaffing()
        Dim ColumnTextBox As New DataGridTextBoxColumn
        Dim cTableStyle As DataGridTableStyle

        Try
            cTableStyle = dgStaffing.TableStyles(0)

            '' DEFINE TABLE STYLE PARA GRID STAFFING
            cTableStyle.MappingName = "Staff"
            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "ID"
            ColumnTextBox.HeaderText = "Id"
            ColumnTextBox.Alignment = HorizontalAlignment.Left
            ' Width 0 hides the ID, but it stays at index 0 and remains in the bound row that
            ' Delete reads.
            ColumnTextBox.Width = 0
            ColumnTextBox.NullText = "0"
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)

            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "CLAVE_PUESTO"
            ColumnTextBox.HeaderText = "Clave"
            ColumnTextBox.Alignment = HorizontalAlignment.Left
            ColumnTextBox.Width = 50
            ColumnTextBox.NullText = ""
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)

            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "nombre_puesto"
            ColumnTextBox.HeaderText = "Puesto"
            ColumnTextBox.Alignment = HorizontalAlignment.Left
            ColumnTextBox.Width = 225
            ColumnTextBox.NullText = ""
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)

            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "porc0"
            ColumnTextBox.HeaderText = "0%"
            ColumnTextBox.Alignment = HorizontalAlignment.Right
            ColumnTextBox.Width = 35
            ColumnTextBox.NullText = "0"
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)
            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "porc5"
            ColumnTextBox.HeaderText = "5%"
            ColumnTextBox.Alignment = HorizontalAlignment.Right
            ColumnTextBox.Width = 35
            ColumnTextBox.NullText = "0"
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)
            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "porc10"
            ColumnTextBox.HeaderText = "10%"
            ColumnTextBox.Alignment = HorizontalAlignment.Right
            ColumnTextBox.Width = 35
            ColumnTextBox.NullText = "0"
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)
            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "porc15"
            ColumnTextBox.HeaderText = "15%"
            ColumnTextBox.Alignment = HorizontalAlignment.Right
            ColumnTextBox.Width = 35
            ColumnTextBox.NullText = "0"
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)
            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "porc20"
            ColumnTextBox.HeaderText = "20%"
            ColumnTextBox.Alignment = HorizontalAlignment.Right
            ColumnTextBox.Width = 35
            ColumnTextBox.NullText = "0"
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)
            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "porc25"
            ColumnTextBox.HeaderText = "25%"
            ColumnTextBox.Alignment = HorizontalAlignment.Right
            ColumnTextBox.Width = 35
            ColumnTextBox.NullText = "0"
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)
            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "porc30"
            ColumnTextBox.HeaderText = "30%"
            ColumnTextBox.Alignment = HorizontalAlignment.Right
            ColumnTextBox.Width = 35
            ColumnTextBox.NullText = "0"
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)
            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "porc35"
            ColumnTextBox.HeaderText = "35%"
            ColumnTextBox.Alignment = HorizontalAlignment.Right
            ColumnTextBox.Width = 35
            ColumnTextBox.NullText = "0"
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)
            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "porc40"
            ColumnTextBox.HeaderText = "40%"
            ColumnTextBox.Alignment = HorizontalAlignment.Right
            ColumnTextBox.Width = 35
            ColumnTextBox.NullText = "0"
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)
            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "porc45"
            ColumnTextBox.HeaderText = "45%"
            ColumnTextBox.Alignment = HorizontalAlignment.Right
            ColumnTextBox.Width = 35
            ColumnTextBox.NullText = "0"
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)
            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "porc50"
            ColumnTextBox.HeaderText = "50%"
            ColumnTextBox.Alignment = HorizontalAlignment.Right
            ColumnTextBox.Width = 35
            ColumnTextBox.NullText = "0"
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)
            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "porc55"
            ColumnTextBox.HeaderText = "55%  "
            ColumnTextBox.Alignment = HorizontalAlignment.Right
            ColumnTextBox.Width = 35
            ColumnTextBox.NullText = "0"
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)
            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "porc60"
            ColumnTextBox.HeaderText = "60%  "
            ColumnTextBox.Alignment = HorizontalAlignment.Right
            ColumnTextBox.Width = 35
            ColumnTextBox.NullText = "0"
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)
            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "porc65"
            ColumnTextBox.HeaderText = "65%  "
            ColumnTextBox.Alignment = HorizontalAlignment.Right
            ColumnTextBox.Width = 35
            ColumnTextBox.NullText = "0"
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)
            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "porc70"
            ColumnTextBox.HeaderText = "70%  "
            ColumnTextBox.Alignment = HorizontalAlignment.Right
            ColumnTextBox.Width = 35
            ColumnTextBox.NullText = "0"
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)
            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "porc75"
            ColumnTextBox.HeaderText = "75%  "
            ColumnTextBox.Alignment = HorizontalAlignment.Right
            ColumnTextBox.Width = 35
            ColumnTextBox.NullText = "0"
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)
            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "porc80"
            ColumnTextBox.HeaderText = "80%"
            ColumnTextBox.Alignment = HorizontalAlignment.Right
            ColumnTextBox.Width = 35
            ColumnTextBox.NullText = "0"
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)
            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "porc85"
            ColumnTextBox.HeaderText = "85%"
            ColumnTextBox.Alignment = HorizontalAlignment.Right
            ColumnTextBox.Width = 35
            ColumnTextBox.NullText = "0"
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)
            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "porc90"
            ColumnTextBox.HeaderText = "90%"
            ColumnTextBox.Alignment = HorizontalAlignment.Right
            ColumnTextBox.Width = 35
            ColumnTextBox.NullText = "0"
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)
            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "porc95"
            ColumnTextBox.HeaderText = "95%"
            ColumnTextBox.Alignment = HorizontalAlignment.Right
            ColumnTextBox.Width = 35
            ColumnTextBox.NullText = "0"
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)
            ColumnTextBox = New DataGridTextBoxColumn
            ColumnTextBox.MappingName = "porc100"
            ColumnTextBox.HeaderText = "100%"
            ColumnTextBox.Alignment = HorizontalAlignment.Right
            ColumnTextBox.Width = 40
            ColumnTextBox.NullText = "0"
            cTableStyle.GridColumnStyles.Add(ColumnTextBox)


            cTableStyle.ReadOnly = True
            cTableStyle.RowHeadersVisible = False
            cTableStyle.AllowSorting = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyleDepto_ : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the lookup helper over the current dtPUESTOS, pre-filtered by the typed key, showing
    ''' name and key. Only a returned row changes the textboxes, so an empty result leaves them as
    ''' they were.
    ''' </summary>
    Private Sub ayudaPuestos()
        Try
            Dim dRow As DataRow

            dRow = ayudaF4x_(dtPUESTOS, _
                    txtPuesto.Text.Trim, _
                    "Catálogo Puestos", _
                    "txt6", "Puesto", _
                    "cve10", "Clave", _
                    "", "", "", "")
            If dRow IsNot Nothing Then
                txtPuesto.Text = Trim(dRow.Item("cve10"))
                txtNombrePuesto.Text = Trim(dRow.Item("txt6"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaPuestos_ : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Empties the position fields and resets all twenty-one values to "0", so any value left
    ''' untouched is saved as 0 through Val.
    ''' </summary>
    Private Sub LimpiaCaptura_()
        txtPuesto.Text = ""
        txtNombrePuesto.Text = ""
        Txt0.Text = "0"
        Txt5.Text = "0"
        Txt10.Text = "0"
        Txt15.Text = "0"
        Txt20.Text = "0"
        Txt25.Text = "0"
        Txt30.Text = "0"
        Txt35.Text = "0"
        Txt40.Text = "0"
        Txt45.Text = "0"
        txt50.Text = "0"
        txt55.Text = "0"
        txt60.Text = "0"
        txt65.Text = "0"
        txt70.Text = "0"
        txt75.Text = "0"
        txt80.Text = "0"
        txt85.Text = "0"
        txt90.Text = "0"
        txt95.Text = "0"
        txt100.Text = "0"

    End Sub

    ''' <summary>
    ''' For column 2 only, returns False when the value is non-empty and no staffing row of the
    ''' company has that position key. Every other column, and an empty value, returns True. If an
    ''' exception occurs, a message is shown and the function ends with the Boolean default, False.
    ''' </summary>
    Private Function IsValidValue_(ByVal row As Integer, ByVal col As Integer, ByVal value As String) As Boolean
        Dim ddRow As DataRow()
        Try
            If col = 2 Then
                ddRow = dtSTAFFING.Select("CLAVE_PUESTO='" + value + "'")
                If value <> String.Empty And ddRow.Length < 1 Then
                    Return False
                End If
            End If


            Return True

        Catch ex As Exception
            MessageBox.Show("IsValidValue_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Loads the current staffing row into the capture panel and locks the position key. Save will
    ''' then find the existing keys and update rather than insert. An audit entry is written as soon
    ''' as the editor opens, and Save writes another when the change is stored.
    ''' </summary>
    Private Sub BtnEditar_Click(sender As Object, e As EventArgs) Handles BtnEditar.Click
        '' MANDA A CAPTURA 
        _ValorSelec = CveEmpresa.Trim
        Try

            m_CLAVE_SUCURSAL = dgSucursales.Item(dgSucursales.CurrentRowIndex, 0)
            m_CLAVE_DEPTO = dgDeptos.Item(dgDeptos.CurrentRowIndex, 0)

            pnlNew.Visible = True
            pnlBotones.Visible = False
            txtPuesto.Enabled = False
            ' The column indexes here follow the order set in SetTableStyleStaffing.
            txtPuesto.Text = dgStaffing.Item(dgStaffing.CurrentRowIndex, 1)
            m_CLAVE_PUESTO = txtPuesto.Text
            txtNombrePuesto.Text = dgStaffing.Item(dgStaffing.CurrentRowIndex, 2)
            Txt0.Text = dgStaffing.Item(dgStaffing.CurrentRowIndex, 3)
            Txt5.Text = dgStaffing.Item(dgStaffing.CurrentRowIndex, 4)
            Txt10.Text = dgStaffing.Item(dgStaffing.CurrentRowIndex, 5)
            Txt15.Text = dgStaffing.Item(dgStaffing.CurrentRowIndex, 6)
            Txt20.Text = dgStaffing.Item(dgStaffing.CurrentRowIndex, 7)
            Txt25.Text = dgStaffing.Item(dgStaffing.CurrentRowIndex, 8)
            Txt30.Text = dgStaffing.Item(dgStaffing.CurrentRowIndex, 9)
            Txt35.Text = dgStaffing.Item(dgStaffing.CurrentRowIndex, 10)
            Txt40.Text = dgStaffing.Item(dgStaffing.CurrentRowIndex, 11)
            Txt45.Text = dgStaffing.Item(dgStaffing.CurrentRowIndex, 12)
            txt50.Text = dgStaffing.Item(dgStaffing.CurrentRowIndex, 13)
            txt55.Text = dgStaffing.Item(dgStaffing.CurrentRowIndex, 14)
            txt60.Text = dgStaffing.Item(dgStaffing.CurrentRowIndex, 15)
            txt65.Text = dgStaffing.Item(dgStaffing.CurrentRowIndex, 16)
            txt70.Text = dgStaffing.Item(dgStaffing.CurrentRowIndex, 17)
            txt75.Text = dgStaffing.Item(dgStaffing.CurrentRowIndex, 18)
            txt80.Text = dgStaffing.Item(dgStaffing.CurrentRowIndex, 19)
            txt85.Text = dgStaffing.Item(dgStaffing.CurrentRowIndex, 20)
            txt90.Text = dgStaffing.Item(dgStaffing.CurrentRowIndex, 21)
            txt95.Text = dgStaffing.Item(dgStaffing.CurrentRowIndex, 22)
            txt100.Text = dgStaffing.Item(dgStaffing.CurrentRowIndex, 23)
            txtPuesto.Focus()

            _descripcionBITA = "STAFFING, " + "Operacion: " + "EDITAR"
            _descripcionBITA += ", Empresa: " + CveEmpresa.Trim
            _descripcionBITA += ", Sucursal: " + m_CLAVE_SUCURSAL.Trim
            _descripcionBITA += ", Departamento: " + m_CLAVE_DEPTO.Trim
            _descripcionBITA += ", Puesto: " + m_CLAVE_PUESTO.Trim
            _descripcionBITA += ", Porc0: " + Txt0.Text.Trim
            _descripcionBITA += ", Porc5: " + Txt5.Text.Trim
            _descripcionBITA += ", Porc10: " + Txt10.Text.Trim
            _descripcionBITA += ", Porc15: " + Txt15.Text.Trim
            _descripcionBITA += ", Porc20: " + Txt20.Text.Trim
            _descripcionBITA += ", Porc25: " + Txt25.Text.Trim
            _descripcionBITA += ", Porc30: " + Txt30.Text.Trim
            _descripcionBITA += ", Porc35: " + Txt35.Text.Trim
            _descripcionBITA += ", Porc40: " + Txt40.Text.Trim
            _descripcionBITA += ", Porc45: " + Txt45.Text.Trim
            _descripcionBITA += ", Porc50: " + txt50.Text.Trim
            _descripcionBITA += ", Porc55: " + txt55.Text.Trim
            _descripcionBITA += ", Porc60: " + txt60.Text.Trim
            _descripcionBITA += ", Porc65: " + txt65.Text.Trim
            _descripcionBITA += ", Porc70: " + txt70.Text.Trim
            _descripcionBITA += ", Porc75: " + txt75.Text.Trim
            _descripcionBITA += ", Porc80: " + txt80.Text.Trim
            _descripcionBITA += ", Porc85: " + txt85.Text.Trim
            _descripcionBITA += ", Porc90: " + txt90.Text.Trim
            _descripcionBITA += ", Porc95: " + txt95.Text.Trim
            _descripcionBITA += ", Porc100: " + txt100.Text.Trim

            CreaBitacora()

        Catch ex As Exception
            MessageBox.Show(" : " + ex.Message)
        End Try
        cmbEmpresa.SelectedValue = _ValorSelec.Trim
    End Sub

    ''' <summary>
    ''' Reloads everything for the selected company in a chain. The staffing table comes first, then
    ''' branches. The first cost centre picks the departments, and the first department picks the
    ''' positions. Staffing is then filtered by the first branch and department. An empty catalog
    ''' leaves its key as "", which passes down to the next query and to the filter.
    ''' </summary>
    Private Sub FiltraSDP()
        Dim cSucursal, cDepto, Pdepto As String
        Try
            CveEmpresa = cmbEmpresa.SelectedValue
            ' SetStaffing_ reads the combo again itself, so the company used for the staffing
            ' table and the one used for the catalogs below always match.
            Call SetStaffing_()

            cSucursal = "" : cDepto = "" : Pdepto = ""
            dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login.Trim, CveEmpresa.Trim)
            dtSUCURSALES.TableName = "SUCURSALES"
            dtSUCURSALES.DefaultView.AllowNew = False
            dgSucursales.DataSource = Nothing
            dgSucursales.DataSource = dtSUCURSALES
            If dtSUCURSALES.Rows.Count > 0 Then
                dgSucursales.Select(0)
                cSucursal = dgSucursales.Item(dgSucursales.CurrentRowIndex, 0)
            End If

            dtCENTROCOSTO = CLS_CATALOGOS.GetCatalogoCentrosCostoByEmpresa(CveEmpresa.Trim)
            dtCENTROCOSTO.TableName = "CENTROS"
            dtCENTROCOSTO.DefaultView.AllowNew = False
            dgCentroCosto.DataSource = Nothing
            dgCentroCosto.DataSource = dtCENTROCOSTO
            If dtCENTROCOSTO.Rows.Count > 0 Then
                dgCentroCosto.Select(0)
                ' Pdepto holds the first cost-centre key, which is only used to choose the
                ' departments.
                Pdepto = dgCentroCosto.Item(dgCentroCosto.CurrentRowIndex, 0)
            End If

            ' Departments are fetched per user, company and cost centre. The cost-centre handler
            ' repeats this query when another centre is chosen.
            dtDEPTOS = CLS_CATALOGOS.GetCatalogoDepartamentosByCentroCostoPfl(gUSUARIO.Login.Trim, CveEmpresa.Trim, Pdepto.Trim)
            dtDEPTOS.TableName = "DEPTOS"
            dtDEPTOS.DefaultView.AllowNew = False
            dgDeptos.DataSource = Nothing
            dgDeptos.DataSource = dtDEPTOS
            If dtDEPTOS.Rows.Count > 0 Then
                dgDeptos.Select(0)
                cDepto = dgDeptos.Item(dgDeptos.CurrentRowIndex, 0)
            End If

            dtPUESTOS = CLS_CATALOGOS.GetCatalogoPuestosDeptoPfl(gUSUARIO.Login.Trim, CveEmpresa.Trim, cDepto.Trim)
            dtPUESTOS.TableName = "PUESTOS"
            dtPUESTOS.DefaultView.AllowNew = False

            Call SetViewStaffing_(cSucursal.Trim, cDepto.Trim)
        Catch ex As Exception
            MessageBox.Show("FiltraSDP : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one audit row through CLS_PARAMETROS, containing the text cut to at most 2000
    ''' characters, today's date, the time as 24-hour HH:mm:ss, the login, the executable path with
    ''' the form name, and the COMPUTERNAME environment value. A failure is shown as a message and
    ''' does not undo the database change already made.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim wPARAMETROS As New CLS_PARAMETROS

            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            wPARAMETROS.Bita_Fecha = Now.Date
            wPARAMETROS.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            wPARAMETROS.Bita_Usuario = gUSUARIO.Login.Trim()
            wPARAMETROS.Bita_Ejecuta = Application.ExecutablePath + "   forma : " + Me.Name
            wPARAMETROS.Bita_Descripcion = _descripcionBITA
            wPARAMETROS.Bita_NombrePc = Environ("COMPUTERNAME")
            Call wPARAMETROS.InsertBitacoraUsuarios()

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Enables or disables the company combo, the New, Edit and Delete buttons, and the branch,
    ''' department and staffing grids together.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        btnNuevo.Enabled = Valor
        BtnEditar.Enabled = Valor
        btnBorrar.Enabled = Valor
        dgSucursales.Enabled = Valor
        dgDeptos.Enabled = Valor
        dgStaffing.Enabled = Valor
    End Sub


    Private Sub cmbEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Ignored until Load completes. After that, every company change reloads the whole form
        ' through FiltraSDP.
        If lContinua2 Then
            Call FiltraSDP()
        End If
    End Sub

    Private Sub LinkLabel1_Click(sender As Object, e As EventArgs) Handles LinkLabel1.Click
        ' Sequence 0 selects this form's first help video.
        Ejecuta_Link_Video(0)
    End Sub

    ''' <summary>
    ''' Builds the program name from the executable file name minus its last four characters, so
    ''' APP.exe becomes APP. The link is looked up by program, form name and sequence. A non-empty
    ''' link opens with Iexplore.exe, and an empty one shows a notice. If the file name is shorter
    ''' than four characters, Mid gets a negative length and throws, and the catch shows the generic
    ''' error.
    ''' </summary>
    Private Sub Ejecuta_Link_Video(Secuencia As Integer)
        Try
            Dim cPantalla As String
            Dim cNamePrograma As String
            Dim cLink As String

            cPantalla = Me.Name.Trim
            cNamePrograma = System.IO.Path.GetFileName(Application.ExecutablePath)
            cNamePrograma = Mid(cNamePrograma.Trim, 1, Len(cNamePrograma.Trim) - 4)

            cLink = CLS_CATALOGOS.GetLinkURLVideo(cNamePrograma.Trim, cPantalla.Trim, Secuencia)
            If cLink.Trim <> String.Empty Then
                Process.Start("Iexplore.exe", cLink.Trim)
            Else
                MessageBox.Show("La Pantalla " + cPantalla.Trim + " no Cuenta con Video de Ayuda.", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' On a cost-centre change, departments are reloaded for that centre. The first department, or
    ''' "" when none exist, picks the positions and, together with the current branch, filters the
    ''' staffing grid.
    ''' </summary>
    Private Sub dgCentroCosto_CurrentCellChanged(sender As Object, e As EventArgs) Handles dgCentroCosto.CurrentCellChanged
        Dim uCell As DataGridCell
        Dim cCentro As String
        uCell.RowNumber = dgCentroCosto.CurrentRowIndex
        uCell.ColumnNumber = 0
        dgCentroCosto.CurrentCell = uCell
        dgCentroCosto.Select(uCell.RowNumber)

        m_CLAVE_SUCURSAL = dgSucursales.Item(dgSucursales.CurrentRowIndex, 0)
        cCentro = dgCentroCosto.Item(dgCentroCosto.CurrentRowIndex, 0)

        m_CLAVE_DEPTO = ""
        dtDEPTOS = CLS_CATALOGOS.GetCatalogoDepartamentosByCentroCostoPfl(gUSUARIO.Login.Trim, CveEmpresa.Trim, cCentro.Trim)
        dtDEPTOS.TableName = "DEPTOS"
        dtDEPTOS.DefaultView.AllowNew = False
        dgDeptos.DataSource = Nothing
        dgDeptos.DataSource = dtDEPTOS
        If dtDEPTOS.Rows.Count > 0 Then
            dgDeptos.Select(0)
            m_CLAVE_DEPTO = dgDeptos.Item(dgDeptos.CurrentRowIndex, 0)
        End If

        dtPUESTOS = CLS_CATALOGOS.GetCatalogoPuestosDeptoPfl(gUSUARIO.Login.Trim, CveEmpresa.Trim, m_CLAVE_DEPTO.Trim)
        dtPUESTOS.TableName = "PUESTOS"
        dtPUESTOS.DefaultView.AllowNew = False


        Call SetViewStaffing_(m_CLAVE_SUCURSAL.Trim, m_CLAVE_DEPTO.Trim)
    End Sub

End Class
End Namespace
