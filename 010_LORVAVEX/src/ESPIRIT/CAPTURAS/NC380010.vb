' Captures and deletes a worker's overtime movements (overtime hours, rest days, holidays, fixed
' extra and extra quarters) for a chosen company and exercise year, and lists the worker's
' existing movements in a grid. Load builds the grid columns, fills the company list from the
' user's profile, and loads that company's worker, department and position catalogs. Leaving the
' worker key box loads the worker into one CLS_TRABAJADOR instance, which the insert, delete and
' listing calls all share. Each insert or delete first writes a user log entry from _descripcion,
' then changes the data and reloads the grid through FiltraMovimientos. Capture controls open only
' once a worker is loaded, and only while the current year is selected.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CLASES.MTO
Imports LORVAVEX.PROCNASA

Namespace ESPIRIT.CAPTURAS
Public Class NC380010

    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Worker whose movements are shown and edited. LoadTrabajador sets its Clave, and every later
    ''' insert, delete and listing call acts on that key. It is created at the end of Load, so it is
    ''' Nothing before then.
    ''' </summary>
    Private mTRABAJADOR As CLS_TRABAJADOR
    ''' <summary>
    ''' Current payroll period for the loaded worker's payroll type and company. It fills txtPeriodo
    ''' and decides whether an inactive worker may still be edited.
    ''' </summary>
    Private mPERIODO As CLS_PERIODO
    ''' <summary>
    ''' Workers of the selected company. The key box is checked against it and the lookup dialogs
    ''' search it.
    ''' </summary>
    Private dtTRABAJADORES As DataTable
    Private dsCATALOGOS As DataSet
    ''' <summary>
    ''' Movements of the loaded worker for the selected year, bound to dgDatos. FiltraMovimientos
    ''' disposes and replaces it on every refresh.
    ''' </summary>
    Private dtEXTRA As DataTable
    Private dtEMPRESA As DataTable
    ''' <summary>
    ''' Department catalog of the selected company, searched by column cve3 to show the department
    ''' description.
    ''' </summary>
    Private dtDEPTOS As DataTable
    ''' <summary>
    ''' Positions fetched for the loaded worker's department and position, searched by column cve10.
    ''' </summary>
    Private dtPUESTOS As DataTable
    ''' <summary>
    ''' While False, leaving the key box does not validate or load a worker. It is cleared around
    ''' the lookup dialogs, which pull focus away from the box.
    ''' </summary>
    Private lContinua As Boolean = True
    ''' <summary>
    ''' Company key taken from cmbEmpresa by FiltraPorEmpresa. It is stored with every movement and
    ''' log entry.
    ''' </summary>
    Private CveEmpresa As String
    ''' <summary>
    ''' Starts False, so company-change events raised while Load fills the combo do nothing. Load
    ''' sets it True once setup has finished.
    ''' </summary>
    Private lContinua2 As Boolean = False
    ''' <summary>
    ''' Text of the log entry built just before CreaBitacora is called.
    ''' </summary>
    Private _descripcion As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub NC380010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' Order matters: the grid styles must exist before data is bound, and the catalogs
            ' must be loaded before the fields are cleared. Turning lContinua2 on last keeps the
            ' company combo's setup events from clearing the form again.
            SetTableStyle_()
            SetCatalogosGenerales()
            LimpiaCampos_()
            Me.lContinua2 = True
            ' Created only after the catalogs and fields are ready. LoadTrabajador and
            ' FiltraMovimientos dereference it.
            Me.mTRABAJADOR = New CLS_TRABAJADOR

        Catch ex As Exception
            MessageBox.Show("NC380010_Load : " & ex.Message)
        End Try
    End Sub
    Private Sub NC380010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter acts like Tab and moves focus to the next control in tab order, which also fires
        ' the key box's LostFocus validation.
        If e.KeyCode = Keys.Enter Then Me.ProcessTabKey(True)
    End Sub
    Private Sub btnAgregar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAgregar.Click
        Try
            '--------validacion
            Dim strPeriodo As String
            Dim datFecha As Date
            Dim lngTiempoExtra As Double
            Dim lngDescanso As Double
            Dim lngFestivo As Double
            Dim lngNumSemana As Integer
            Dim lngExtraFijo As Double
            Dim lngCuartosExtras As Double

            strPeriodo = txtPeriodo.Text.Trim()
            datFecha = dtpFecha.Value
            ' Val reads the leading numeric part of the text and gives 0 for empty or non-numeric
            ' text. For example "2.5x" gives 2.5 and "" gives 0.
            lngNumSemana = CInt(Val(txtNumSemana.Text.Trim()))
            lngTiempoExtra = Val((txtTiempoExtra.Text))
            lngDescanso = Val((txtDescanso.Text))
            lngFestivo = Val((txtFestivo.Text))
            lngExtraFijo = Val((txtExtraFijo.Text))
            lngCuartosExtras = Val((txtCuartosExtras.Text))
            ' validaDatos demands at least one nonzero amount. When it fails, nothing is saved and
            ' only the amount boxes are reset to their default visibility.
            If validaDatos() Then
                If Not mTRABAJADOR Is Nothing Then
                    ' The duplicate check receives the amounts rounded by CInt, which rounds
                    ' halves to even (2.5 becomes 2, 3.5 becomes 4). The insert below receives the
                    ' unrounded values. A False result means no movement exists yet for this
                    ' period and week, so the insert goes ahead.
                    If mTRABAJADOR.ValidaTiempoExtra(strPeriodo.Trim, lngNumSemana, CveEmpresa.Trim, datFecha, CInt(lngTiempoExtra), CInt(lngDescanso), CInt(lngFestivo), CInt(lngExtraFijo), CInt(lngCuartosExtras)) = False Then
                        _descripcion = "TIEMPO EXTRA Operacion : Insertar"
                        _descripcion &= ", Empresa: " & Me.CveEmpresa.Trim
                        _descripcion &= ", Trabajador: " & txtClaveTrabajador.Text.Trim()
                        _descripcion &= ", Fecha : " & datFecha.ToString().Trim()
                        _descripcion &= ", Periodo : " & strPeriodo.Trim
                        _descripcion &= ", Semana : " & lngNumSemana.ToString().Trim()
                        _descripcion &= ", Horas : " & lngTiempoExtra.ToString().Trim()
                        _descripcion &= ", Descansos : " & lngDescanso.ToString().Trim()
                        _descripcion &= ", Festivos : " & lngFestivo.ToString().Trim()
                        _descripcion &= ", Extra Fijo : " & lngExtraFijo.ToString().Trim()
                        _descripcion &= ", Cuartos Extras : " & lngCuartosExtras.ToString().Trim()
                        ' The log entry is written before the insert. A failure inside
                        ' CreaBitacora is caught there, so the insert still runs.
                        CreaBitacora()
                        mTRABAJADOR.InsertTiempoExtraEmpresa(strPeriodo, datFecha, lngNumSemana, lngTiempoExtra, lngDescanso, lngFestivo, lngExtraFijo, lngCuartosExtras, Me.CveEmpresa.Trim)
                        ' Reloads the grid so the new row appears. This also drops any period
                        ' filter that txtDescanso_Validated had set.
                        FiltraMovimientos()
                    Else
                        MessageBox.Show("Ya existe movimiento en Semana: " & lngNumSemana.ToString().Trim() & ", Periodo: " & strPeriodo.Trim, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End If
                ' The amounts are reset and only the overtime box is left showing, whether the
                ' movement was saved or rejected as a duplicate.
                txtTiempoExtra.Text = "0"
                txtDescanso.Text = "0"
                txtFestivo.Text = "0"
                txtExtraFijo.Text = "0"
                txtCuartosExtras.Text = "0"
                Me.txtTiempoExtra.Visible = True
                Me.txtDescanso.Visible = False
                Me.txtFestivo.Visible = False
                Me.txtExtraFijo.Visible = False
                Me.txtCuartosExtras.Visible = False
                Me.dtpFecha.Focus()
            Else
                Me.txtTiempoExtra.Visible = True
                Me.txtDescanso.Visible = False
                Me.txtFestivo.Visible = False
                Me.txtExtraFijo.Visible = False
                Me.txtCuartosExtras.Visible = False
            End If
        Catch ex As Exception
            MessageBox.Show("btnAgregar_Click : " & ex.Message)
        End Try
    End Sub
    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        LimpiaCampos_()
        habilita(False)

    End Sub
    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        MOD_FUNCIONES.ExportaDataGridToExcel(Me.dgDatos)
    End Sub
    Private Sub btnBorrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Try
            Dim drTEXTRA As DataRow
            Dim lngID As Double
            Dim dtTEXTRA As DataTable

            ' The grid is bound directly to dtEXTRA, so the cast recovers that table. With no rows
            ' there is nothing to delete.
            dtTEXTRA = Me.dgDatos.DataSource
            If dtTEXTRA Is Nothing OrElse dtTEXTRA.Rows.Count <= 0 Then Exit Sub

            If MessageBox.Show("¿Desea borrar este registro?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                ' The grid's currency manager gives the highlighted row as a DataRowView. Its ID
                ' column, hidden in the grid at width 0, is the key passed to DeleteTiempoExtra.
                drTEXTRA = CType(Me.dgDatos.BindingContext(Me.dgDatos.DataSource, Me.dgDatos.DataMember).Current, DataRowView).Row
                lngID = drTEXTRA("ID")
                _descripcion = "TIEMPO EXTRA Operacion : Borrar"
                _descripcion &= ", Empresa: " & Me.CveEmpresa.Trim
                _descripcion &= ", Trabajador: " & txtClaveTrabajador.Text.Trim()
                _descripcion &= ", Fecha : " & drTEXTRA("fecha")
                _descripcion &= ", Periodo : " & drTEXTRA("CLAVE_PERIODO")
                _descripcion &= ", Semana : " & drTEXTRA("semana")
                _descripcion &= ", Horas : " & drTEXTRA("tiempo_extra")
                _descripcion &= ", Descansos : " & drTEXTRA("descansos")
                _descripcion &= ", Festivos : " & drTEXTRA("festivos")
                _descripcion &= ", Extra Fijos : " & drTEXTRA("extrafijos")
                _descripcion &= ", Cuartos Extras : " & drTEXTRA("cuartos_extras")
                ' Like the insert, the deletion is logged from the row's values before the row is
                ' removed.
                CreaBitacora()

                If Not mTRABAJADOR Is Nothing Then mTRABAJADOR.DeleteTiempoExtra(lngID)

                ' Clears the highlight of the removed row before the reload rebinds the grid.
                dgDatos.UnSelect(dgDatos.CurrentRowIndex)
                FiltraMovimientos()
                Me.dtpFecha.Focus()
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)
        End Try
    End Sub
    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Disposing the form closes it and releases its controls.
        Me.Dispose(True)
    End Sub
    Private Sub txtClaveTrabajador_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.GotFocus
        Me.sbpMensaje.Text = "<F4>Busqueda por Nombre"
    End Sub
    Private Sub txtClaveTrabajador_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveTrabajador.KeyDown
        If e.KeyCode = Keys.F4 Then
            ' The dialog takes focus from the key box, so validation is switched off while it is
            ' open. The chosen key is loaded only when the box loses focus again with lContinua
            ' True.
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
            If lContinua Then
                If txtClaveTrabajador.Text.Trim() <> String.Empty Then
                    Me.sbpMensaje.Text = ""
                    ' The key is matched exactly against the company's workers, with single quotes
                    ' doubled so the filter expression stays valid. For example O'NEIL is searched
                    ' as 'O''NEIL'.
                    If Me.dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & txtClaveTrabajador.Text.Trim().Replace("'", "''") & "'").Length > 0 Then
                        LoadTrabajador(txtClaveTrabajador.Text.Trim())
                    Else
                        ' An unknown key is erased and focus returned to the box, so no worker
                        ' from another company can be loaded.
                        MessageBox.Show("Clave del Trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        txtClaveTrabajador.Text = ""
                        txtClaveTrabajador.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_LostFocus : " & ex.Message)
        End Try
    End Sub
    Private Sub TextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTiempoExtra.KeyPress, txtDescanso.KeyPress, _
                                                                                                                    txtFestivo.KeyPress, txtPeriodo.KeyPress, _
                                                                                                                    txtExtraFijo.KeyPress, txtNumSemana.KeyPress, _
                                                                                                                    txtCuartosExtras.KeyPress
        ' Shared by every numeric box. It lets through digits, control keys such as Backspace, and
        ' at most one '.' and one '-'. The '-' is accepted at any position, and Val stops reading
        ' at it, so "5-" is read as 5.
        Dim txtCap As TextBox

        txtCap = CType(sender, TextBox)
        Try
            If Not Char.IsNumber(e.KeyChar) And Not Char.IsControl(e.KeyChar) Then
                If CStr(e.KeyChar) <> "." And CStr(e.KeyChar) <> "-" Then
                    e.Handled = True
                Else
                    ' InStr is 1-based and returns 0 when the text is absent, so "12.5" already
                    ' holds a point and a second '.' is rejected.
                    If CStr(e.KeyChar) = "." And (InStr(txtCap.Text, ".") > 0) Then
                        e.Handled = True
                    ElseIf CStr(e.KeyChar) = "-" And (InStr(txtCap.Text, "-") > 0) Then
                        e.Handled = True
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtCap_KeyPress : " & ex.Message)
        End Try
    End Sub
    Private Sub txtDescanso_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDescanso.Validated
        ' Restricts the bound movements to the period typed in txtPeriodo, with quotes doubled.
        ' The grid shows dtEXTRA's DefaultView, so it follows this filter until the next reload
        ' replaces the table.
        If Not Me.dtEXTRA Is Nothing Then Me.dtEXTRA.DefaultView.RowFilter = "CLAVE_PERIODO='" & Me.txtPeriodo.Text.Trim().Replace("'", "''") & "'"
    End Sub
    Private Sub dtpFecha_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFecha.ValueChanged
        ' The week number is recalculated on every date change and again when the picker loses
        ' focus, overwriting anything typed into txtNumSemana.
        CalcSemana()
    End Sub

	Private Sub dtpFecha_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFecha.LostFocus
        CalcSemana()
	End Sub
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged

        ' DataGridCell is a structure, so it needs no New. Moving to column 0 and selecting the
        ' row makes a click anywhere highlight the whole row.
        Dim dgCell As DataGridCell
        dgCell.RowNumber = dgDatos.CurrentRowIndex
        dgCell.ColumnNumber = 0
        dgDatos.CurrentCell = (dgCell)
        dgDatos.Select(dgCell.RowNumber)
    End Sub

    Private Sub dtpFecha_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFecha.Enter

    End Sub
#Region "Procedimientos"

    Private Sub SetCatalogosGenerales()
        ' Filling the year combo may raise its SelectedIndexChanged and run FiltraMovimientos.
        ' habilita(False) then closes the capture controls again until a worker is loaded.
        Me.CargaEjercicios()
        habilita(False)

        ' Only companies allowed for the logged-in user are listed. With none, the combo, the
        ' accept button and the key box stay disabled.
        dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtEMPRESA Is Nothing AndAlso dtEMPRESA.Rows.Count > 0 Then
            Me.cmbEmpresa.DataSource = dtEMPRESA
            Me.cmbEmpresa.DisplayMember = "nombre_compania"
            Me.cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' Selecting the first company raises SelectedIndexChanged, but lContinua2 is still
            ' False during Load. FiltraPorEmpresa is therefore called explicitly.
            Me.cmbEmpresa.SelectedIndex = 0
            Me.cmbEmpresa.Enabled = True
            btnAceptar.Enabled = True
            Me.txtClaveTrabajador.Enabled = True
            Me.FiltraPorEmpresa()
        Else
            Me.cmbEmpresa.Enabled = False
            btnAceptar.Enabled = False
            Me.txtClaveTrabajador.Enabled = False
        End If

    End Sub
    Private Sub LimpiaCampos_()

        ' Puts the form back to its no-worker state. The grid is unbound and disabled, the amounts
        ' become "0", and the week is recomputed for today's date.
        btnAgregar.Enabled = False
        Panel3.Enabled = True
        txtClaveTrabajador.Text = ""
        lblNombre.Text = ""
        lblPaterno.Text = ""
        lblMaterno.Text = ""
        txtPeriodo.Text = ""
        txtNumSemana.Text = ""
        txtDescanso.Text = "0"
        txtTiempoExtra.Text = "0"
        txtFestivo.Text = "0"
        txtExtraFijo.Text = "0"
        txtCuartosExtras.Text = "0"
        lblDepto.Text = ""
        lblDescDepto.Text = ""
        lblPuesto.Text = ""
        lblDescPuesto.Text = ""
        picFoto.Image = Nothing
        picEstatusActivo.Visible = False
        picEstatusInactivo.Visible = False
        dgDatos.Enabled = False
        dgDatos.DataSource = Nothing
        ' Setting the date may already run CalcSemana through ValueChanged. The explicit call also
        ' covers a value that did not change.
        dtpFecha.Value = DateTime.Now
        CalcSemana()
        txtClaveTrabajador.Focus()
    End Sub
    Private Sub SetTableStyle_()
        Dim txtColumn As New DataGridTextBoxColumn

        Try
            Dim dgs As DataGridTableStyle
            ' Adds columns to the first table style defined on the grid. If that style is missing,
            ' the exception is shown in a message box. Each MappingName must match a column name
            ' returned by GetTiempoExtraByEjercicio.
            dgs = dgDatos.TableStyles(0)

            txtColumn = New DataGridTextBoxColumn
            txtColumn.MappingName = "ID"
            txtColumn.HeaderText = "Id"
            txtColumn.Alignment = HorizontalAlignment.Right
            ' Width 0 hides the key column while keeping it in the bound row, where btnBorrar
            ' reads it.
            txtColumn.Width = 0
            dgs.GridColumnStyles.Add(txtColumn)

            txtColumn = New DataGridTextBoxColumn
            txtColumn.MappingName = "CLAVE_PERIODO"
            txtColumn.HeaderText = "Periodo"
            txtColumn.Alignment = HorizontalAlignment.Left
            txtColumn.Width = 65
            txtColumn.NullText = ""
            dgs.GridColumnStyles.Add(txtColumn)

            txtColumn = New DataGridTextBoxColumn
            txtColumn.MappingName = "fecha"
            txtColumn.HeaderText = "Fecha"
            txtColumn.Alignment = HorizontalAlignment.Center
            txtColumn.Format = "dd/MM/yyyy"
            txtColumn.Width = 79
            txtColumn.NullText = ""
            dgs.GridColumnStyles.Add(txtColumn)

            txtColumn = New DataGridTextBoxColumn
            txtColumn.MappingName = "semana"
            txtColumn.HeaderText = "Semana"
            txtColumn.Alignment = HorizontalAlignment.Right
            txtColumn.Width = 60
            txtColumn.NullText = "0"
            dgs.GridColumnStyles.Add(txtColumn)

            txtColumn = New DataGridTextBoxColumn
            txtColumn.MappingName = "tiempo_extra"
            txtColumn.HeaderText = "T. Extra"
            ' "####0.00" shows two decimals with no thousands separator, so 2.5 is displayed as
            ' 2.50.
            txtColumn.Format = "####0.00"
            txtColumn.Alignment = HorizontalAlignment.Right
            txtColumn.Width = 90
            txtColumn.NullText = "0"
            dgs.GridColumnStyles.Add(txtColumn)

            txtColumn = New DataGridTextBoxColumn
            txtColumn.MappingName = "descansos"
            txtColumn.HeaderText = "Descansos"
            txtColumn.Format = "####0.00"
            txtColumn.Alignment = HorizontalAlignment.Right
            txtColumn.Width = 90
            txtColumn.NullText = "0"
            dgs.GridColumnStyles.Add(txtColumn)

            txtColumn = New DataGridTextBoxColumn
            txtColumn.MappingName = "festivos"
            txtColumn.HeaderText = "Festivos"
            txtColumn.Format = "####0.00"
            txtColumn.Alignment = HorizontalAlignment.Right
            txtColumn.Width = 90
            txtColumn.NullText = "0"
            dgs.GridColumnStyles.Add(txtColumn)

            txtColumn = New DataGridTextBoxColumn
            txtColumn.MappingName = "extrafijos"
            txtColumn.HeaderText = "Extra Fijo"
            txtColumn.Format = "####0.00"
            txtColumn.Alignment = HorizontalAlignment.Right
            txtColumn.Width = 90
            txtColumn.NullText = "0"
            dgs.GridColumnStyles.Add(txtColumn)

            txtColumn = New DataGridTextBoxColumn
            txtColumn.MappingName = "cuartos_extras"
            txtColumn.HeaderText = "C. Extras"
            txtColumn.Format = "####0.00"
            txtColumn.Alignment = HorizontalAlignment.Right
            txtColumn.Width = 90
            txtColumn.NullText = "0"
            dgs.GridColumnStyles.Add(txtColumn)

            'deshabilita para que no se pueda cambiar el orden o tamaño de las columnas del grid
            dgs.ReadOnly = True
            'ocultar el encabezado
            dgs.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub
    Private Sub ayudaTrabajadores_()
        Dim drDatos As DataRow

        Try
            ' Opens the name lookup seeded with the text already in the key box and copies the
            ' chosen key back untrimmed. It does not load the worker itself.
            drDatos = Funciones.ayudaF4x_(Me.dtTRABAJADORES, Me.txtClaveTrabajador.Text, "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            If Not drDatos Is Nothing Then
                Me.txtClaveTrabajador.Text = drDatos("CLAVE_TRABAJADOR")
            End If

        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub
    Private Sub LoadTrabajador(ByVal ClaveTrabajador As String)

        Try
            Dim drDept As DataRow
            Dim arrDeptos As DataRow()
            Dim drPuestos As DataRow
            Dim arrPuestos As DataRow()
            ' Order matters: the kardex and payroll data must be loaded before their payroll type
            ' and company are read for the period lookup.
            mTRABAJADOR.Clave = ClaveTrabajador
            mTRABAJADOR.LoadKardexBasico()
            mTRABAJADOR.GetTrabajadorDatosNomina()
            SetPeriodoActual(mTRABAJADOR.ClaveTipoNomina.Trim(), mTRABAJADOR.ClaveCompania.Trim())

            With mTRABAJADOR
                txtClaveTrabajador.Text = .Clave
                lblPaterno.Text = .Paterno
                lblMaterno.Text = .Materno
                lblNombre.Text = .Nombre
                lblDepto.Text = .ClaveDepartamento
                lblPuesto.Text = .ClavePuesto

                ' An active worker can always be edited. An inactive one can be edited only when
                ' the current period exists and its Incluye_Bajas is "SI". Otherwise the capture
                ' panel and the delete button are disabled.
                If .Activo Then
                    picEstatusActivo.Visible = True
                    picEstatusInactivo.Visible = False
                    Me.Panel3.Enabled = True
                    Me.btnBorrar.Enabled = True
                Else
                    If Not mPERIODO Is Nothing AndAlso mPERIODO.Incluye_Bajas = "SI" Then
                        picEstatusActivo.Visible = False
                        picEstatusInactivo.Visible = True
                        Me.Panel3.Enabled = True
                        Me.btnBorrar.Enabled = True
                    Else
                        picEstatusActivo.Visible = False
                        picEstatusInactivo.Visible = True
                        Me.Panel3.Enabled = False
                        Me.btnBorrar.Enabled = False
                    End If
                End If

                picFoto.Image = .GetFotografia()

                If Not Me.dtDEPTOS Is Nothing AndAlso Me.dtDEPTOS.Rows.Count > 0 Then
                    ' Only the first department matching the upper-cased key is used. A null
                    ' description shows as blank.
                    arrDeptos = Me.dtDEPTOS.Select("cve3 = '" & .ClaveDepartamento.ToUpper.Trim() & "'")
                    If arrDeptos.Length > 0 Then
                        drDept = arrDeptos(0)
                        Me.lblDescDepto.Text = IIf(Not IsDBNull(drDept("txt2")), Trim(drDept("txt2")), "")
                    End If
                End If
                ' Positions are fetched per worker, filtered by the selected company, the
                ' department and the position key.
                Me.dtPUESTOS = CLS_GENERAL.GetCatPuestos(CveEmpresa.Trim, .ClaveDepartamento.ToUpper.Trim(), .ClavePuesto.ToUpper.Trim())
                If Not Me.dtPUESTOS Is Nothing AndAlso Me.dtPUESTOS.Rows.Count > 0 Then
                    arrPuestos = Me.dtPUESTOS.Select("cve10 = '" & .ClavePuesto.ToUpper.Trim() & "'")
                    If arrPuestos.Length > 0 Then
                        drPuestos = arrPuestos(0)
                        Me.lblDescPuesto.Text = IIf(Not IsDBNull(drPuestos("txt6")), Trim(drPuestos("txt6")), "")
                    End If
                End If
            End With
            ' habilita(True) opens the capture controls. FiltraMovimientos then loads the
            ' movements and narrows the controls again when the selected year is not the current
            ' one.
            habilita(True)
            FiltraMovimientos()
        Catch ex As Exception
            MessageBox.Show("LoadTrabajador_ : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The CveEmpresa parameter hides the field of the same name, so the period is looked up for
    ''' the worker's own company rather than the combo's selection. When no period is found,
    ''' mPERIODO becomes Nothing and txtPeriodo keeps its previous text.
    ''' </summary>
    Private Sub SetPeriodoActual(ByVal TipoNomina As String, ByVal CveEmpresa As String)
        Try

            mPERIODO = CLS_PERIODO.GetPeriodoActualEmpresa(TipoNomina.Trim(), CveEmpresa.Trim())
            If Not mPERIODO Is Nothing Then
                txtPeriodo.Text = mPERIODO.Clave.Trim()
            End If
        Catch ex As Exception
            MessageBox.Show("SetPeriodoActual : " & ex.Message)
        End Try

    End Sub
    Private Sub rbTExtra_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbTExtra.CheckedChanged
        ' Shows and focuses the overtime box, and hides each other amount box only when its text
        ' is blank. A box holding any text, even "0", stays visible, so amounts already typed
        ' remain on screen.
        txtTiempoExtra.Visible = True
        txtTiempoExtra.Focus()
        If Me.txtDescanso.Text.Trim() = String.Empty Then Me.txtDescanso.Visible = False
        If Me.txtFestivo.Text.Trim() = String.Empty Then Me.txtFestivo.Visible = False
        If Me.txtExtraFijo.Text.Trim() = String.Empty Then Me.txtExtraFijo.Visible = False
        If Me.txtCuartosExtras.Text.Trim() = String.Empty Then Me.txtCuartosExtras.Visible = False
    End Sub
    Private Sub rbDescansos_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbDescansos.CheckedChanged
        ' Same visibility rule as rbTExtra_CheckedChanged, for the rest-days box.
        txtDescanso.Visible = True
        txtDescanso.Focus()
        If Me.txtTiempoExtra.Text.Trim() = String.Empty Then Me.txtTiempoExtra.Visible = False
        If Me.txtFestivo.Text.Trim() = String.Empty Then Me.txtFestivo.Visible = False
        If Me.txtExtraFijo.Text.Trim() = String.Empty Then Me.txtExtraFijo.Visible = False
        If Me.txtCuartosExtras.Text.Trim() = String.Empty Then Me.txtCuartosExtras.Visible = False
    End Sub
    Private Sub rbFestivo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbFestivo.CheckedChanged
        ' Same visibility rule as rbTExtra_CheckedChanged, for the holidays box.
        txtFestivo.Visible = True
        txtFestivo.Focus()
        If Me.txtDescanso.Text.Trim() = String.Empty Then Me.txtDescanso.Visible = False
        If Me.txtTiempoExtra.Text.Trim() = String.Empty Then Me.txtTiempoExtra.Visible = False
        If Me.txtExtraFijo.Text.Trim() = String.Empty Then Me.txtExtraFijo.Visible = False
        If Me.txtCuartosExtras.Text.Trim() = String.Empty Then Me.txtCuartosExtras.Visible = False
    End Sub
    Private Sub rbExtraFijo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbExtraFijo.CheckedChanged
        ' Same visibility rule as rbTExtra_CheckedChanged, for the fixed-extra box.
        txtExtraFijo.Visible = True
        txtExtraFijo.Focus()
        If Me.txtDescanso.Text.Trim() = String.Empty Then Me.txtDescanso.Visible = False
        If Me.txtTiempoExtra.Text.Trim() = String.Empty Then Me.txtTiempoExtra.Visible = False
        If Me.txtFestivo.Text.Trim() = String.Empty Then Me.txtFestivo.Visible = False
        If Me.txtCuartosExtras.Text.Trim() = String.Empty Then Me.txtCuartosExtras.Visible = False
    End Sub
    Private Sub rbCuartosExtras_CheckedChanged(sender As Object, e As EventArgs) Handles rbCuartosExtras.CheckedChanged
        ' Same visibility rule as rbTExtra_CheckedChanged, for the extra-quarters box.
        txtCuartosExtras.Visible = True
        txtCuartosExtras.Focus()
        If Me.txtExtraFijo.Text.Trim() = String.Empty Then Me.txtExtraFijo.Visible = False
        If Me.txtDescanso.Text.Trim() = String.Empty Then Me.txtDescanso.Visible = False
        If Me.txtTiempoExtra.Text.Trim() = String.Empty Then Me.txtTiempoExtra.Visible = False
        If Me.txtFestivo.Text.Trim() = String.Empty Then Me.txtFestivo.Visible = False
    End Sub

    Private Function validaDatos() As Boolean
        validaDatos = False

        ' Returns True if any of the five amounts is nonzero, negatives included. For example all
        ' "0" gives False, while "-1" in one box gives True.
        If Val((txtTiempoExtra.Text)) <> 0 Or Val((txtDescanso.Text)) <> 0 Or Val((txtFestivo.Text)) <> 0 Or Val((txtExtraFijo.Text)) <> 0 Or Val((txtCuartosExtras.Text)) <> 0 Then validaDatos = True

    End Function
    Private Function GetNumeroSemana2(ByVal inDate As Date) As Integer
        ' Counts the Sunday boundaries crossed since January 1 of inDate's year.
        ' Example: if January 1 is a Wednesday, January 1 to 4 give 0, Sunday the 5th gives
        ' 1 and Sunday the 12th gives 2.
        GetNumeroSemana2 = CInt(DateDiff(DateInterval.WeekOfYear, New DateTime(inDate.Year, 1, 1), inDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))
    End Function
    Private Function GetNumeroSemana(ByVal inDate As Date) As Integer
        Dim lngNumeroSemana As Integer
        Dim dayOfYear As Integer
        Dim weekdayOfFirst As Integer
        Dim weekdayOfLast As Integer
        Dim firstWeekDays As Integer
        Dim lastWeekDays As Integer
        Dim isRegular As Boolean

        isRegular = False

        dayOfYear = inDate.DayOfYear
        ' DayOfWeek converts to 0 for Sunday through 6 for Saturday, so 1 is Monday and 4 is
        ' Thursday.
        weekdayOfFirst = New DateTime(inDate.Year, 1, 1).DayOfWeek
        weekdayOfLast = New DateTime(inDate.Year, 12, 31).DayOfWeek

        'el domingo (0) pasa a ser el dia 7
        If (weekdayOfFirst = 0) Then weekdayOfFirst = 7
        If (weekdayOfLast = 0) Then weekdayOfLast = 7

        'dias de la primera y de la ultima semana del año
        firstWeekDays = 8 - weekdayOfFirst
        ' Worked example for a year starting on Thursday: weekdayOfFirst is 4 and firstWeekDays is
        ' 4. January 1 gives Ceiling(-3/7) = 0, plus 1, which is week 1. The following Monday, day
        ' 5, gives Ceiling(1/7) = 1, plus 1, which is week 2. If the year starts on Saturday,
        ' firstWeekDays is 2, so January 1 gives 0 and is taken from December 31 of the previous
        ' year.
        lastWeekDays = 8 - weekdayOfLast

        'the year has 53 weeks when it starts or ends on a Thursday
        If (weekdayOfFirst = 4 Or weekdayOfLast = 4) Then isRegular = True

        'full weeks counted after the first week of the year
        lngNumeroSemana = Math.Ceiling((dayOfYear - firstWeekDays) / 7)

        'if the first week has 4 or more days it counts as week one
        If (firstWeekDays >= 4) Then lngNumeroSemana += 1

        'past week 52 in a year without 53 weeks is week 1 of the next year
        If (lngNumeroSemana > 52 And Not isRegular) Then lngNumeroSemana = 1

        'week 0 belongs to the last week of the previous year
        If (lngNumeroSemana = 0) Then lngNumeroSemana = GetNumeroSemana(New DateTime(inDate.Year - 1, 12, 31))

        ' Math.Ceiling returns a Double, which is stored in an Integer through implicit
        ' conversion. The recursion for week 0 runs only once, because December 31 always falls
        ' past the year's first week.
        Return CType(lngNumeroSemana, Integer)
    End Function
    Private Sub ayudaTrabajadoresByNombre_()
        Dim drDatos As DataRow

        Try
            ' Opens the worker lookup with an empty filter, so the whole catalog is listed. The
            ' chosen key is trimmed before being copied into the box.
            drDatos = Funciones.ayudaF4x_(Me.dtTRABAJADORES, "", "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            If Not drDatos Is Nothing Then
                Me.txtClaveTrabajador.Text = Trim(drDatos("CLAVE_TRABAJADOR"))
            End If

        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub
    Private Sub FiltraPorEmpresa()
        ' Reloads every company-dependent catalog for the company now selected.
        Me.CveEmpresa = Me.cmbEmpresa.SelectedValue
        dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresTodosEmpresaPfl(CveEmpresa.Trim)
        dtDEPTOS = CLS_GENERAL.GetCatDepartamentos(CveEmpresa.Trim, "")
        dsCATALOGOS = New DataSet
        Dim dt As DataTable
        ' A second fetch gives dsCATALOGOS its own department table, so renaming and adding it
        ' leaves dtDEPTOS untouched. A DataTable can belong to only one DataSet.
        dt = CLS_GENERAL.GetCatDepartamentos(CveEmpresa.Trim, "")
        dt.TableName = "DEPTOS"
        dsCATALOGOS.Tables.Add(dt)

        dt = CLS_CATALOGOS.GetCatalogoPuestos()
        dt.TableName = "PUESTOS"
        dsCATALOGOS.Tables.Add(dt)
    End Sub
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Changing company discards the loaded worker and disables capture, because the worker key
        ' may not exist in the new company.
        If Me.lContinua2 Then
            FiltraPorEmpresa()
            LimpiaCampos_()
            habilita(False)
        End If
    End Sub
    Private Sub CreaBitacora()
        Try
            Dim prmPROC As New CLS_PARAMETROS
            'Crea la bitácora :
            _descripcion = Mid(_descripcion, 1, 4000)
            prmPROC.Bita_Fecha = Now.Date
            prmPROC.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            prmPROC.Bita_Usuario = gUSUARIO.Login.Trim()
            ' Records the executable path and this form's name so the entry can be traced to this
            ' screen.
            prmPROC.Bita_Ejecuta = System.Windows.Forms.Application.ExecutablePath & "   forma : " & Me.Name
            prmPROC.Bita_Descripcion = _descripcion
            prmPROC.Bita_NombrePc = Environ("COMPUTERNAME")
            prmPROC.InsertBitacoraUsuarios()

        Catch ex As Exception
            ' A logging failure is only shown here and is not rethrown, so the caller's insert or
            ' delete continues.
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
    Private Sub CalcSemana()
        Dim lngSemana As Integer

        ' GetNumeroSemana2 gives 0 for days before the year's first Sunday, and that is shown as
        ' week 1. For example, if January 1 is a Wednesday, January 1 to 4 and Sunday the 5th all
        ' show 1, and Sunday the 12th shows 2.
        lngSemana = GetNumeroSemana2(Me.dtpFecha.Value)
        lngSemana = IIf(lngSemana = 0, 1, lngSemana)
        Me.txtNumSemana.Text = lngSemana.ToString()
    End Sub
    Private Sub CargaEjercicios()
        Dim intFinal As Integer
        Dim intInicio As Integer
        Dim i As Integer

        ' Lists the current year and the three before it in descending order, then selects the
        ' current year. Selecting it can raise the combo's SelectedIndexChanged, which runs
        ' FiltraMovimientos.
        intFinal = Now().Year
        intInicio = intFinal - 3

        Me.cmbEjercicio.Items.Clear()
        For i = intFinal To intInicio Step -1
            Me.cmbEjercicio.Items.Add(i)
        Next
        Me.cmbEjercicio.SelectedIndex = 0

    End Sub
    Private Sub FiltraMovimientos()
        Try

            If Not Me.dtEXTRA Is Nothing Then
                ' The previous table is disposed before a new one is fetched. When no worker key
                ' is entered, dtEXTRA stays Nothing.
                Me.dtEXTRA.Dispose()
                Me.dtEXTRA = Nothing
            End If

            If Me.txtClaveTrabajador.Text.Trim() <> String.Empty Then
                Me.dtEXTRA = Me.mTRABAJADOR.GetTiempoExtraByEjercicio(CInt(Me.cmbEjercicio.Text.Trim()))
                ' Stops the grid from offering a blank row for new entries, since movements are
                ' added only through btnAgregar.
                Me.dtEXTRA.DefaultView.AllowNew = False
                Me.dgDatos.Enabled = True
                Me.dgDatos.DataSource = Me.dtEXTRA
            End If

            ' Export and delete are enabled only when the loaded table has rows.
            btnExportar.Enabled = IIf(Not Me.dtEXTRA Is Nothing AndAlso Me.dtEXTRA.Rows.Count > 0, True, False)
            btnBorrar.Enabled = IIf(Not Me.dtEXTRA Is Nothing AndAlso Me.dtEXTRA.Rows.Count > 0, True, False)
            ' Capture stays open only while the selected year is the current one. Earlier years
            ' are view-only, although btnAgregar keeps its state because habilitaCap does not
            ' touch it.
            habilitaCap(IIf(CInt(Me.cmbEjercicio.Text.Trim()) = Now.Year, True, False))

        Catch ex As Exception
            MessageBox.Show("FiltraMovimientos : " & ex.Message)
        End Try
    End Sub
    Private Sub cmbEjercicio_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEjercicio.SelectedIndexChanged
        FiltraMovimientos()
    End Sub
    ''' <summary>
    ''' Turns the whole capture area on or off: year combo, period, date, week, the five amounts,
    ''' their option buttons and the add button. Panel3 and btnBorrar are left to LoadTrabajador and
    ''' FiltraMovimientos.
    ''' </summary>
    Private Sub habilita(valor As Boolean)
        cmbEjercicio.Enabled = valor
        txtPeriodo.Enabled = valor
        dtpFecha.Enabled = valor
        txtNumSemana.Enabled = valor
        txtTiempoExtra.Enabled = valor
        txtDescanso.Enabled = valor
        txtFestivo.Enabled = valor
        txtExtraFijo.Enabled = valor
        txtCuartosExtras.Enabled = valor

        rbTExtra.Enabled = valor
        rbDescansos.Enabled = valor
        rbFestivo.Enabled = valor
        rbExtraFijo.Enabled = valor
        rbCuartosExtras.Enabled = valor

        btnAgregar.Enabled = valor
    End Sub
    ''' <summary>
    ''' Like habilita, but without the year combo and the add button, so the year can still be
    ''' changed when the inputs are locked.
    ''' </summary>
    Private Sub habilitaCap(valor As Boolean)
        txtPeriodo.Enabled = valor
        dtpFecha.Enabled = valor
        txtNumSemana.Enabled = valor
        txtTiempoExtra.Enabled = valor
        txtDescanso.Enabled = valor
        txtFestivo.Enabled = valor
        txtExtraFijo.Enabled = valor
        txtCuartosExtras.Enabled = valor

        rbTExtra.Enabled = valor
        rbDescansos.Enabled = valor
        rbFestivo.Enabled = valor
        rbExtraFijo.Enabled = valor
        rbCuartosExtras.Enabled = valor

    End Sub
#End Region

End Class
End Namespace
