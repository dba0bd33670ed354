' Shows contracts that fall due within a date range for one company, lets the user adjust or
' generate them, and keeps a second grid of past due dates whose print flag can be edited. Load
' binds the company, document, branch and worker-type catalogs, reads the chosen document
' properties, and then runs ConsultaMasiva, which rebuilds the branch and type filter strings and
' fills both grids from CLS_CONTRATOS. The lCargado and lContinua flags stay False until Load
' finishes, so change events raised while the controls are being bound do not query early. Later
' filter changes call ConsultaMasiva again. The edit panels write single rows back through
' CLS_CONTRATOS and patch the grid cell by cell, using column positions that SetTableStyle_ and
' SetTableStyleHistorico_ fix.
Namespace ESPIRIT.CAPTURAS
Public Class NC430012

    ''' <summary>
    ''' Calls the designer's InitializeComponent so that every control exists before the Load
    ''' handler touches it.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Each query result is kept in its own field. dgContratos and dgHistoricos are bound to
    ''' dtVENCIMIENTOS and dtHISTORICO, and the CargaTrabajadores functions later walk those tables
    ''' back through the grids' DataSource.
    ''' </summary>
    Dim dtVENCIMIENTOS As DataTable
    Dim dtHISTORICO As DataTable
    Dim dtTRABAJADORES As DataTable
    Dim dtDOCUMENTOS As DataTable
    Dim dtPROPIEDADES As DataTable
    Dim dtEMPRESA As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtTIPOTRABAJADOR As DataTable

    ''' <summary>
    ''' Row ID read from column 0 of whichever grid was last edited. btnActualizar_Click and
    ''' btnActualizar2_Click both send it back, so each edit panel must be opened before its update
    ''' button is used.
    ''' </summary>
    Dim nID As Integer
    ''' <summary>
    ''' True only while the contract edit panel is open. It lets txtEditarDuracion changes recompute
    ''' the final date, and LimpiaCampos_ resets it.
    ''' </summary>
    Dim lEditar As Boolean = False

    ''' <summary>
    ''' Stays False until Load completes, so that the SelectedIndexChanged and TextChanged handlers
    ''' ignore the events raised while the combos are being bound.
    ''' </summary>
    Dim lCargado As Boolean = False
    ''' <summary>
    ''' Gates the company combo and checklist LostFocus handlers. It is only set at the end of Load,
    ''' and only if the company combo was enabled there.
    ''' </summary>
    Dim lContinua As Boolean = False

    ''' <summary>
    ''' Key, description, path and category of the document chosen in cmbTipoDocumento, filled by
    ''' TomaCveDocumento. The key is what filters the due-date query.
    ''' </summary>
    Dim _CVEDOCUMENTO As String
    Dim _DESCRIPCION As String
    Dim _RUTA As String
    Dim _CATEGORIA As Integer

    ''' <summary>
    ''' The same properties for the document chosen in cmbRenovar, filled by TomaCveDocumentoRen.
    ''' Its path is the report that ImprimeDocumento opens, and its key is sent when contracts are
    ''' generated.
    ''' </summary>
    Dim _CVEDOCUMENTO_REN As String
    Dim _DESCRIPCION_REN As String
    Dim _RUTA_REN As String
    Dim _CATEGORIA_REN As Integer

    ''' <summary>
    ''' Value chosen in cmbSecuencia. It is passed to InsertContratosMasivos together with the
    ''' renewal document key.
    ''' </summary>
    Dim _SECDOCUMENTO As String

    Dim FiltroEmpresa As String

    ''' <summary>
    ''' Parenthesised, quoted key lists built by PreparaFiltro, such as ('01','02'). They are passed
    ''' as strings to both vencimientos queries.
    ''' </summary>
    Dim FiltroCadenaSucursal As String
    Dim FiltroCadenaTipoTrabajador As String

    ''' <summary>
    ''' The order of the calls matters. The catalogs must be bound before TomaCveDocumento reads the
    ''' combo values, FiltraPorEmpresa needs FiltroEmpresa, and lCargado is raised only afterwards
    ''' so the handlers do not fire during setup.
    ''' </summary>
    Private Sub NC430012_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Panel4.Visible = False

        gPARAMS02.LoadParametrosSistema()

        dtpFechaInicial.Value = Date.Now
        dtpFechaFinal.Value = Date.Now

        ' Default duration for the due-date query. TomaCveDocumentoRen overwrites it with 0 when
        ' the renewal document's category is not 0.
        txtDuracion.Text = "28"

        LimpiaCampos_()

        dgContratos.Height = 289
        pnlCaptura.Visible = False

        ' The column styles are added to the table styles once, here. Adding them again would
        ' duplicate the grid columns.
        SetTableStyle_()
        SetTableStyleHistorico_()

        SetCatalogosGenerales_()

        ' SetCatalogosGenerales_ leaves cmbEmpresa disabled when there is no company or no
        ' document, so this test skips every query when there is no data to show.
        If cmbEmpresa.Enabled Then

            TomaCveDocumento()
            TomaCveDocumentoRen()

            FiltraPorEmpresa()

            lCargado = True
            _SECDOCUMENTO = cmbSecuencia.SelectedValue

            lContinua = True

        End If

    End Sub

    ''' <summary>
    ''' Binds the company combo from the user's profile and then the document, renewal and sequence
    ''' combos for the first company. If either list comes back empty it disables the whole form
    ''' through HabilitaDesa(False).
    ''' </summary>
    Private Sub SetCatalogosGenerales_()

        dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

        If Not dtEMPRESA Is Nothing AndAlso dtEMPRESA.Rows.Count > 0 Then

            cmbEmpresa.DataSource = dtEMPRESA
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0

            ' Captured here because the document catalogs just below are filtered by this company
            ' key before FiltraPorEmpresa runs.
            FiltroEmpresa = cmbEmpresa.SelectedValue

            HabilitaDesa(True)

            Dim dtDocumentos As DataTable = CLS_GENERAL.GetCatalogoDocumentosVariosByEmpresa("CE", FiltroEmpresa.Trim)

            If Not dtDocumentos Is Nothing AndAlso dtDocumentos.Rows.Count > 0 Then

                cmbTipoDocumento.DataSource = dtDocumentos
                cmbTipoDocumento.DisplayMember = "descripcion"
                cmbTipoDocumento.ValueMember = "clave"
                cmbTipoDocumento.SelectedIndex = 0

                ' The renewal list uses the "CT" group of the same catalog call, while
                ' cmbTipoDocumento uses "CE". Only the "CE" result is checked for rows before
                ' binding.
                cmbRenovar.DataSource = CLS_GENERAL.GetCatalogoDocumentosVariosByEmpresa("CT", FiltroEmpresa.Trim)
                cmbRenovar.DisplayMember = "descripcion"
                cmbRenovar.ValueMember = "clave"
                cmbRenovar.SelectedIndex = 0

                dtDOCUMENTOS = CLS_CATALOGOS.GetCatalogoTipoDocumentos
                ' The third row of the type catalog is removed before binding, so the catalog must
                ' have at least three rows or RemoveAt throws.
                dtDOCUMENTOS.Rows.RemoveAt(2)
                cmbSecuencia.DataSource = dtDOCUMENTOS
                cmbSecuencia.DisplayMember = "descripcion"
                cmbSecuencia.ValueMember = "CLAVE_TIPO"
                ' The sequence combo starts on the second remaining entry. Load copies that value
                ' into _SECDOCUMENTO.
                cmbSecuencia.SelectedIndex = 1

                dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresActivos

            Else

                HabilitaDesa(False)

                MessageBox.Show("No existe el documentos configurados.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub

            End If

        Else

            HabilitaDesa(False)

        End If

    End Sub

    ''' <summary>
    ''' Turns every filter, grid button and edit-panel button on or off together. It also blanks the
    ''' category label and both employee-count labels, so a disabled form shows no stale counts.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)

        cmbEmpresa.Enabled = Valor
        chkSucursales.Enabled = Valor
        btnSeleccion2.Enabled = Valor
        chkTipoTrabajador.Enabled = Valor
        btnSeleccion3.Enabled = Valor

        cmbTipoDocumento.Enabled = Valor
        dtpFechaInicial.Enabled = Valor
        dtpFechaFinal.Enabled = Valor
        cmbRenovar.Enabled = Valor
        cmbSecuencia.Enabled = Valor
        txtDuracion.Enabled = Valor
        btnBorrar.Enabled = Valor
        btnEditar.Enabled = Valor
        btnContratos.Enabled = Valor
        btnImprimir.Enabled = Valor

        cmbImprimir.Enabled = Valor
        btnActualizar2.Enabled = Valor
        btnCancelar2.Enabled = Valor
        btnEditar2.Enabled = Valor
        btnDesacumular.Enabled = Valor
        btnImprime2.Enabled = Valor
        btnSalir2.Enabled = Valor

        Label8.Text = ""
        Label9.Text = ""
        Label11.Text = ""

    End Sub

    ''' <summary>
    ''' Reloads the branch and worker-type lists for the selected company and checks every item
    ''' through infoLstconceptos. The query that follows therefore starts with all branches and all
    ''' types included.
    ''' </summary>
    Private Sub FiltraPorEmpresa()

        FiltroEmpresa = cmbEmpresa.SelectedValue

        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkTipoTrabajador, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")

        ConsultaMasiva()

    End Sub

    ''' <summary>
    ''' The filter strings must be rebuilt before either query runs, because both queries read
    ''' FiltroCadenaSucursal and FiltroCadenaTipoTrabajador.
    ''' </summary>
    Private Sub ConsultaMasiva()

        PreparaFiltro()

        GetCatalogoVencimientos()
        GetCatalogoHistorico()

    End Sub

    ''' <summary>
    ''' Queries contracts falling due for the current document, date range, duration text and
    ''' filters. It binds them to dgContratos and enables the four action buttons only when at least
    ''' one row came back.
    ''' </summary>
    Public Sub GetCatalogoVencimientos()

        dtVENCIMIENTOS = CLS_CONTRATOS.GetVencimientosContratos3(_CVEDOCUMENTO.Trim, dtpFechaInicial.Value, dtpFechaFinal.Value, txtDuracion.Text.Trim, FiltroCadenaSucursal.Trim, FiltroCadenaTipoTrabajador.Trim, FiltroEmpresa.Trim)
        ' Uses Rows.Count, while the branch below tests DefaultView.Count. The two agree unless
        ' the view is filtered.
        Label9.Text = "Empleados : " & dtVENCIMIENTOS.Rows.Count
        '
        '   CARGA DATAGRID
        '
        If dtVENCIMIENTOS.DefaultView.Count > 0 Then
            dgContratos.Enabled = True
            dgContratos.DataSource = dtVENCIMIENTOS
            btnEditar.Enabled = True
            btnContratos.Enabled = True
            btnDesacumular.Enabled = True
            btnBorrar.Enabled = True
            ' Selecting row 0 gives btnEditar_Click a valid CurrentRowIndex right after the
            ' refresh.
            dgContratos.Select(0)
        Else
            btnEditar.Enabled = False
            btnContratos.Enabled = False
            btnDesacumular.Enabled = False
            btnBorrar.Enabled = False
            dgContratos.Enabled = False
            dgContratos.DataSource = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Fills the history grid for the same date range and filters. Unlike the due-date query it
    ''' takes no document key and no duration.
    ''' </summary>
    Public Sub GetCatalogoHistorico()

        dtHISTORICO = CLS_CONTRATOS.GetHistoricoVencimientos3(dtpFechaInicial.Value, dtpFechaFinal.Value, FiltroCadenaSucursal.Trim, FiltroCadenaTipoTrabajador.Trim, FiltroEmpresa.Trim)
        Label11.Text = "Empleados : " & dtHISTORICO.Rows.Count
        '
        '   CARGA DATAGRID
        '
        If dtHISTORICO.DefaultView.Count > 0 Then
            dgHistoricos.Enabled = True
            dgHistoricos.DataSource = dtHISTORICO
            dgHistoricos.Select(0)
        Else
            dgHistoricos.Enabled = False
            dgHistoricos.DataSource = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Pressing Enter moves focus to the next control, as Tab would. This relies on the form
    ''' receiving key events before its controls.
    ''' </summary>
    Private Sub NC430012_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Both grids share one handler so that a click anywhere in a row snaps the current cell back
    ''' to column 0 and highlights the whole row.
    ''' </summary>
    Private Sub dgs_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgContratos.CurrentCellChanged, dgHistoricos.CurrentCellChanged

        If sender Is dgContratos Then

            CurrentCellChanged(dgContratos)

        ElseIf sender Is dgHistoricos Then

            CurrentCellChanged(dgHistoricos)

        End If

    End Sub

    ''' <summary>
    ''' Refills an emptied duration box with "1", so later CInt and query calls never see an empty
    ''' string.
    ''' </summary>
    Private Sub txts_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEditarDuracion.TextChanged, txtDuracion.TextChanged

        If Not lCargado Then Return

        If sender Is txtDuracion Then

            If txtDuracion.Text = String.Empty Then
                txtDuracion.Text = "1"
            End If

        ElseIf sender Is txtEditarDuracion Then

            ' Outside edit mode, for example while LimpiaCampos_ resets the box, the text is not
            ' used to recompute the final date.
            If Not lEditar Then Exit Sub

            If txtEditarDuracion.Text = String.Empty Then
                txtEditarDuracion.Text = "1"
            End If

            ' Both ends of the period count as days: with a duration of 28 the final date is 27
            ' days after the start, and a duration of 1 gives the start date itself.
            lblFechaFinal.Text = CDate(lblFechaInicial.Text.Trim).AddDays(CInt(txtEditarDuracion.Text.Trim) - 1)

        End If

    End Sub

    Private Sub txts_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtEditarDuracion.KeyPress, txtDuracion.KeyPress

        ' Any key whose code NumerosCantidad maps to 0 is marked handled, so only digits and
        ' backspace reach either duration box.
        Dim keyascii As Int16 = Asc(e.KeyChar)
        keyascii = NumerosCantidad(keyascii, CType(sender, TextBox).Text)
        If keyascii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If

    End Sub

    ''' <summary>
    ''' Opens the edit panel for the current contract row. Column positions 0 and 5 to 8 are ID,
    ''' fecha_inicio, duracion, fecha_final and generar in the order SetTableStyle_ adds them, so
    ''' reordering those styles breaks this method and btnActualizar_Click.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click

        Try

            ' The query duration box and the exit button stay locked while the panel is open.
            ' LimpiaCampos_ re-enables them when the panel closes.
            txtDuracion.Enabled = False
            btnSalir.Enabled = False

            lEditar = True
            nID = dgContratos.Item(dgContratos.CurrentRowIndex, 0)
            Dim vFECHA_INICIO As Date = dgContratos.Item(dgContratos.CurrentRowIndex, 5)
            Dim vDURACION As Integer = dgContratos.Item(dgContratos.CurrentRowIndex, 6)
            Dim vFECHA_FINAL As Date = dgContratos.Item(dgContratos.CurrentRowIndex, 7)
            Dim vGENERAR As String = dgContratos.Item(dgContratos.CurrentRowIndex, 8)

            pnlCaptura.Visible = True
            pnlCaptura.BringToFront()

            lblFechaInicial.Text = Format(vFECHA_INICIO, "dd/MM/yyyy")
            ' This assignment raises TextChanged, and because lEditar is already True the handler
            ' recomputes lblFechaFinal from the start label set just above.
            txtEditarDuracion.Text = vDURACION
            lblFechaFinal.Text = Format(vFECHA_FINAL, "dd/MM/yyyy")

            ' Index 0 of cmbGenerar stands for "SI". Any other stored value selects index 1.
            cmbGenerar.SelectedIndex = IIf(vGENERAR = "SI", 0, 1)

            txtEditarDuracion.Focus()

        Catch ex As Exception

            MessageBox.Show("btnEditar_Click : " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Generation is driven only by the renewal document key and the sequence value, not by the
    ''' rows shown in the grid. The form is disabled during the call, and Finally re-enables it even
    ''' if the call throws.
    ''' </summary>
    Private Sub btnContratos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContratos.Click

        Try

            If MessageBox.Show("¿Desea Generar los Contratos?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                Me.Enabled = False

                CLS_CONTRATOS.InsertContratosMasivos(_CVEDOCUMENTO_REN.Trim, _SECDOCUMENTO.Trim)

                MessageBox.Show("Los Contratos se han generado con exito", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If

        Catch ex As Exception

            MessageBox.Show("btnContratos_Click : " & ex.Message)

        Finally

            Me.Enabled = True

        End Try

    End Sub

    ''' <summary>
    ''' Converts the edited texts implicitly to Integer and Date. A conversion or database error is
    ''' reported by the Catch, and the panel stays open so the user can correct the value.
    ''' </summary>
    Private Sub btnActualizar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnActualizar.Click

        Try

            Dim nDURACION As Integer = txtEditarDuracion.Text.Trim
            Dim dFECHA_FINAL As Date = lblFechaFinal.Text.Trim

            CLS_CONTRATOS.ActualizaDuracionVencimientos(nID, nDURACION, dFECHA_FINAL, cmbGenerar.Text.Trim)

            ' The grid row is patched in place with the saved values rather than requerying, so
            ' the current row and the other rows are kept as they were.
            dgContratos.Item(dgContratos.CurrentRowIndex, 6) = nDURACION
            dgContratos.Item(dgContratos.CurrentRowIndex, 7) = Format(dFECHA_FINAL, "dd/MM/yyyy")
            dgContratos.Item(dgContratos.CurrentRowIndex, 8) = cmbGenerar.Text.Trim

            pnlCaptura.SendToBack()
            pnlCaptura.Visible = False
            dgContratos.Focus()

            ' Closing the panel resets edit mode and re-enables the query duration box and the
            ' exit button locked in btnEditar_Click.
            LimpiaCampos_()
            btnContratos.Focus()

        Catch ex As Exception

            MessageBox.Show("btnActualizar_Click : " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Discards the edit without saving. The grid row is left untouched.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click

        pnlCaptura.SendToBack()
        pnlCaptura.Visible = False
        dgContratos.Focus()

        LimpiaCampos_()
        btnContratos.Focus()

    End Sub

    ''' <summary>
    ''' Both exit buttons dispose the form, which closes it.
    ''' </summary>
    Private Sub btnSalir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSalir.Click, btnSalir2.Click

        Me.Dispose(True)

    End Sub

#Region "Procedimientos para el llenado de datos de las grillas"

    ''' <summary>
    ''' Defines the contract grid columns. MappingName must match the column names the due-date
    ''' query returns, and the order here fixes the numeric positions used by the edit handlers.
    ''' </summary>
    Private Sub SetTableStyle_()

        Try

            With tsContratos

                Dim boolColStyle As New DataGridTextBoxColumn
                With boolColStyle
                    .MappingName = "ID"
                    .HeaderText = "Id"
                    .Alignment = HorizontalAlignment.Left
                    ' Width 0 hides the ID column, but it remains column 0, which is where
                    ' btnEditar_Click reads nID from.
                    .Width = 0
                    .NullText = ""
                End With
                .GridColumnStyles.Add(boolColStyle)


                boolColStyle = New DataGridTextBoxColumn
                With boolColStyle
                    .MappingName = "CLAVE_TRABAJADOR"
                    .HeaderText = "Clave"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 70
                    .NullText = ""
                End With
                .GridColumnStyles.Add(boolColStyle)


                boolColStyle = New DataGridTextBoxColumn
                With boolColStyle
                    .MappingName = "nombre_completo"
                    .HeaderText = "Nombre"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 243
                    .NullText = ""
                End With
                .GridColumnStyles.Add(boolColStyle)


                boolColStyle = New DataGridTextBoxColumn
                With boolColStyle
                    .MappingName = "fecha_alta"
                    .HeaderText = "Alta/Reing."
                    .Alignment = HorizontalAlignment.Center
                    .Width = 70
                    .NullText = ""
                    .Format = "dd/MM/yyyy"
                End With
                .GridColumnStyles.Add(boolColStyle)


                boolColStyle = New DataGridTextBoxColumn
                With boolColStyle
                    .MappingName = "fecha_vencimiento"
                    .HeaderText = "Vencimiento"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 80
                    .NullText = ""
                    .Format = "dd/MM/yyyy"
                End With
                .GridColumnStyles.Add(boolColStyle)


                boolColStyle = New DataGridTextBoxColumn
                With boolColStyle
                    .MappingName = "fecha_inicio"
                    .HeaderText = "F. Inicio"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 70
                    .NullText = ""
                    .Format = "dd/MM/yyyy"
                End With
                .GridColumnStyles.Add(boolColStyle)


                boolColStyle = New DataGridTextBoxColumn
                With boolColStyle
                    .MappingName = "duracion"
                    .HeaderText = "Duracion"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 65
                    .NullText = ""
                End With
                .GridColumnStyles.Add(boolColStyle)


                boolColStyle = New DataGridTextBoxColumn
                With boolColStyle
                    .MappingName = "fecha_final"
                    .HeaderText = "F. Final"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 70
                    .NullText = ""
                    .Format = "dd/MM/yyyy"
                End With
                .GridColumnStyles.Add(boolColStyle)


                boolColStyle = New DataGridTextBoxColumn
                With boolColStyle
                    .MappingName = "generar"
                    .HeaderText = "Generar"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 55
                    .NullText = ""
                End With
                .GridColumnStyles.Add(boolColStyle)


                .ReadOnly = True
                .RowHeadersVisible = False

            End With

        Catch ex As Exception

            MessageBox.Show("SetTableStyle_ : " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Same layout as the contract grid, except that the last column maps IMPRIME. Its position 8
    ''' is what btnEditar2_Click and btnActualizar2_Click read and write.
    ''' </summary>
    Private Sub SetTableStyleHistorico_()

        Try

            With tsHistorico

                Dim boolColStyle As New DataGridTextBoxColumn
                With boolColStyle
                    .MappingName = "ID"
                    .HeaderText = "Id"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 0
                    .NullText = ""
                End With
                .GridColumnStyles.Add(boolColStyle)


                boolColStyle = New DataGridTextBoxColumn
                With boolColStyle
                    .MappingName = "CLAVE_TRABAJADOR"
                    .HeaderText = "Clave"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 70
                    .NullText = ""
                End With
                .GridColumnStyles.Add(boolColStyle)


                boolColStyle = New DataGridTextBoxColumn
                With boolColStyle
                    .MappingName = "nombre_completo"
                    .HeaderText = "Nombre"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 248
                    .NullText = ""
                End With
                .GridColumnStyles.Add(boolColStyle)


                boolColStyle = New DataGridTextBoxColumn
                With boolColStyle
                    .MappingName = "fecha_alta"
                    .HeaderText = "Alta/Reing."
                    .Alignment = HorizontalAlignment.Center
                    .Width = 80
                    .NullText = ""
                    .Format = "dd/MM/yyyy"
                End With
                .GridColumnStyles.Add(boolColStyle)


                boolColStyle = New DataGridTextBoxColumn
                With boolColStyle
                    .MappingName = "fecha_vencimiento"
                    .HeaderText = "Vencimiento"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 90
                    .NullText = ""
                    .Format = "dd/MM/yyyy"
                End With
                .GridColumnStyles.Add(boolColStyle)


                boolColStyle = New DataGridTextBoxColumn
                With boolColStyle
                    .MappingName = "fecha_inicio"
                    .HeaderText = "F. Inicio"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 80
                    .NullText = ""
                    .Format = "dd/MM/yyyy"
                End With
                .GridColumnStyles.Add(boolColStyle)


                boolColStyle = New DataGridTextBoxColumn
                With boolColStyle
                    .MappingName = "duracion"
                    .HeaderText = "Duracion"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 75
                    .NullText = ""
                End With
                .GridColumnStyles.Add(boolColStyle)


                boolColStyle = New DataGridTextBoxColumn
                With boolColStyle
                    .MappingName = "fecha_final"
                    .HeaderText = "F. Final"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 80
                    .NullText = ""
                    .Format = "dd/MM/yyyy"
                End With
                .GridColumnStyles.Add(boolColStyle)


                boolColStyle = New DataGridTextBoxColumn
                With boolColStyle
                    .MappingName = "IMPRIME"
                    .HeaderText = "Imprimir"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 55
                    .NullText = ""
                End With
                .GridColumnStyles.Add(boolColStyle)

                .ReadOnly = True
                .RowHeadersVisible = False

            End With

        Catch ex As Exception

            MessageBox.Show("SetTableStyleHistorico_ : " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Moves the current cell to column 0 of the current row and selects that row, so row-based
    ''' reads by index always start from the ID column.
    ''' </summary>
    Private Sub CurrentCellChanged(ByVal dg As DataGrid)

        Dim mCurrentCell As DataGridCell
        With mCurrentCell
            .RowNumber = dg.CurrentRowIndex
            .ColumnNumber = 0
        End With

        dg.CurrentCell = mCurrentCell
        dg.Select(mCurrentCell.RowNumber)

    End Sub

#End Region

#Region "Funciones y Procedimientos genericos"

    ''' <summary>
    ''' Returns the contract edit panel fields to their idle state. Turning lEditar off before
    ''' changing txtEditarDuracion keeps that change from recomputing the final date.
    ''' </summary>
    Private Sub LimpiaCampos_()

        lEditar = False

        lblFechaInicial.Text = ""
        txtEditarDuracion.Text = "1"
        lblFechaFinal.Text = ""

        txtDuracion.Enabled = True
        btnSalir.Enabled = True

    End Sub

    ''' <summary>
    ''' Returns the key code unchanged for backspace (8) and for the ten digit characters, and 0 for
    ''' anything else. For example, "7" passes through, while "." or "-" become 0 and are blocked.
    ''' </summary>
    Function NumerosCantidad(ByVal Keyascii As Int16, ByVal texto As String) As Int16

        ' Acepta unicamente numeros
        Const NUMEROS As String = "1234567890"

        If Keyascii = 8 Then
            NumerosCantidad = Keyascii
        ElseIf InStr(NUMEROS, Chr(Keyascii)) = 0 Then
            NumerosCantidad = 0
        Else
            NumerosCantidad = Keyascii
        End If

    End Function

    ''' <summary>
    ''' Sends every row of the contract grid to CargaTrabajadoresContrato. The first call passes "S"
    ''' and every later call passes "N", so the callee can tell the first row of the batch from the
    ''' rest.
    ''' </summary>
    Public Function CargaTrabajadores() As Integer

        Dim nID As Integer
        Dim cCLAVE_TRABAJADOR As String
        Dim cSwInsert As String = "S"

        ' This assumes the grid is bound. When the due-date query returns no rows the DataSource
        ' is Nothing and the loop throws.
        For Each ROW As DataRow In CType(dgContratos.DataSource, DataTable).Rows

            cCLAVE_TRABAJADOR = ROW.Item("CLAVE_TRABAJADOR")
            nID = ROW.Item("ID")

            CLS_CONTRATOS.CargaTrabajadoresContrato(cCLAVE_TRABAJADOR.Trim, nID, cSwInsert, "")

            cSwInsert = "N"

        Next

    End Function

    ''' <summary>
    ''' Reads the chosen document's properties for the current company into the _CVEDOCUMENTO
    ''' fields. If no row matches the key, the previous description, path and category are kept.
    ''' </summary>
    Private Sub TomaCveDocumento()

        _CVEDOCUMENTO = cmbTipoDocumento.SelectedValue

        dtPROPIEDADES = CLS_GENERAL.GetPropiedadesDocumentoByEmpresa(_CVEDOCUMENTO, FiltroEmpresa.Trim)

        ' The key is placed inside single quotes in a DataTable filter expression, so the match is
        ' exact on the trimmed key.
        Dim Row() As DataRow = dtPROPIEDADES.Select("clave='" & _CVEDOCUMENTO.Trim & "'")

        If Row.Length > 0 Then

            _DESCRIPCION = Trim(Row(0).Item("descripcion"))
            _RUTA = Trim(Row(0).Item("ruta"))
            _CATEGORIA = Row(0).Item("categoria")

            ' Selects the same key in the renewal combo. Once lCargado is True, a change here
            ' raises cmbRenovar_SelectedIndexChanged, which reloads the renewal properties and
            ' runs ConsultaMasiva.
            cmbRenovar.SelectedValue = _CVEDOCUMENTO

        End If

    End Sub

    ''' <summary>
    ''' Reads the renewal document's properties and sets up the form by category. Category 0 shows
    ''' "EVENTUAL" and unlocks the sequence and duration controls; any other category shows
    ''' "PLANTA", locks them and sets the duration to 0.
    ''' </summary>
    Private Sub TomaCveDocumentoRen()

        _CVEDOCUMENTO_REN = cmbRenovar.SelectedValue

        dtPROPIEDADES = CLS_GENERAL.GetPropiedadesDocumentoByEmpresa(_CVEDOCUMENTO_REN, FiltroEmpresa.Trim)
        Dim Row() As DataRow = dtPROPIEDADES.Select("clave='" & _CVEDOCUMENTO_REN.Trim & "'")

        ' Cleared first so the label stays empty when the key has no properties row.
        Label8.Text = ""

        If Row.Length > 0 Then

            _DESCRIPCION_REN = Trim(Row(0).Item("descripcion"))
            _RUTA_REN = Trim(Row(0).Item("ruta"))
            _CATEGORIA_REN = Row(0).Item("categoria")

            Label8.Text = IIf(_CATEGORIA_REN = 0, "EVENTUAL", "PLANTA")

            Label12.Enabled = IIf(_CATEGORIA_REN = 0, True, False)
            cmbSecuencia.Enabled = IIf(_CATEGORIA_REN = 0, True, False)
            Label14.Enabled = IIf(_CATEGORIA_REN = 0, True, False)
            txtDuracion.Enabled = IIf(_CATEGORIA_REN = 0, True, False)
            ' When the category is 0 the current duration is kept. Otherwise the 0 written here
            ' raises TextChanged, which only replaces an empty string, so the 0 stays.
            txtDuracion.Text = IIf(_CATEGORIA_REN = 0, txtDuracion.Text, 0)

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Only records the new sequence value. Changes made while the combo is being bound in Load are
    ''' ignored because lCargado is still False.
    ''' </summary>
    Private Sub cmbSecuencia_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSecuencia.SelectedIndexChanged

        If lCargado Then

            _SECDOCUMENTO = cmbSecuencia.SelectedValue

        End If

    End Sub

    ''' <summary>
    ''' A new main document reloads its properties and then requeries. TomaCveDocumento may move
    ''' cmbRenovar as well, in which case that handler also requeries.
    ''' </summary>
    Private Sub cmbTipoDocumento_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTipoDocumento.SelectedIndexChanged

        If lCargado Then

            TomaCveDocumento()
            ConsultaMasiva()

        End If

    End Sub

    ''' <summary>
    ''' This handler is also wired to cmbSecuencia, so changing the sequence both stores
    ''' _SECDOCUMENTO in the other handler and reloads the renewal properties and both grids here.
    ''' </summary>
    Private Sub cmbRenovar_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbRenovar.SelectedIndexChanged, cmbSecuencia.SelectedIndexChanged

        If lCargado Then

            TomaCveDocumentoRen()
            ConsultaMasiva()

        End If

    End Sub

    ''' <summary>
    ''' If the start date is later than the end date after either picker closes, the end date is
    ''' moved up to the start. Both grids are then requeried with the new range.
    ''' </summary>
    Private Sub dtpFechaInicial_CloseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFechaInicial.CloseUp, dtpFechaFinal.CloseUp

        If dtpFechaInicial.Value > dtpFechaFinal.Value Then
            dtpFechaFinal.Value = dtpFechaInicial.Value
        End If

        If dtpFechaFinal.Value < dtpFechaInicial.Value Then
            dtpFechaInicial.Value = dtpFechaFinal.Value
        End If

        ConsultaMasiva()

    End Sub

    ''' <summary>
    ''' Requeries when the duration box loses focus, because typing in it does not trigger a query.
    ''' </summary>
    Private Sub txtDuracion_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDuracion.LostFocus

        ConsultaMasiva()

    End Sub

    ''' <summary>
    ''' Calls DeleteMasivos with flag "H" over the shown date range and then refreshes both grids.
    ''' btnBorrar_Click makes the same call with "C".
    ''' </summary>
    Private Sub btnDesacumular_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDesacumular.Click

        Try

            If MessageBox.Show("¿Desea Desacumular los Contratos Masivos?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                CLS_CONTRATOS.DeleteMasivos(dtpFechaInicial.Value, dtpFechaFinal.Value, "H")

                MessageBox.Show("Los Contratos se han desacumulado con exito", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ConsultaMasiva()

            End If

        Catch ex As Exception

            MessageBox.Show("btnDesacumular_Click : " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Same as btnDesacumular_Click but with flag "C". The deletion covers the date range only, not
    ''' the rows currently checked or selected.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click

        Try

            If MessageBox.Show("¿Desea borrar los Contratos Masivos?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                CLS_CONTRATOS.DeleteMasivos(dtpFechaInicial.Value, dtpFechaFinal.Value, "C")

                MessageBox.Show("Los Contratos se han borrado con exito", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ConsultaMasiva()

            End If

        Catch ex As Exception

            MessageBox.Show("btnBorrar_Click : " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Prints without loading workers first. btnImprime2_Click loads the flagged history rows
    ''' before printing.
    ''' </summary>
    Private Sub btnImprimir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnImprimir.Click

        ImprimeDocumento()

    End Sub

    ''' <summary>
    ''' Binds a checklist to a catalog table and checks every item, so a freshly loaded filter
    ''' includes everything. The function returns no value.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
        CheckListItems_(clb)
    End Function


    ''' <summary>
    ''' Both toggle buttons share this handler. Each toggles its own checklist and then requeries
    ''' with the new selection.
    ''' </summary>
    Private Sub btnSeleccion2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion2.Click, btnSeleccion3.Click

        If sender Is btnSeleccion2 Then

            selecdeselec(chkSucursales, btnSeleccion2, 1)

        ElseIf sender Is btnSeleccion3 Then

            selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)

        End If

        ConsultaMasiva()

    End Sub


    ''' <summary>
    ''' Chooses the action from the first letter of the caption. If nothing is checked or the
    ''' caption starts with "S", it checks all items and turns every "S" in the caption into "Des";
    ''' otherwise it unchecks all items and turns "Des" back into "S". Replace is case-sensitive, so
    ''' lowercase letters in the caption are untouched.
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)

        Dim letra As String
        letra = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or letra = "S" Then
            CheckListItems_(chkList)
            'seleccionar todos
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            'quitar Todos
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

    ''' <summary>
    ''' Sets the check state and the checked flag of every item by index, so CheckedItems contains
    ''' every entry when it returns.
    ''' </summary>
    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            Call chkList.SetItemCheckState(i, CheckState.Checked)
            Call chkList.SetItemChecked(i, True)
        Next
    End Sub

    ''' <summary>
    ''' Mirror of CheckListItems_, leaving CheckedItems empty.
    ''' </summary>
    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            Call chkList.SetItemCheckState(i, CheckState.Unchecked)
            Call chkList.SetItemChecked(i, False)
        Next
    End Sub

    ''' <summary>
    ''' Ignored until Load finishes. After that, switching company reloads the branch and type lists
    ''' and requeries, but the document combos keep their current lists.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged

        If lContinua Then FiltraPorEmpresa()

    End Sub

    ''' <summary>
    ''' Builds an IN-style list from the checked items of each checklist. For example, keys 01 and
    ''' O'B give ('01','O''B'): each key is trimmed, quotes are doubled and the keys are joined with
    ''' commas. With nothing checked the list is ('').
    ''' </summary>
    Private Sub PreparaFiltro()

        FiltroCadenaSucursal = ""
        FiltroCadenaTipoTrabajador = ""


        Dim cseleccionados As CheckedListBox.CheckedItemCollection = chkSucursales.CheckedItems
        Dim cclave As String
        Dim k As Integer
        If cseleccionados.Count > 0 Then
            FiltroCadenaSucursal = "("

            For k = 0 To cseleccionados.Count - 1
                ' Selecting each checked item is how its ValueMember key is read through
                ' SelectedValue. As a side effect it leaves the last checked item selected in the
                ' list.
                chkSucursales.SelectedItem = cseleccionados.Item(k)
                cclave = chkSucursales.SelectedValue.ToString.Trim.Replace("'", "''")
                FiltroCadenaSucursal += "'" & cclave & "'"
                If k < (cseleccionados.Count - 1) Then FiltroCadenaSucursal += ","
            Next
            FiltroCadenaSucursal += ")"
        Else
            FiltroCadenaSucursal = "('')"
        End If

        cseleccionados = chkTipoTrabajador.CheckedItems


        If cseleccionados.Count > 0 Then
            FiltroCadenaTipoTrabajador = "("

            For k = 0 To cseleccionados.Count - 1
                chkTipoTrabajador.SelectedItem = cseleccionados.Item(k)
                cclave = chkTipoTrabajador.SelectedValue.ToString.Trim.Replace("'", "''")
                FiltroCadenaTipoTrabajador += "'" & cclave & "'"
                If k < (cseleccionados.Count - 1) Then FiltroCadenaTipoTrabajador += ","
            Next
            FiltroCadenaTipoTrabajador += ")"
        Else
            FiltroCadenaTipoTrabajador = "('')"
        End If

    End Sub


    ''' <summary>
    ''' A checklist change is applied only when focus leaves the list, so several boxes can be
    ''' ticked before a single requery runs.
    ''' </summary>
    Private Sub chkSucursales_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSucursales.LostFocus, chkTipoTrabajador.LostFocus

        If lContinua Then

            ConsultaMasiva()

        End If

    End Sub

    ''' <summary>
    ''' Opens the print-flag panel for the current history row. It reads ID from column 0 and
    ''' IMPRIME from column 8, and shares nID with the contract editor.
    ''' </summary>
    Private Sub btnEditar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar2.Click

        nID = dgHistoricos.Item(dgHistoricos.CurrentRowIndex, 0)
        Dim vIMPRIME As String = dgHistoricos.Item(dgHistoricos.CurrentRowIndex, 8)

        ' Here index 0 stands for "NO", the opposite order to cmbGenerar, where index 0 is "SI".
        cmbImprimir.SelectedIndex = IIf(vIMPRIME = "NO", 0, 1)

        Panel4.Visible = True
        cmbImprimir.Focus()

    End Sub

    Private Sub btnCancelar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar2.Click

        Panel4.Visible = False

    End Sub

    ''' <summary>
    ''' Saves the print flag and patches column 8 of the current history row, so CargaTrabajadores2
    ''' sees the new value without a requery.
    ''' </summary>
    Private Sub btnActualizar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnActualizar2.Click

        Try

            CLS_CONTRATOS.ActualizaImprimeVencimientos(nID, cmbImprimir.Text.Trim)

            dgHistoricos.Item(dgHistoricos.CurrentRowIndex, 8) = cmbImprimir.Text.Trim

            Panel4.Visible = False
            dgHistoricos.Focus()

        Catch ex As Exception

            MessageBox.Show("btnActualizar2_Click : " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Opens the renewal document's report in a modal viewer after the user confirms. The form is
    ''' disabled meanwhile, and Finally disposes the viewer and the report and re-enables the form
    ''' on every path.
    ''' </summary>
    Private Sub ImprimeDocumento()

        Dim oVISOR As CR_VISOR
        Dim reporte As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Try

            If MessageBox.Show("¿Desea Imprimir los Contratos?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                Me.Enabled = False

                ' Dir returns an empty string when no file exists at the path, so a missing report
                ' is reported instead of being loaded.
                If Dir(_RUTA_REN) <> "" Then

                    reporte = New CrystalDecisions.CrystalReports.Engine.ReportDocument
                    ' OpenReportByTempCopy loads the report from a temporary copy of the file at
                    ' _RUTA_REN.
                    reporte.Load(_RUTA_REN, CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)

                    oVISOR = New CR_VISOR()
                    oVISOR.ReporteLogon(reporte)
                    oVISOR.crvVisor.ReportSource = reporte
                    oVISOR.ShowDialog()

                Else

                    MessageBox.Show("No existe el documento seleccionado ... el documento no se imprimira", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)

                End If

            End If

        Catch ex As Exception

            MessageBox.Show("btnImprimir_Click : " & ex.Message)

        Finally

            If oVISOR IsNot Nothing Then oVISOR.Dispose()
            If reporte IsNot Nothing Then reporte.Dispose()

            Me.Enabled = True

        End Try

    End Sub

    ''' <summary>
    ''' Loads the history rows flagged for printing first, then runs the same print path as
    ''' btnImprimir.
    ''' </summary>
    Private Sub btnImprime2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImprime2.Click

        CargaTrabajadores2()

        ImprimeDocumento()

    End Sub

    ''' <summary>
    ''' Like CargaTrabajadores but reads the history grid, and only rows whose trimmed IMPRIME is
    ''' "SI". The "S" flag goes with the first matching row, not the first row of the table. An
    ''' unbound grid exits before the loop.
    ''' </summary>
    Public Function CargaTrabajadores2() As Integer

        Dim nID As Integer
        Dim cCLAVE_TRABAJADOR As String
        Dim cSwInsert As String = "S"
        Dim Row As DataRow

        If dgHistoricos.DataSource Is Nothing Then Exit Function

        For Each Row In CType(dgHistoricos.DataSource, DataTable).Rows

            If CType(Row.Item("IMPRIME"), String).Trim = "SI" Then

                cCLAVE_TRABAJADOR = Row.Item("CLAVE_TRABAJADOR")
                nID = Row.Item("ID")

                CLS_CONTRATOS.CargaTrabajadoresContrato(cCLAVE_TRABAJADOR.Trim, nID, cSwInsert, "")

                cSwInsert = "N"

            End If

        Next

    End Function

End Class
End Namespace
