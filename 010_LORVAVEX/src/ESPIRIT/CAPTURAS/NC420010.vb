' Shows one worker's calculated payroll concepts for a chosen company and payroll type in a
' read-only grid, and can copy that grid into Excel. Load clears the fields, creates the worker
' object and fills the company combo. That call cascades into the payroll combo and the worker
' list. Load then adds the grid column styles, and only then sets lContinua2, so the combo change
' handlers stay idle during setup. Leaving txtClaveTrabajador checks the key against
' dtTRABAJADORES, fills the header through mTRABAJADOR and the catalogs, and reloads the grid only
' when the key differs from the one kept in the box's Tag. The export reads headers and mapping
' names from the grid's first table style and writes them, plus the bound table's rows, through
' late-bound Excel automation.
Imports LORVAVEX.PROCNASA.Funciones

Namespace ESPIRIT.CAPTURAS
Public Class NC420010
    ''' <summary>
    ''' One instance is reused for every lookup; LoadTrabajador sets its Clave before asking it to
    ''' load, so its properties always describe the last key loaded.
    ''' </summary>
    Dim mTRABAJADOR As CLS_TRABAJADOR
    Dim dtCOMPANIAS As DataTable
    ''' <summary>
    ''' Holds the workers with a payroll calculation for the current company and payroll type. It is
    ''' replaced by every FiltraPorTrabajadores call and stays Nothing until the first one.
    ''' </summary>
    Dim dtTRABAJADORES As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtDEPTOS As DataTable
    Dim dtPUESTOS As DataTable
    ''' <summary>
    ''' Stays True except while the search dialog is open, so the focus loss caused by the dialog
    ''' does not trigger key validation in LostFocus.
    ''' </summary>
    Dim lContinua As Boolean = True
    ''' <summary>
    ''' Both filters are taken from the combos' SelectedValue and are passed trimmed to every
    ''' catalog and payroll query.
    ''' </summary>
    Dim FiltroEmpresa As String
    Dim FiltroNomina As String
    ''' <summary>
    ''' Stays False until Load has finished, because Load already runs the filters through
    ''' SetCatalogosGenerales; binding the combos must not start them a second time.
    ''' </summary>
    Dim lContinua2 As Boolean = False

    ''' <summary>
    ''' The order matters: LimpiaCampos resets Tag and the grid first, and the catalogs must be
    ''' loaded before keys can be validated.
    ''' </summary>
    Private Sub NC420010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LimpiaCampos()

        mTRABAJADOR = New CLS_TRABAJADOR

        SetCatalogosGenerales()

        ' Adds the columns to the grid's first table style, which must already exist, so the
        ' export later finds its headers there.
        SetTableStyle2_()

        lContinua2 = True

    End Sub

    Private Sub NC420010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Makes Enter move focus like Tab, so the LostFocus validation runs when the user presses
        ' Enter in the key box.
        If e.KeyCode = Windows.Forms.Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' Clearing also empties Tag, so the next valid key always reloads the grid, even if it is
        ' the same key as before.
        LimpiaCampos()

        txtClaveTrabajador.Focus()

    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Disposing the form closes it.
        Me.Dispose(True)
    End Sub

    Private Sub txtClaveTrabajador_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.GotFocus

        sbpMensaje.Text = "<F4>Busqueda por nombre"

    End Sub

    Private Sub txtClaveTrabajador_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveTrabajador.KeyDown
        If e.KeyCode = Windows.Forms.Keys.F4 Then
            ' lContinua is lowered around the dialog so the focus leaving the box does not
            ' validate the half-typed key; validation happens later, on the next real focus loss.
            lContinua = False
            ayudaTrabajadoresByNombre_()
            lContinua = True
        End If

    End Sub

    Private Sub txtClaveTrabajador_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.DoubleClick
        lContinua = False
        ayudaTrabajadoresByNombre_()
        lContinua = True

    End Sub

    Private Sub txtClaveTrabajador_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.LostFocus
        Try
            ' The empty check comes first, so a box cleared after an unknown key can lose focus
            ' again without another message.
            If lContinua = True Then
                If txtClaveTrabajador.Text.Trim() <> String.Empty Then

                    sbpMensaje.Text = ""

                    ' Single quotes are doubled so the key is matched literally by the filter
                    ' expression, e.g. O'A becomes CLAVE_TRABAJADOR='O''A'.
                    If dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & txtClaveTrabajador.Text.Trim().Replace("'", "''") & "'").Length > 0 Then
                        LoadTrabajador(txtClaveTrabajador.Text.Trim)
                        ' Tag keeps the last key whose grid was shown; revisiting that key
                        ' refreshes only the header and skips the payroll query.
                        If txtClaveTrabajador.Text.Trim() <> txtClaveTrabajador.Tag Then
                            ShowNominaTrabajador(txtClaveTrabajador.Text.Trim)
                        End If
                        txtClaveTrabajador.Tag = txtClaveTrabajador.Text.Trim
                    Else
                        MessageBox.Show("Clave del Trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ' The text is cleared before focus returns, so the next LostFocus exits
                        ' early instead of showing the message again.
                        txtClaveTrabajador.Text = ""
                        txtClaveTrabajador.Focus()
                    End If
                Else
                    Exit Sub


                End If
            End If
        Catch ex As Exception
            ' Any failure, including a lookup made before dtTRABAJADORES is loaded, ends up in
            ' this message.
            MessageBox.Show("txtClave_LostFocus : " & ex.Message)
        End Try
    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        ' Any cell click is moved back to column 0 of the same row and the whole row is
        ' highlighted, so the grid acts as a row selector.
        Dim intCellIndex As New DataGridCell

        intCellIndex.RowNumber = Me.dgDatos.CurrentRowIndex
        intCellIndex.ColumnNumber = 0
        Me.dgDatos.CurrentCell = intCellIndex
        Me.dgDatos.Select(intCellIndex.RowNumber)
    End Sub

#Region "Metodos"
    ''' <summary>
    ''' Loads only the companies the logged-in user is allowed to see; when there are none, every
    ''' input is disabled and nothing further is loaded.
    ''' </summary>
    Private Sub SetCatalogosGenerales()

        '*********** Obtiene catalogo de COMPAÑIAS 
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If (Not dtCOMPANIAS Is Nothing) AndAlso (dtCOMPANIAS.Rows.Count > 0) Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0

            HabilitaDesa(True)

            ' Called directly because lContinua2 is still False during Load, so the combo event
            ' does not run it.
            FiltraPorEmpresa()
        Else
            HabilitaDesa(False)
        End If

    End Sub

    ''' <summary>
    ''' Fills the header labels from the worker object; the branch, department and position keys
    ''' written here are read back by SetDescripcionesFromCatalgoos.
    ''' </summary>
    Private Sub LoadTrabajador(ByVal ClaveTrabajador As String)
        Try
            With mTRABAJADOR
                .Clave = ClaveTrabajador
                .LoadKardexBasico()

                lblNombre.Text = .Paterno.Trim & " " & .Materno.Trim & " " & .Nombre.Trim
                ' With no FechaAlta, the ingreso date is shown as the alta date and the ingreso
                ' label stays blank; otherwise both dates are shown. IIf evaluates both branches
                ' either way.
                lblFechaAlta.Text = IIf(.FechaAlta = Nothing, .FechaIngreso.ToShortDateString, .FechaAlta)
                lblFechaIngreso.Text = IIf(.FechaAlta = Nothing, "", .FechaIngreso.ToShortDateString)

                lblClaveSucursal.Text = .ClaveSucursal.Trim
                lblClaveDepto.Text = .ClaveDepartamento.Trim
                lblClavePuesto.Text = .ClavePuesto.Trim

                ' The photo comes from the worker object and replaces any previous image.
                picFoto.Image = .GetFotografia()

            End With

            '******** Se obtienen las descripciones de los caras del encabezado

            SetDescripcionesFromCatalgoos()

        Catch ex As Exception
            MessageBox.Show("LoadTrabajador : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds an empty CONCEPTOS table with key, description, three numeric capture columns and a
    ''' total, and binds it to the enabled grid.
    ''' </summary>
    Private Sub CreateTablaConceptos()
        Dim dtConceptos As New DataTable("CONCEPTOS")
        Dim drCol As DataColumn
        Try
            drCol = New DataColumn("CLAVE_CONCEPTO")
            drCol.DataType = GetType(String)
            dtConceptos.Columns.Add(drCol)

            drCol = New DataColumn("descripcion")
            drCol.DataType = GetType(String)
            dtConceptos.Columns.Add(drCol)

            drCol = New DataColumn("cap1")
            drCol.DataType = GetType(Double)
            dtConceptos.Columns.Add(drCol)

            drCol = New DataColumn("cap2")
            drCol.DataType = GetType(Double)
            dtConceptos.Columns.Add(drCol)

            drCol = New DataColumn("cap3")
            drCol.DataType = GetType(Double)
            dtConceptos.Columns.Add(drCol)

            drCol = New DataColumn("total")
            drCol.DataType = GetType(Double)
            dtConceptos.Columns.Add(drCol)

            dgDatos.Enabled = True
            dgDatos.DataSource = dtConceptos

        Catch ex As Exception
            MessageBox.Show("CreateTableConceptos_ : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Adds a zero-width ID column followed by concept and amount columns, with a wider total
    ''' format, and makes the grid read-only without row headers.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            With dgDatos.TableStyles(0)
                Dim cs As New DataGridTextBoxColumn
                cs.MappingName = "ID"
                cs.HeaderText = "ID"
                cs.Width = 0
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "CLAVE_CONCEPTO"
                cs.HeaderText = "Clave"
                cs.Width = 70
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "descripcion"
                cs.HeaderText = "Descripción"
                cs.Width = 278
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "Cap1"
                cs.HeaderText = "Cap 1"
                cs.Format = "##0.00"
                cs.Alignment = HorizontalAlignment.Right
                cs.Width = 70
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "Cap2"
                cs.HeaderText = "Cap 2"
                cs.Format = "##0.00"
                cs.Alignment = HorizontalAlignment.Right
                cs.Width = 70
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "Cap3"
                cs.HeaderText = "Cap 3"
                cs.Format = "##0.00"
                cs.Alignment = HorizontalAlignment.Right
                cs.Width = 70
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "Total"
                cs.HeaderText = "Total"
                cs.Format = "#,###,##0.00"
                cs.Alignment = HorizontalAlignment.Right
                cs.Width = 100
                .GridColumnStyles.Add(cs)

                .RowHeadersVisible = False

                .ReadOnly = True

            End With

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Each MappingName must match a column returned by the payroll query; styles without a
    ''' matching column are not shown. The style order is also the column order of the Excel export.
    ''' </summary>
    Private Sub SetTableStyle2_()
        Dim cs As New DataGridTextBoxColumn
        Try
            With dgDatos.TableStyles(0)


                cs = New DataGridTextBoxColumn
                cs.MappingName = "CLAVE_CONCEPTO"
                cs.HeaderText = "Clave"
                cs.Alignment = HorizontalAlignment.Left
                cs.Width = 55
                cs.NullText = ""
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "descripcion"
                cs.HeaderText = "Descripcion"
                cs.Alignment = HorizontalAlignment.Left
                cs.NullText = ""
                cs.Width = 180
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "Capturado"
                cs.HeaderText = "Captura"
                cs.Alignment = HorizontalAlignment.Left
                cs.NullText = ""
                cs.Width = 54
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "Cap1"
                cs.HeaderText = "Cap 1"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = ""
                cs.Width = 63
                ' With this format, 1234.5 is shown as 1,234.50.
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "Cap2"
                cs.HeaderText = "Cap 2"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = ""
                cs.Width = 63
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "Cap3"
                cs.HeaderText = "Cap 3"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = ""
                cs.Width = 63
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "Total"
                cs.HeaderText = "Total"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = ""
                cs.Width = 63
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "Exento"
                cs.HeaderText = "Exento"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = ""
                cs.Width = 63
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "Gravado"
                cs.HeaderText = "Gravado"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = ""
                cs.Width = 63
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                ' Read-only because the screen only consults the payroll; nothing is written back.
                .ReadOnly = True
                .RowHeadersVisible = False

            End With

        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Unbinding first keeps the previous worker's rows from staying visible if the query fails.
    ''' </summary>
    Private Sub ShowNominaTrabajador(ByVal ClaveTrabajador As String)
        Try
            Dim dtTEMP As DataTable

            dgDatos.DataSource = Nothing

            ' The concepts are queried by company, payroll type and worker key, all trimmed.
            dtTEMP = CLS_CONCEPTO.GetNominaByTrabajador3(FiltroEmpresa.Trim, FiltroNomina.Trim, ClaveTrabajador.Trim)
            If Not dtTEMP Is Nothing Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dtTEMP
                dgDatos.Select(0)

                ' Export is allowed only when the worker actually has rows; an empty result leaves
                ' the button disabled.
                btnExcel.Enabled = IIf(dtTEMP.Rows.Count > 0, True, False)

            End If

        Catch ex As Exception
            MessageBox.Show("ShowNominaTrabajador : " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Unlike ayudaTrabajadoresByNombre_, this passes the current text as the initial search value
    ''' and does not trim the chosen key.
    ''' </summary>
    Private Sub ayudaTrabajadores_()
        Try
            Dim dr As DataRow

            dr = ayudaF4x_(dtTRABAJADORES, _
                                txtClaveTrabajador.Text, _
                               "Catálogo de Trabajadores", _
                               "nombre_completo", "Nombre", _
                               "CLAVE_TRABAJADOR", "Clave", _
                               "", "", "", "")

            If Not dr Is Nothing Then
                txtClaveTrabajador.Text = dr("CLAVE_TRABAJADOR")
            End If

        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Resets every header label, the photo, the grid and the Export button. Resetting Tag is what
    ''' forces the next valid key to reload the grid.
    ''' </summary>
    Private Sub LimpiaCampos()
        Dim dgtableTemp As New DataGridTableStyle
        txtClaveTrabajador.Text = ""
        txtClaveTrabajador.Tag = ""
        lblNombre.Text = ""
        lblClaveSucursal.Text = ""
        lblDescSucursal.Text = ""
        lblClaveDepto.Text = ""
        lblDescDepto.Text = ""
        lblClavePuesto.Text = ""
        lblDescPuesto.Text = ""
        lblFechaAlta.Text = ""
        lblFechaIngreso.Text = ""
        btnExcel.Enabled = False
        picFoto.Image = Nothing

        dgDatos.Enabled = False
        dgDatos.DataSource = Nothing

    End Sub

    ''' <summary>
    ''' Turns the keys shown in the labels into names by searching the current company's catalogs; a
    ''' key with no match leaves its description empty.
    ''' </summary>
    Private Sub SetDescripcionesFromCatalgoos()
        Dim drTemp() As DataRow
        Dim descSucursal As String = ""
        Dim descDepto As String = ""
        Dim descPuesto As String = ""

        Try
            '************* Descripciones para Sucursales
            drTemp = dtSUCURSALES.Select("CLAVE_SUCURSAL='" & lblClaveSucursal.Text.Trim & "'")
            If drTemp.Length > 0 Then
                descSucursal = drTemp(0)("nombre_sucursal")
            End If

            '************* Descripciones para Departamentos
            drTemp = dtDEPTOS.Select("CLAVE_DEPTO='" & lblClaveDepto.Text.Trim & "'")
            If drTemp.Length > 0 Then
                descDepto = drTemp(0)("nombre_depto")
            End If

            '************* Descripciones para Puestos
            drTemp = dtPUESTOS.Select("CLAVE_PUESTO='" & lblClavePuesto.Text.Trim & "'")
            If drTemp.Length > 0 Then
                descPuesto = drTemp(0)("nombre_puesto")
            End If

            lblDescSucursal.Text = descSucursal
            lblDescDepto.Text = descDepto
            lblDescPuesto.Text = descPuesto

        Catch ex As Exception
            MessageBox.Show("SetDescripcionesFromCatalgoos : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the worker search with no initial value; the chosen key is trimmed before it goes into
    ''' the box.
    ''' </summary>
    Private Sub ayudaTrabajadoresByNombre_()
        Try
            Dim dr As DataRow

            dr = ayudaF4x_(dtTRABAJADORES, _
                                "", _
                               "Catálogo de Trabajadores", _
                               "nombre_completo", "Nombre", _
                               "CLAVE_TRABAJADOR", "Clave", _
                               "", "", "", "")

            If Not dr Is Nothing Then
                txtClaveTrabajador.Text = Trim(dr("CLAVE_TRABAJADOR"))
            End If

        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)

        End Try
    End Sub


    ''' <summary>
    ''' Reloads the payroll types for the chosen company and then the worker list. When the company
    ''' has no payroll types, key entry is disabled.
    ''' </summary>
    Private Sub FiltraPorEmpresa()

        FiltroEmpresa = cmbEmpresa.SelectedValue

        '****** Se llena catalogo de tipos de nominas
        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login, FiltroEmpresa)
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        ' An explicit index and call are needed so the worker list always follows the first
        ' payroll type, whatever the combo events have already done.
        If cmbNomina.Items.Count > 0 Then
            cmbNomina.SelectedIndex = 0

            FiltraPorTrabajadores()
        Else
            Me.txtClaveTrabajador.Enabled = False
            Me.btnAceptar.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Reloads the workers calculated in the chosen payroll and, only when there are some, the
    ''' branch, department and position catalogs for the company.
    ''' </summary>
    Private Sub FiltraPorTrabajadores()

        FiltroNomina = cmbNomina.SelectedValue
        ' The grid of a new company or payroll type must be reloaded even for the same key.
        txtClaveTrabajador.Tag = ""

        dtTRABAJADORES =
                CLS_TRABAJADOR.GetTrabajadoresCalculoNominaPorEmpresa(gUSUARIO.Login, FiltroEmpresa.Trim, FiltroNomina.Trim)

        ' Zero rows means this payroll has not been calculated, so key entry is blocked and the
        ' user is told.
        If dtTRABAJADORES.Rows.Count > 0 Then
            Me.txtClaveTrabajador.Enabled = True
            Me.btnAceptar.Enabled = True

            txtClaveTrabajador.Focus()

            '********** Se obtienen los catalogos generales
            dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa.Trim)
            dtDEPTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa.Trim)
            dtPUESTOS = CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa.Trim)
        Else
            Me.txtClaveTrabajador.Enabled = False
            Me.btnAceptar.Enabled = False

            MessageBox.Show("No existe calculo en la nomina " & cmbNomina.Text.Trim, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End If

    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua2 Then
            FiltraPorEmpresa()
        End If
    End Sub

    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        ' The index check skips change events where no payroll type is selected, such as while the
        ' list is being rebound.
        If lContinua2 AndAlso cmbNomina.SelectedIndex >= 0 Then
            FiltraPorTrabajadores()
        End If
    End Sub
    ''' <summary>
    ''' Turns all four inputs on or off together; it is used only at load, depending on whether the
    ''' user has any companies.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        Me.cmbEmpresa.Enabled = Valor
        Me.cmbNomina.Enabled = Valor
        Me.txtClaveTrabajador.Enabled = Valor
        Me.btnAceptar.Enabled = Valor
    End Sub
#End Region

#Region "Exportar"

    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        ExportaDataGridToExcel(dgDatos)
    End Sub
    ''' <summary>
    ''' Writes the grid to a new one-sheet workbook: headers from the first table style in row 1,
    ''' then one row per DataTable row. For example, the nine styles from SetTableStyle2_ fill
    ''' columns 1 to 9, and the first data row lands in row 2.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim oExcel As Object = Nothing
        Dim oBook As Object
        Dim oRow As DataRow
        Dim RowExcel As Integer = 1
        Dim y As Integer
        Dim msg As String
        ' Each array has 201 slots, so a style with more column styles than that overflows into
        ' the Catch.
        Dim arrHeaders(200) As String
        Dim arrMapping(200) As String
        Dim dgStyle As DataGridTableStyle
        Dim ColStyle As DataGridColumnStyle
        Dim Contador As Integer = 0
        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

                'Se define la Hoja inicial de Excel
                RowExcel = 1
                y = 0

                '************** Se obtiene el estilo del grid (Columnas visibles y las cabeceras de columnas)
                If Not Datos.TableStyles.Item(0) Is Nothing Then
                    dgStyle = Datos.TableStyles.Item(0)
                    For Each ColStyle In dgStyle.GridColumnStyles
                        arrHeaders(Contador) = ColStyle.HeaderText
                        arrMapping(Contador) = ColStyle.MappingName
                        Contador += 1
                    Next
                End If

                ' Late-bound automation requires Excel on the machine; if it cannot be created,
                ' the Catch shows the error and nothing is exported.
                oExcel = CreateObject("Excel.Application")

                ' oBook is the Application object itself, so Cells refers to the active sheet of
                ' the workbook just added.
                oBook = oExcel
                oBook.SheetsInNewWorkbook = 1
                oBook.Workbooks.Add()

                oBook.Worksheets(1).Select()

                For y = 0 To Contador - 1
                    msg = arrHeaders(y)
                    oBook.Cells(RowExcel, y + 1).Value = msg
                Next
                RowExcel += 1

                ' Rows are read from the bound DataTable in table order, not in any order shown by
                ' the grid.
                For Each oRow In CType(Datos.DataSource, DataTable).Rows

                    'Crea las columnas requeridas
                    y = 1
                    For y = 0 To Contador - 1
                        ' A style whose mapping name is not a column in the table throws here, and
                        ' the export ends through the Catch.
                        oBook.Cells(RowExcel, y + 1).Value = oRow(arrMapping(y).Trim)
                    Next

                    RowExcel += 1
                Next

                ' Excel is shown only after all cells are written, then handed to the user, who
                ' saves or closes it.
                oExcel.Visible = True
                oBook = Nothing

            End If
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            If oExcel IsNot Nothing Then
                ' Only this program's COM reference is released; Excel is never told to quit, so
                ' the visible workbook stays open.
                If System.Runtime.InteropServices.Marshal.IsComObject(oExcel) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oExcel)
            End If
        End Try
    End Sub
#End Region
End Class
End Namespace
