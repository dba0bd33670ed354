' Lets the user choose a company, payroll type, period, exercise, branches and concepts, then runs
' a report stored procedure and shows the rows in a DataGrid, with export to Excel through a
' DevExpress grid. Load calls SetObjetosGenerales, which fills the company combo and cascades into
' FiltraPorEmpresa and then FiltraPeriodos. _lcontinua keeps the company and payroll combo
' handlers from running that cascade again until Load finishes. RealizarConsulta turns the checked
' branches and concepts into quoted list strings, and ShowReporte_ passes them with Operacion, the
' dates and the month selector to the procedure. SetTableStyle_ formats the result, and Habilita
' enables refresh and export only while rows are shown.
Imports LORVAVEX.MINETRA.SistemaPresentacion.MODULO_PUBLICO
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports System.Data.SqlClient
Imports DevExpress.XtraGrid.Columns
Namespace ESPIRIT.CAPTURAS
Public Class NR200010
    Dim mPERIODO As CLS_PERIODO
    Dim dtEMPRESA As DataTable
    Dim dtPERIODOS As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtCONCEPTOS As DataTable
    Dim dtEJERCICIOS As DataTable
    ''' <summary>
    ''' Company key read from cmbEmpresa; FiltraPorEmpresa sets it, and FiltraPeriodos and
    ''' ShowReporte_ read it.
    ''' </summary>
    Dim _cveempresa As String
    Dim _cvetiponomina As String

    ''' <summary>
    ''' Stays False while Load binds the combos, so their SelectedIndexChanged handlers skip the
    ''' refiltering that SetObjetosGenerales does directly; Load sets it True at the end.
    ''' </summary>
    Dim _lcontinua As Boolean = False
    ''' <summary>
    ''' Whether every branch (lSeleccionado) or concept (lseleccionado2) is checked; seleccionarTodo
    ''' flips it, so starting from False the first call checks all items.
    ''' </summary>
    Dim lSeleccionado As Boolean = False
    Dim lseleccionado2 As Boolean = False
    ''' <summary>
    ''' Filled by RealizarConsulta as parenthesized quoted lists such as ('01','07') and passed as
    ''' text to the report procedure.
    ''' </summary>
    Dim CadenaFiltro As String
    Dim CadenaConceptos As String
    Dim _ProcedeConsulta As Boolean
    Dim tipoPDC As String
    ''' <summary>
    ''' One-letter operation code set by ValidaOperacion from the selected tab.
    ''' </summary>
    Dim Operacion As String

    Private Sub NR200010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' Defaults and catalogs must be loaded before _lcontinua turns True, or the combo
            ' handlers would refilter during binding.
            SetObjetosGenerales()
            ' Export and refresh stay disabled until a query returns rows.
            Habilita(False)
            _lcontinua = True
        Catch ex As Exception
            MessageBox.Show("NR200010_Load : " & ex.Message)
        End Try
    End Sub
    Private Sub SetObjetosGenerales()

        ' Setting index 0 raises each control's change handler, so the concept list and the month
        ' list in cmbMBA are filled here too.
        cmbTipoConcepto.SelectedIndex = 0
        cmbTipoMes.SelectedIndex = 0
        tcOperacion.SelectedIndex = 0

        ' Operacion must be set before any query, because ShowReporte_ calls Trim on it and a
        ' Nothing value would throw.
        ValidaOperacion()

        lseleccionado2 = False

        dtpDel.Value = Now
        dtpAl.Value = Now

        ' Companies are limited to the logged-in user; when none come back, no catalog below is
        ' loaded and the lists stay empty.
        dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If dtEMPRESA IsNot Nothing Then
            If dtEMPRESA.Rows.Count > 0 Then
                cmbEmpresa.DataSource = dtEMPRESA
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                '***********************************************************
                cmbEmpresa.SelectedIndex = 0
                '***********************************************************

                tipoPDC = Mid(cmbTipoConcepto.Text, 1, 1)

                dtCONCEPTOS = GetCatalogoConceptosPDC(tipoPDC, "", "")

                infochkSucursales2(chkConceptos, dtCONCEPTOS, "clave_nombre", "CLAVE_CONCEPTO")

                ' lseleccionado2 was reset to False above, so this call flips it to True and
                ' checks every concept.
                lseleccionado2 = seleccionarTodo(chkConceptos, btnSeleccionar2, lseleccionado2)


                ' Called directly because cmbEmpresa's change handler is still gated by
                ' _lcontinua.
                FiltraPorEmpresa()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Reloads everything that depends on the company: exercises with origin "Normal", the user's
    ''' payroll types, branches with all of them checked, and finally the periods.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        lSeleccionado = False
        _cveempresa = CType(cmbEmpresa.SelectedValue, String)

        dtEJERCICIOS = CLS_CATALOGOS.GetEjerciciosAcumuladosEmpresaByOrigen(_cveempresa.Trim, "Normal")
        cmbEjercicio.DataSource = dtEJERCICIOS
        cmbEjercicio.DisplayMember = "ejercicio"
        cmbEjercicio.ValueMember = "ejercicio"
        ' With no exercises the combo is disabled, and ShowReporte_ then sends its empty text as
        ' @EJERCICIO.
        If Not dtEJERCICIOS Is Nothing AndAlso dtEJERCICIOS.Rows.Count > 0 Then
            cmbEjercicio.SelectedIndex = 0
            cmbEjercicio.Enabled = True
        Else
            cmbEjercicio.Enabled = False
        End If

        ' Once _lcontinua is True, binding this combo raises its change handler and FiltraPeriodos
        ' runs; the direct call at the end covers the load case, when the handler is gated.
        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login.Trim, _cveempresa.Trim)
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        '********************************************************
        If cmbNomina.Items.Count > 0 Then cmbNomina.SelectedIndex = 0
        '********************************************************
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login.Trim, _cveempresa.Trim)

        infochkSucursales2(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        lSeleccionado = seleccionarTodo(chkSucursales, btnSeleccionar, lSeleccionado)

        FiltraPeriodos()
    End Sub
    Private Sub FiltraPeriodos()
        ' Convert.ToString returns an empty string for Nothing, so Trim does not fail when the
        ' company has no payroll types.
        _cvetiponomina = Convert.ToString(cmbNomina.SelectedValue)
        dtPERIODOS = CLS_GENERAL.GetPeriodosByTipoNominaEmpresa(_cvetiponomina.Trim, _cveempresa.Trim)
        cmbPeriodos.DataSource = dtPERIODOS
        ' No ValueMember is set; ShowReporte_ reads the period key from cmbPeriodos.Text, which
        ' shows CLAVE_PERIODO.
        cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
        '********************************************************
        If dtPERIODOS IsNot Nothing Then
            If dtPERIODOS.Rows.Count > 0 Then
                '********************************************************
                cmbPeriodos.SelectedIndex = 0
                '********************************************************
            End If
        End If
    End Sub

    Private Sub NR200010_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control, as Tab does.
        If e.KeyCode = Keys.Enter Then ProcessTabKey(True)
    End Sub
    Private Sub NR200010_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

    End Sub

    ''' <summary>
    ''' Copies the DataGrid's table into the DevExpress grid and clears GridView1's columns first,
    ''' so the columns are rebuilt from this result's schema, which changes with the query. Auto
    ''' width is turned off so each column keeps its own width in the export.
    ''' </summary>
    Private Sub btnImprimir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImprimir.Click

        Dim dttable As DataTable

        dttable = dgDatos.DataSource
        dgDatosDx.DataSource = Nothing
        GridView1.Columns.Clear()
        dgDatosDx.DataSource = dttable
        GridView1.OptionsView.ColumnAutoWidth = False
        CLS_Excel.ExportAndOpenExcelFile(dgDatosDx)

    End Sub
    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Disposing the form closes it.
        Dispose(True)
    End Sub
    ''' <summary>
    ''' Moves the current cell to column 0 of the current row and selects that whole row, so
    ''' clicking any cell highlights the full row.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged

        Dim CurrentRow As Integer
        Dim dgCeldaActual As New DataGridCell

        CurrentRow = dgDatos.CurrentRowIndex

        dgCeldaActual.RowNumber = CurrentRow
        dgCeldaActual.ColumnNumber = 0

        dgDatos.CurrentCell = dgCeldaActual
        dgDatos.Select(dgCeldaActual.RowNumber)

    End Sub
    Private Sub ShowReporte_()
        Dim oConn As SqlConnection
        Dim oCmdSel As SqlCommand
        Dim oDadSel As SqlDataAdapter

        Dim oDtsDatos As New DataTable


        Try

            oConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oCmdSel = New SqlCommand
            oCmdSel.Connection = oConn
            ' CommandTimeout is in seconds, so this allows a very long procedure run.
            oCmdSel.CommandTimeout = 30000
            oCmdSel.CommandType = CommandType.StoredProcedure
            oCmdSel.CommandText = "sp_CLS_REPORTE_ReportePorCentroDeCostosByPeriodo_"

            oCmdSel.Parameters.Add("@CLAVE_EMPRESA", _cveempresa.Trim)
            oCmdSel.Parameters.Add("@CLAVE_NOMINA", _cvetiponomina.Trim)
            oCmdSel.Parameters.Add("@CLAVE_PERIODO", cmbPeriodos.Text.Trim)
            ' The branch and concept filters travel as single text values in the "('a','b')" form
            ' built by RealizarConsulta.
            oCmdSel.Parameters.Add("@FILTRO_SUCURSAL", CadenaFiltro.Trim)
            oCmdSel.Parameters.Add("@FILTRO_CONCEPTOS", CadenaConceptos.Trim)
            oCmdSel.Parameters.Add("@OPERACION", Operacion.Trim)
            oCmdSel.Parameters.Add("@FECDEL", dtpDel.Value.Date)
            oCmdSel.Parameters.Add("@FECAL", dtpAl.Value.Date)
            ' The first character of the accumulation type text is sent, following the same rule
            ' as the concept type.
            oCmdSel.Parameters.Add("@TIPOACUM", Mid(cmbTipoMes.Text.Trim, 1, 1))
            ' List index plus one: "Marzo" at index 2 sends 3 and "Bim 4" at index 3 sends 4; for
            ' the third cmbTipoMes option the list is cleared, the index is -1, and 0 is sent.
            oCmdSel.Parameters.Add("@MBA", cmbMBA.SelectedIndex + 1)
            oCmdSel.Parameters.Add("@EJERCICIO", cmbEjercicio.Text.Trim)
            oDadSel = New SqlDataAdapter(oCmdSel)
            oDadSel.Fill(oDtsDatos)

            ' The name must match the MappingName "REPORTE" in SetTableStyle_, or the style is not
            ' applied.
            oDtsDatos.TableName = "REPORTE"

            ' Hides the DataGrid's blank new-row line.
            oDtsDatos.DefaultView.AllowNew = False

            ' Rows turn on the grid, styles and buttons; an empty result clears the grid and
            ' disables export and refresh.
            If Not oDtsDatos Is Nothing AndAlso oDtsDatos.Rows.Count > 0 Then
                _ProcedeConsulta = True
                dgDatos.Enabled = True
                dgDatos.DataSource = oDtsDatos
                Me.SetTableStyle_()
                Habilita(True)
            Else
                _ProcedeConsulta = False
                MessageBox.Show("No Existe Informacion a Mostrar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                dgDatos.Enabled = False
                dgDatos.DataSource = Nothing
                Habilita(False)
            End If

        Catch ex As Exception
            MessageBox.Show("ShowReporte_ : " & ex.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If oCmdSel IsNot Nothing Then oCmdSel.Dispose()
            oDtsDatos.Dispose()
            If oDadSel IsNot Nothing Then oDadSel.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Runs the concept catalog procedure with the type and two extra filters, which this form
    ''' passes as empty strings. On an error it shows a message and the function ends without a
    ''' Return, so the caller gets Nothing and binds that to chkConceptos.
    ''' </summary>
    Public Shared Function GetCatalogoConceptosPDC(ByVal tipo As String, ByVal Con2SN As String, ByVal ConIETU As String) As DataTable

        Dim oConn As SqlConnection
        Dim oCmdSel As SqlCommand
        Dim oDadSel As SqlDataAdapter
        Dim oDtsDatos As New DataTable
        Dim oDtsResultado As DataTable


        Try
            oConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oCmdSel = New SqlCommand
            oCmdSel.Connection = oConn
            oCmdSel.CommandTimeout = 30000
            oCmdSel.CommandType = CommandType.StoredProcedure
            oCmdSel.CommandText = "sp_R_CatalogoConceptosPDC_"
            oCmdSel.Parameters.Add("@TIPO", tipo.Trim)
            oCmdSel.Parameters.Add("@con2SN", Con2SN.Trim)
            oCmdSel.Parameters.Add("@conIETU", ConIETU.Trim)
            oDadSel = New SqlDataAdapter(oCmdSel)
            oDadSel.Fill(oDtsDatos)


            oDtsResultado = oDtsDatos

            Return oDtsResultado

        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresActivos : " & ex.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If oCmdSel IsNot Nothing Then oCmdSel.Dispose()
            oDtsDatos.Dispose()
            If oDadSel IsNot Nothing Then oDadSel.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()

        End Try

    End Function
    ''' <summary>
    ''' Builds one table style: five descriptive columns first in a set order, then every other
    ''' result column as a right-aligned amount. For example, 1234567.5 is shown as 1,234,567.50,
    ''' and nulls are shown as 0.
    ''' </summary>
    Private Sub SetTableStyle_()

        Dim columna As DataColumn
        Dim dgTextCol As DataGridTextBoxColumn
        Dim style As DataGridTableStyle
        Dim tabla As DataTable

        Try

            tabla = dgDatos.DataSource
            style = New DataGridTableStyle
            style.MappingName = "REPORTE"

            dgTextCol = New DataGridTextBoxColumn
            dgTextCol.MappingName = "CLAVE_SUCURSAL"
            dgTextCol.HeaderText = "Clave Sucursal"
            dgTextCol.Alignment = HorizontalAlignment.Left
            dgTextCol.Width = 60
            dgTextCol.NullText = ""
            style.GridColumnStyles.Add(dgTextCol)


            dgTextCol = New DataGridTextBoxColumn
            dgTextCol.MappingName = "DES_SUCURSAL"
            dgTextCol.HeaderText = "Descripción Sucursal"
            dgTextCol.Alignment = HorizontalAlignment.Left
            dgTextCol.Width = 200
            dgTextCol.NullText = ""
            style.GridColumnStyles.Add(dgTextCol)


            dgTextCol = New DataGridTextBoxColumn
            dgTextCol.MappingName = "CLAVE_CONCEPTO"
            dgTextCol.HeaderText = "Concepto"
            dgTextCol.Alignment = HorizontalAlignment.Left
            dgTextCol.Width = 60
            dgTextCol.NullText = ""
            style.GridColumnStyles.Add(dgTextCol)


            dgTextCol = New DataGridTextBoxColumn
            dgTextCol.MappingName = "descripcion"
            dgTextCol.HeaderText = "Descripción"
            dgTextCol.Alignment = HorizontalAlignment.Left
            dgTextCol.Width = 200
            dgTextCol.NullText = ""
            style.GridColumnStyles.Add(dgTextCol)

            dgTextCol = New DataGridTextBoxColumn
            dgTextCol.MappingName = "TIPO"
            dgTextCol.HeaderText = "Tipo"
            dgTextCol.Alignment = HorizontalAlignment.Left
            dgTextCol.Width = 40
            dgTextCol.NullText = ""
            style.GridColumnStyles.Add(dgTextCol)


            '************************************************************************************

            For Each columna In tabla.Columns


                ' The empty Then branch skips the descriptive columns; CLAVE_DEPTO is skipped here
                ' but has no fixed style either, so it is not shown.
                If columna.ColumnName.Trim = "CLAVE_CONCEPTO" Or _
                   columna.ColumnName.Trim = "descripcion" Or _
                   columna.ColumnName.Trim = "CLAVE_DEPTO" Or _
                   columna.ColumnName.Trim = "TIPO" Or _
                   columna.ColumnName.Trim = "CLAVE_SUCURSAL" Or _
                   columna.ColumnName.Trim = "DES_SUCURSAL" Then
                Else
                    dgTextCol = New DataGridTextBoxColumn
                    dgTextCol.MappingName = columna.ColumnName
                    dgTextCol.HeaderText = columna.ColumnName

                    dgTextCol.Alignment = HorizontalAlignment.Right
                    dgTextCol.Format = "##,###,##0.00"
                    dgTextCol.Width = 90
                    dgTextCol.NullText = "0"
                    style.GridColumnStyles.Add(dgTextCol)
                End If


            Next

            style.ReadOnly = True
            style.RowHeadersVisible = False
            ' Clearing first leaves one style mapped to "REPORTE" when the query is run again.
            dgDatos.TableStyles.Clear()
            dgDatos.TableStyles.Add(style)

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    Private Sub btnConsultar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConsultar.Click
        '************************************************
        RealizarConsulta()
        '************************************************
    End Sub
    ''' <summary>
    ''' Clears the grid, builds both filter strings, then calls ShowReporte_.
    ''' </summary>
    Private Sub RealizarConsulta()
        Try

            dgDatos.Enabled = False
            dgDatos.DataSource = Nothing

            Dim items As CheckedListBox.CheckedItemCollection
            items = chkSucursales.CheckedItems

            If (items.Count > 0) Then
                Dim i As Integer
                Dim value As String
                CadenaFiltro = "("
                For i = 0 To items.Count - 1
                    ' Each checked item is made the selected item so its key can be read through
                    ' SelectedValue; afterwards the selection stays on the last checked item.
                    chkSucursales.SelectedItem = items(i)
                    value = chkSucursales.SelectedValue.ToString().Trim
                    ' Values are trimmed and quoted: checked keys "01" and "07 " give ('01','07').
                    CadenaFiltro += "'" + value + "'"
                    If (i < items.Count - 1) Then
                        CadenaFiltro += ","
                    End If
                Next
                CadenaFiltro += ")"
            Else
                ' With nothing checked the filter becomes ('') rather than an empty string.
                CadenaFiltro = "('')"
            End If

            items = chkConceptos.CheckedItems

            If (items.Count > 0) Then
                Dim i As Integer
                Dim value As String
                CadenaConceptos = "("
                For i = 0 To items.Count - 1
                    chkConceptos.SelectedItem = items(i)
                    value = chkConceptos.SelectedValue.ToString().Trim
                    CadenaConceptos += "'" + value + "'"
                    If (i < items.Count - 1) Then
                        CadenaConceptos += ","
                    End If
                Next
                CadenaConceptos += ")"
            Else
                CadenaConceptos = "('')"
            End If


            ShowReporte_()


        Catch ex As Exception
            MessageBox.Show("btnConsultar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnRefresacar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresacar.Click
        '*********************************************************************************
        dgDatos.Enabled = False
        dgDatos.DataSource = Nothing
        Habilita(False)
        '*********************************************************************************
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged

        ' Gated so that binding during Load does not run the company cascade twice.
        If _lcontinua Then
            FiltraPorEmpresa()
        End If

    End Sub

    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        If _lcontinua Then
            FiltraPeriodos()
        End If
    End Sub

    ''' <summary>
    ''' Binds a data table to a CheckedListBox with the given display and value columns; the return
    ''' value is never set, so it is Nothing.
    ''' </summary>
    Public Function infochkSucursales2(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String) As System.Object

        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value

    End Function


    ''' <summary>
    ''' Toggles lSeleccionado, applies it to every branch and sets the button caption, as
    ''' seleccionarTodo does for a branch list.
    ''' </summary>
    Private Sub MarcaDesmarca()

        Dim i As Integer

        lSeleccionado = Not lSeleccionado

        For i = 0 To chkSucursales.Items.Count - 1
            chkSucursales.SetItemChecked(i, lSeleccionado)
        Next

        If lSeleccionado Then
            btnSeleccionar.Text = "Deselecionar Todo"
        Else
            btnSeleccionar.Text = "Selecionar Todo"
        End If

    End Sub

    ''' <summary>
    ''' Turns refresh and export on or off together; they are enabled only while results are shown.
    ''' </summary>
    Private Sub Habilita(ByVal _valor As Boolean)

        btnRefresacar.Enabled = _valor
        btnImprimir.Enabled = _valor

    End Sub

    ''' <summary>
    ''' One handler serves both buttons and tells them apart by sender; the branch list is rebound
    ''' before its checks are toggled.
    ''' </summary>
    Private Sub btnSeleccionar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccionar.Click, btnSeleccionar2.Click

        If sender Is btnSeleccionar Then
            infochkSucursales2(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")
            lSeleccionado = seleccionarTodo(chkSucursales, btnSeleccionar, lSeleccionado)
        ElseIf sender Is btnSeleccionar2 Then

            lseleccionado2 = seleccionarTodo(chkConceptos, btnSeleccionar2, lseleccionado2)

        End If

    End Sub
    Public Function seleccionarTodo(ByVal clb As CheckedListBox, ByVal btn As Button, ByVal lseleccion As Boolean) As Boolean

        Dim i As Integer

        lseleccion = Not lseleccion

        For i = 0 To clb.Items.Count - 1
            clb.SetItemChecked(i, lseleccion)
        Next

        If lseleccion Then
            btn.Text = "Deselecionar Todo"
        Else
            btn.Text = "Selecionar Todo"
        End If

        Return lseleccion

    End Function

    Private Sub cmbTipoConcepto_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoConcepto.SelectedIndexChanged

        ' Resetting to False before the toggle means the reloaded concepts always start fully
        ' checked.
        lseleccionado2 = False

        tipoPDC = Mid(cmbTipoConcepto.Text, 1, 1)

        dtCONCEPTOS = GetCatalogoConceptosPDC(tipoPDC, "", "")

        infochkSucursales2(chkConceptos, dtCONCEPTOS, "clave_nombre", "CLAVE_CONCEPTO")

        lseleccionado2 = seleccionarTodo(chkConceptos, btnSeleccionar2, lseleccionado2)


    End Sub

    ''' <summary>
    ''' A new tab changes Operacion, so the shown result is cleared and no rows from the previous
    ''' operation stay on screen.
    ''' </summary>
    Private Sub tcOperacion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tcOperacion.SelectedIndexChanged
        ValidaOperacion()
        dgDatos.Enabled = False
        dgDatos.DataSource = Nothing
        Habilita(False)
    End Sub
    Private Sub ValidaOperacion()
        ' Tab index 0, 1 and 2 give "N", "F" and "A"; any other index keeps the previous value.
        If tcOperacion.SelectedIndex = 0 Then
            Operacion = "N"
        ElseIf tcOperacion.SelectedIndex = 1 Then
            Operacion = "F"
        ElseIf tcOperacion.SelectedIndex = 2 Then
            Operacion = "A"
        End If
    End Sub

    Private Sub cmbTipoMes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoMes.SelectedIndexChanged
        ' Index 0 lists twelve months, index 1 lists six bimesters, and index 2 clears and
        ' disables cmbMBA. The chosen index feeds @MBA in ShowReporte_.
        If cmbTipoMes.SelectedIndex = 0 Then
            cmbMBA.Enabled = True
            cmbMBA.Items.Clear()
            cmbMBA.Items.Add("Enero")
            cmbMBA.Items.Add("Febrero")
            cmbMBA.Items.Add("Marzo")
            cmbMBA.Items.Add("Abril")
            cmbMBA.Items.Add("Mayo")
            cmbMBA.Items.Add("Junio")
            cmbMBA.Items.Add("Julio")
            cmbMBA.Items.Add("Agosto")
            cmbMBA.Items.Add("Septiembre")
            cmbMBA.Items.Add("Octubre")
            cmbMBA.Items.Add("Noviembre")
            cmbMBA.Items.Add("Diciembre")
            cmbMBA.SelectedIndex = 0
        End If
        If cmbTipoMes.SelectedIndex = 1 Then
            cmbMBA.Enabled = True
            cmbMBA.Items.Clear()
            cmbMBA.Items.Add("Bim 1 (Ene-Feb)")
            cmbMBA.Items.Add("Bim 2 (Mar-Abr)")
            cmbMBA.Items.Add("Bim 3 (May-Jun)")
            cmbMBA.Items.Add("Bim 4 (Jul-Ago)")
            cmbMBA.Items.Add("Bim 5 (Sep-Oct)")
            cmbMBA.Items.Add("Bim 6 (Nov-Dic)")
            cmbMBA.SelectedIndex = 0
        End If
        If cmbTipoMes.SelectedIndex = 2 Then
            cmbMBA.Enabled = False
            cmbMBA.Items.Clear()
        End If
    End Sub
End Class
End Namespace
