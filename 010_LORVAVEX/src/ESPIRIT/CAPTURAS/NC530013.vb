' Maintains the per-year integration detail rows of one factor key for one company, shown in a
' grid and edited in a separate panel. The caller sets clave, ClaveEmpresa, Descripcion, integra
' and usuario before the form loads, because Load trims them at once. Add and Edit fill the editor
' panel, the field LostFocus handlers check for a duplicate year and recompute the factor, and
' Guardar saves through CLS_CATALOGOS. When a saved row differs from the values captured at edit
' time, or a recalculation reports a difference, the form blocks Cancel until NC530014 reports
' that the integrated salary calculation was applied.
Imports Evrera.LibCaptura

Namespace ESPIRIT.CAPTURAS
Public Class NC530013

#Region "Variables"
    ''' <summary>
    ''' Rows bound to dgDatos, reloaded by GetDetallesIntegracion after each save, delete and
    ''' recalculation.
    ''' </summary>
    Dim dtDETALLES As DataTable
    Dim dtReCALCULO As DataTable
    Dim lcontinua As Boolean = False
    ''' <summary>
    ''' "" while adding a row and "E" while editing one; only "" makes the year LostFocus check look
    ''' for duplicates.
    ''' </summary>
    Private _Operacion As String
    Dim _usuario As String
    Dim _clave As String
    Dim _claveEmpresa As String
    Dim _Descripcion As String
    Dim _integra As String
    Dim _descripcionBITA As String
    ''' <summary>
    ''' Once set, it stays True until btnCalcular's dialog reports CalculoAplicado; while True,
    ''' Cancel is disabled.
    ''' </summary>
    Private _CalcularFactores As Boolean
    ''' <summary>
    ''' Trimmed text of each editor field as Editar_Click_1 loaded it. Guardar compares the fields
    ''' against these by text, so "2.50" against "2.5" already counts as a change.
    ''' </summary>
    Dim _EspejoAnio As String
    Dim _EspejoAguinaldo As String
    Dim _EspejoVacaciones As String
    Dim _EspejoPrimaVac As String
    Dim _EspejoExtra As String
    Dim _EspejoExtraDia As String
    Dim _EspejoVariable As String
    Dim _EspejoImporteAnual As String

#End Region

#Region "propiedades"
    ''' <summary>
    ''' CalculaIntegrado adds the aguinaldo and vacation terms only when this trims to exactly "SI".
    ''' </summary>
    Public Property integra() As String
        Get
            Return _integra
        End Get
        Set(ByVal Value As String)
            _integra = Value
        End Set
    End Property

    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property

    Public Property clave() As String
        Get
            Return _clave
        End Get
        Set(ByVal Value As String)
            _clave = Value
        End Set
    End Property

    Public Property ClaveEmpresa() As String
        Get
            Return _claveEmpresa
        End Get
        Set(ByVal Value As String)
            _claveEmpresa = Value
        End Set
    End Property

    Public Property Descripcion() As String
        Get
            Return _Descripcion
        End Get
        Set(ByVal Value As String)
            _Descripcion = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Editing and recalculation start disabled, and the "must recalculate" label is hidden until a
    ''' save or recalculation changes a factor.
    ''' </summary>
    Private Sub NC530013_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        _Operacion = ""
        _CalcularFactores = False
        btnCalcular.Enabled = False
        Label10.Visible = False
        ' Throws if clave or Descripcion was not set before Show, since Trim is called on them
        ' directly.
        txtTipoFactor.Text = _clave.Trim & " - " & _Descripcion.Trim
        txtIntegra.Text = _integra.Trim

        ' Key filters are attached here, not in the designer, so each field gets the real or the
        ' integer rule listed in SetValidDataEntryEvents.
        SetValidDataEntryEvents()
        SetTableStyle_()
        GetDetallesIntegracion()
        lcontinua = True

    End Sub
    ''' <summary>
    ''' Loads the rows for the upper-cased key and the company, and rebinds the grid. Errors are
    ''' only shown, so the grid keeps its previous data.
    ''' </summary>
    Private Sub GetDetallesIntegracion()
        Try
            dtDETALLES = CLS_CATALOGOS.GetFactoresIntegracionDetallePorEmpresa(_clave.ToUpper.Trim, _claveEmpresa.Trim)
            ' Removing the grid's blank append row means CurrentRowIndex points at stored rows,
            ' which the Edit and Delete handlers read by column index.
            dtDETALLES.DefaultView.AllowNew = False
            dgDatos.DataSource = dtDETALLES
            If dtDETALLES.DefaultView.Count > 0 Then
                dgDatos.Select(0)
            End If

        Catch ex As Exception
            MessageBox.Show("GetDetallesIntegracion : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Moving the current cell to column 0 and selecting its row makes every click highlight the
    ''' whole row.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Me.dgDatos.CurrentCell = New DataGridCell(Me.dgDatos.CurrentRowIndex, 0)
        Me.dgDatos.Select(Me.dgDatos.CurrentCell.RowNumber)
    End Sub
    ''' <summary>
    ''' Column order sets the indices that Editar_Click_1 and btnEliminar_Click read: 0 anio, 1
    ''' aguinaldo, 2 vacaciones, 3 prima, 4 p_extra, 5 p_extradias, 6 variable, 7 importe_anual, 8
    ''' factor. MappingName must match the column names returned by the detail query.
    ''' </summary>
    Private Sub SetTableStyle_()

        Dim Col As New DataGridTextBoxColumn
        Try
            With tsCalendario

                Col = New DataGridTextBoxColumn
                Col.MappingName = "anio"
                Col.HeaderText = "Año"
                Col.Alignment = HorizontalAlignment.Center
                Col.Width = 50
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                Col.MappingName = "aguinaldo"
                Col.HeaderText = "Dias Aguinaldo"
                Col.Alignment = HorizontalAlignment.Center
                Col.Width = 100
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                Col.MappingName = "vacaciones"
                Col.HeaderText = "Dias Vacaciones"
                Col.Alignment = HorizontalAlignment.Center
                Col.Width = 100
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                Col.MappingName = "prima"
                Col.HeaderText = "Prima Vacacional"
                Col.Alignment = HorizontalAlignment.Center
                ' Only prima sets NullText to blank; the other columns keep the grid's default
                ' null text.
                Col.NullText = ""
                Col.Width = 100
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                Col.MappingName = "p_extra"
                Col.HeaderText = "Porcentaje Extra"
                Col.Alignment = HorizontalAlignment.Center
                Col.Width = 100
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                Col.MappingName = "p_extradias"
                Col.HeaderText = "Porc. Extra Dias"
                Col.Alignment = HorizontalAlignment.Center
                Col.Width = 100
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                Col.MappingName = "variable"
                Col.HeaderText = "Variable"
                Col.Alignment = HorizontalAlignment.Center
                Col.Width = 100
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                Col.MappingName = "importe_anual"
                Col.HeaderText = "Importe Anual"
                Col.Alignment = HorizontalAlignment.Center
                Col.Width = 100
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                Col.MappingName = "factor"
                Col.HeaderText = "Factor Integracion"
                Col.Alignment = HorizontalAlignment.Center
                Col.Width = 110
                .GridColumnStyles.Add(Col)

                ' The grid is display-only, and all edits go through the Panel3 editor.
                .ReadOnly = True
                .RowHeadersVisible = False

            End With

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Disabled while a factor change is pending, so this path cannot close the form until NC530014
    ''' has applied the calculation.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub
    Private Sub btnExportar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        MOD_FUNCIONES.ExportaDataGridToExcel(dgDatos)
    End Sub

    ''' <summary>
    ''' Hides the editor and restores the grid panels without saving. _Operacion and the mirror
    ''' values keep what they held.
    ''' </summary>
    Private Sub Cancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancelar.Click
        Panel3.Visible = False
        Panel1.Visible = True
        Panel4.Visible = True
        Panel4.BringToFront()

    End Sub

    ''' <summary>
    ''' Saves the editor row, then decides whether integrated salaries must be recalculated. The
    ''' conversions are inside the Try, so an empty or non-numeric field shows the error and nothing
    ''' is saved.
    ''' </summary>
    Private Sub Guardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Guardar.Click

        Dim anio As Integer
        Dim aguinaldo As Integer
        Dim vacaciones As Integer
        Dim prima As Double
        Dim p_extra As Double
        Dim p_extradia As Double
        Dim factor As Double
        Dim variable As Double
        Dim importe As Double

        Try

            ' CInt rounds rather than truncates, so "2.5" typed into a real-number field would not
            ' reach these integer fields, whose key filter only admits digits.
            anio = CInt(txtAnio.Text)
            aguinaldo = CInt(txtAguinaldo.Text)
            vacaciones = CInt(txtVacaciones.Text)
            prima = CDbl(txtPrimaVac.Text)
            p_extra = CDbl(txtExtra.Text)
            p_extradia = CDbl(txtExtraDia.Text)
            factor = CDbl(txtFactor.Text)
            variable = CDbl(txtVariable.Text)
            importe = CDbl(txtImporte.Text)

            'actualiza detalles
            CLS_CATALOGOS.ActualizaFactoresIntegracionDetallePorEmpresa(_clave, anio, aguinaldo, vacaciones, prima, p_extra, p_extradia, factor, _usuario, _claveEmpresa.Trim, variable, importe)
            MessageBox.Show("Detalles de Integracion Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' After Add the mirrors are empty while every field holds text, so saving a new row
            ' always sets the flag; after Edit, only a field whose text changed does.
            If _EspejoAguinaldo.Trim <> txtAguinaldo.Text.Trim Then
                _CalcularFactores = True
            End If
            If _EspejoVacaciones.Trim <> txtVacaciones.Text.Trim Then
                _CalcularFactores = True
            End If
            If _EspejoPrimaVac.Trim <> txtPrimaVac.Text.Trim Then
                _CalcularFactores = True
            End If
            If _EspejoExtra.Trim <> txtExtra.Text.Trim Then
                _CalcularFactores = True
            End If
            If _EspejoExtraDia.Trim <> txtExtraDia.Text.Trim Then
                _CalcularFactores = True
            End If
            If _EspejoVariable.Trim <> txtVariable.Text.Trim Then
                _CalcularFactores = True
            End If
            If _EspejoImporteAnual.Trim <> txtImporte.Text.Trim Then
                _CalcularFactores = True
            End If
            ' Clearing the mirrors means a second save without re-opening the row is treated like
            ' an add and flags recalculation again.
            _EspejoAnio = ""
            _EspejoAguinaldo = ""
            _EspejoVacaciones = ""
            _EspejoPrimaVac = ""
            _EspejoExtra = ""
            _EspejoExtraDia = ""
            _EspejoVariable = ""
            _EspejoImporteAnual = ""
            ' Sets the pending state: Calculate is enabled, Cancel is disabled and the warning
            ' label is shown, until btnCalcular_Click clears them.
            If _CalcularFactores = True Then
                MessageBox.Show("El factor de integracion cambio, debe realizar calculo de sueldos integrados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                btnCalcular.Enabled = True
                btnCancelar.Enabled = False
                Label10.Visible = True
            End If
            ' The editor panel stays open after saving; only the grid behind it is refreshed.
            GetDetallesIntegracion()

        Catch ex As Exception
            MessageBox.Show("Guardar_Click : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Opens the editor in add mode, with an editable year and every field set to "0", so the CDbl
    ''' and CInt calls in Guardar and CalculaIntegrado get parseable text.
    ''' </summary>
    Private Sub btnAgregar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgregar.Click

        Try

            _Operacion = ""
            Panel4.Visible = False
            Panel1.Visible = False
            Panel3.Visible = True
            Panel3.BringToFront()

            txtAnio.ReadOnly = False
            txtAnio.Text = "0"
            txtAguinaldo.Text = "0"
            txtVacaciones.Text = "0"
            txtPrimaVac.Text = "0"
            txtExtra.Text = "0"
            txtExtraDia.Text = "0"
            txtFactor.Text = "0"
            txtVariable.Text = "0"
            txtImporte.Text = "0"
            _EspejoAnio = ""
            _EspejoAguinaldo = ""
            _EspejoVacaciones = ""
            _EspejoPrimaVac = ""
            _EspejoExtra = ""
            _EspejoExtraDia = ""
            _EspejoVariable = ""
            _EspejoImporteAnual = ""

        Catch ex As Exception
            MessageBox.Show("btnAgregar_Click : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Also bound to the grid's double-click. It copies the current row into the editor, locks the
    ''' year so the row key cannot change, and records the mirror values that Guardar compares
    ''' against.
    ''' </summary>
    Private Sub Editar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Editar.Click, dgDatos.DoubleClick

        Dim dtVerificaClave As New DataTable
        Dim anio As Integer
        Dim sqlstring As String
        Dim factor As Double
        Dim importe As Double

        ' These grid reads have no Try, so a failed conversion of a cell raises out of the
        ' handler.
        anio = dgDatos.Item(dgDatos.CurrentRowIndex, 0)
        factor = dgDatos.Item(dgDatos.CurrentRowIndex, 8)

        sqlstring = "select cve329, num316 from dbENC77 where (cve340 = '" & _claveEmpresa.Trim & "') and (cve329 = '" & _clave.Trim & "') and (num316 = " & factor & ") group by cve329, num316"

        Try
            Panel4.Visible = False
            Panel1.Visible = False
            Panel3.Visible = True
            Panel3.BringToFront()

            ' Columns 4 and 5 may be null and become 0. Columns 6 to 8 are formatted directly.
            If IsDBNull(dgDatos.Item(dgDatos.CurrentRowIndex, 4)) Then
                importe = 0
            Else
                importe = dgDatos.Item(dgDatos.CurrentRowIndex, 4)
            End If

            txtAnio.ReadOnly = True
            txtAnio.Text = dgDatos.Item(dgDatos.CurrentRowIndex, 0)
            txtAguinaldo.Text = dgDatos.Item(dgDatos.CurrentRowIndex, 1)
            txtVacaciones.Text = dgDatos.Item(dgDatos.CurrentRowIndex, 2)
            txtPrimaVac.Text = dgDatos.Item(dgDatos.CurrentRowIndex, 3)
            If IsDBNull(dgDatos.Item(dgDatos.CurrentRowIndex, 4)) Then
                importe = 0
            Else
                importe = dgDatos.Item(dgDatos.CurrentRowIndex, 4)
            End If
            ' Format with "##0.00" keeps two decimals and at least one integer digit. For example
            ' 2.5 becomes "2.50" and 0 becomes "0.00".
            txtExtra.Text = Format(importe, "##0.00")
            If IsDBNull(dgDatos.Item(dgDatos.CurrentRowIndex, 5)) Then
                importe = 0
            Else
                importe = dgDatos.Item(dgDatos.CurrentRowIndex, 5)
            End If
            txtExtraDia.Text = Format(importe, "##0.00")
            txtVariable.Text = Format(dgDatos.Item(dgDatos.CurrentRowIndex, 6), "##0.00")
            txtImporte.Text = Format(dgDatos.Item(dgDatos.CurrentRowIndex, 7), "##0.00")
            txtFactor.Text = Format(dgDatos.Item(dgDatos.CurrentRowIndex, 8), "##0.0000")

            ' Captured after formatting, so the comparison in Guardar sees the same text the user
            ' started from.
            _EspejoAnio = txtAnio.Text.Trim
            _EspejoAguinaldo = txtAguinaldo.Text.Trim
            _EspejoVacaciones = txtVacaciones.Text.Trim
            _EspejoPrimaVac = txtPrimaVac.Text.Trim
            _EspejoExtra = txtExtra.Text.Trim
            _EspejoExtraDia = txtExtraDia.Text.Trim
            _EspejoVariable = txtVariable.Text.Trim
            _EspejoImporteAnual = txtImporte.Text.Trim
            ' Set last, so an error while filling the fields leaves the form in add mode and its
            ' duplicate-year check still active.
            _Operacion = "E"

        Catch ex As Exception
            MessageBox.Show("Editar_Click : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Deletes the current grid row, unless this key, for this company, has rows in dbENC77 whose
    ''' num316 equals the row's factor. No Try wraps this handler.
    ''' </summary>
    Private Sub btnEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click

        Dim dt_Detalles As New DataTable
        Dim Sqlcmdmov As SqlClient.SqlConnection
        Dim sqlcommov As SqlClient.SqlCommand
        Dim sqlstring As String
        Dim anio As Integer
        Dim factor As Double
        Dim adp_detalles As SqlClient.SqlDataAdapter

        ' The reference check uses the factor value from column 8, while the delete uses the year
        ' from column 0. Another year sharing the same factor therefore also blocks the delete.
        anio = dgDatos.Item(dgDatos.CurrentRowIndex, 0)
        factor = dgDatos.Item(dgDatos.CurrentRowIndex, 8)

        ' Parameterized query; grouping returns at most one row for each cve329 and num316 pair.
        sqlstring = "select cve329, num316 from dbENC77 where (cve340 = @empresa) and (cve329 = @clave) and (num316 = @factor) group by cve329, num316"

        'VerificaDetalle en empleados
        Sqlcmdmov = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
        Sqlcmdmov.Open()
        sqlcommov = New SqlClient.SqlCommand
        sqlcommov.Connection = Sqlcmdmov
        sqlcommov.CommandTimeout = 180
        sqlcommov.CommandType = CommandType.Text
        sqlcommov.CommandText = sqlstring
        sqlcommov.Parameters.AddWithValue("@empresa", _claveEmpresa.Trim)
        sqlcommov.Parameters.AddWithValue("@clave", _clave.Trim)
        sqlcommov.Parameters.AddWithValue("@factor", factor)
        adp_detalles = New SqlClient.SqlDataAdapter(sqlcommov)
        adp_detalles.Fill(dt_Detalles)
        ' The filtered result only holds rows with this cve329, so any row at all means the factor
        ' is in use.
        If dt_Detalles.Select("cve329 = '" & _clave.Trim & "'").Length > 0 Then

            MessageBox.Show("Detalle de integracion tiene referencia en empleados, no se puede borrar.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Else

            Sqlcmdmov.Close()
            sqlcommov.Dispose()
            dt_Detalles.Dispose()
            adp_detalles.Dispose()
            Sqlcmdmov.Dispose()

            ' Removes the dbDET4 rows joined to the dbENC4 headers of this company and key for the
            ' selected year. The headers in dbENC4 are kept.
            sqlstring = "delete d from dbENC4 t inner join dbDET4 d ON t.num_doc = d.num_doc where (t.clave_empresa = @empresa) and (t.cve6 = @clave) and (d.cve9 = @anio)"

            Sqlcmdmov = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Sqlcmdmov.Open()
            sqlcommov = New SqlClient.SqlCommand
            sqlcommov.Connection = Sqlcmdmov
            sqlcommov.CommandTimeout = 180
            sqlcommov.CommandType = CommandType.Text
            sqlcommov.CommandText = sqlstring
            sqlcommov.Parameters.AddWithValue("@empresa", _claveEmpresa.Trim)
            sqlcommov.Parameters.AddWithValue("@clave", _clave.Trim)
            sqlcommov.Parameters.AddWithValue("@anio", anio)
            adp_detalles = New SqlClient.SqlDataAdapter(sqlcommov)
            ' Fill executes the DELETE command. No result set comes back, so dt_Detalles stays
            ' empty.
            adp_detalles.Fill(dt_Detalles)
            Sqlcmdmov.Close()
            sqlcommov.Dispose()
            dt_Detalles.Dispose()
            adp_detalles.Dispose()
            Sqlcmdmov.Dispose()

            MessageBox.Show("Factor de Integracion borrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Clears the selection of the removed row before the grid is rebound to fresh data.
            dgDatos.UnSelect(dgDatos.CurrentRowIndex)
            GetDetallesIntegracion()

        End If
        ' Runs on both branches, so on the delete path the objects released inside the Else are
        ' released a second time.
        Sqlcmdmov.Close()
        sqlcommov.Dispose()
        dt_Detalles.Dispose()
        adp_detalles.Dispose()
        Sqlcmdmov.Dispose()

    End Sub
    ''' <summary>
    ''' txtExtra, txtExtraDia and txtImporte accept decimals. Year, aguinaldo, vacation, prima and
    ''' variable accept only digits.
    ''' </summary>
    Private Sub SetValidDataEntryEvents()
        AddHandler txtExtra.KeyPress, AddressOf ValidaNumerosReales
        AddHandler txtExtraDia.KeyPress, AddressOf ValidaNumerosReales
        AddHandler txtAnio.KeyPress, AddressOf ValidaNumerosEnteros
        AddHandler txtAguinaldo.KeyPress, AddressOf ValidaNumerosEnteros
        AddHandler txtVacaciones.KeyPress, AddressOf ValidaNumerosEnteros
        AddHandler txtPrimaVac.KeyPress, AddressOf ValidaNumerosEnteros
        AddHandler txtVariable.KeyPress, AddressOf ValidaNumerosEnteros
        AddHandler txtImporte.KeyPress, AddressOf ValidaNumerosReales
    End Sub
    ''' <summary>
    ''' Blocks any key that is not a digit, a control key, '.' or '-', and blocks a second '.'. The
    ''' '-' key is admitted at any position and more than once.
    ''' </summary>
    Private Sub ValidaNumerosReales(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim cTEXT As TextBox = CType(sender, TextBox)

        Try

            If Char.IsNumber(e.KeyChar) = False And Char.IsControl(e.KeyChar) = False Then
                If e.KeyChar <> "." And e.KeyChar <> "-" Then
                    e.Handled = True
                ElseIf e.KeyChar = "." And InStr(cTEXT.Text, ".") > 0 Then
                    e.Handled = True
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("ValidaNumerosReales : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Admits only digits and control keys such as Backspace, so these fields cannot hold a sign or
    ''' a decimal point.
    ''' </summary>
    Private Sub ValidaNumerosEnteros(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Try

            If Char.IsNumber(e.KeyChar) = False And Char.IsControl(e.KeyChar) = False Then
                e.Handled = True
            End If

        Catch ex As Exception
            MessageBox.Show("ValidaNumerosEnteros : " & ex.Message)
        End Try
    End Sub
    ' Set while a check shows its message: under Mono, closing the box raises LostFocus again; the field's Focus waits until Mono has moved the focus where the user went.
    Private lValidando As Boolean
    ''' <summary>
    ''' Runs when focus leaves any of the six factor inputs. In add mode it rejects a year that
    ''' already exists, then always recomputes the factor.
    ''' </summary>
    Private Sub txtAnio_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAnio.LostFocus, txtAguinaldo.LostFocus, txtPrimaVac.LostFocus, txtVacaciones.LostFocus, txtExtra.LostFocus, txtExtraDia.LostFocus
        If lValidando Then Exit Sub
        lValidando = True

        ' In edit mode the year is read-only, so the duplicate check is skipped.
        If _Operacion = "" Then

            Try

                Dim connexion As SqlClient.SqlConnection
                Dim comando As SqlClient.SqlCommand
                Dim _sqlCmd As String

                connexion = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                connexion.Open()
                comando = New SqlClient.SqlCommand
                comando.Connection = connexion
                comando.CommandType = CommandType.Text
                _sqlCmd = "select * from dbENC4 f inner join dbDET4 d ON f.NUM_DOC = d.NUM_DOC where (f.clave_empresa = @empresa) and (f.cve6 = @clave) and (d.cve9 = @anio)"
                comando.CommandText = _sqlCmd
                comando.Parameters.AddWithValue("@empresa", _claveEmpresa.Trim)
                comando.Parameters.AddWithValue("@clave", _clave.ToUpper.Trim)
                comando.Parameters.AddWithValue("@anio", txtAnio.Text.Trim)

                ' ExecuteScalar returns Nothing when no row matches, and CStr turns that into "",
                ' so only an existing row shows the message. The year is reset to "0".
                If Not CStr(comando.ExecuteScalar()) = "" Then
                    MessageBox.Show("Año ya Existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    txtAnio.Text = "0"
                    DevuelveFoco(txtAnio)
                End If

                connexion.Close()
                comando.Dispose()
                connexion.Dispose()

            Catch ex As Exception
                MessageBox.Show("txtAnio_LostFocus : " & ex.Message)
            End Try

        End If
        ' The flag is cleared through the message queue, not at once, so LostFocus events raised
        ' while the current messages are handled are still ignored.
        BeginInvoke(New MethodInvoker(Sub() lValidando = False))
        ' Runs for every handled field and in both modes, so the factor box follows the latest
        ' inputs before Guardar reads it.
        CalculaIntegrado()

    End Sub
    ''' <summary>
    ''' Computes the factor into txtFactor. The prima and extra fields are percentages and are
    ''' divided by 100. With integra "SI": sdi = (vacaciones * prima + aguinaldo) / 365 + 1. Without
    ''' it, sdi starts at 1. Both extras are added in either case.
    ''' </summary>
    Private Sub CalculaIntegrado()

        Dim aguinaldo As Integer
        Dim vacaciones As Integer
        Dim prima As Double
        Dim p_extra As Double
        Dim p_extradia As Double

        ' These conversions run before the Try, so a blank or unparseable field raises outside
        ' this method's handler.
        aguinaldo = CInt(txtAguinaldo.Text)
        vacaciones = CInt(txtVacaciones.Text)
        prima = CDbl(txtPrimaVac.Text)
        p_extra = CDbl(txtExtra.Text)
        p_extradia = CDbl(txtExtraDia.Text)

        prima = prima / 100
        p_extra = p_extra / 100
        p_extradia = p_extradia / 100

        Try
            Dim sdi As Double = 1
            ' For example, 12 vacation days, prima 25 (0.25) and 15 aguinaldo days give (3 + 15) /
            ' 365 + 1 = 1.049315.
            If _integra.Trim = "SI" Then
                sdi = ((vacaciones * prima) + aguinaldo) / 365 + 1
            End If

            ' With an extra of 2 (0.02), the factor 1.049315 becomes 1.069315 and is shown as
            ' "1.0693".
            sdi = sdi + (p_extra) + (p_extradia)
            txtFactor.Text = Format(sdi, "##0.0000")
        Catch ex As Exception
            MessageBox.Show("CalculaIntegrado : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Opens NC530014 modally with the key, company and user. The pending state is cleared only
    ''' when that dialog reports CalculoAplicado; otherwise the warning and the disabled Cancel
    ''' remain.
    ''' </summary>
    Private Sub btnCalcular_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalcular.Click

        Dim frm As New NC530014
        frm.clave = _clave.Trim
        frm.Descripcion = _Descripcion.Trim
        frm.usuario = _usuario
        frm.cveempresa = _claveEmpresa.Trim
        frm.txtDesEmpresa.Text = txtDesEmpresa.Text
        frm.ShowDialog()
        If frm.CalculoAplicado Then
            _CalcularFactores = False
            btnCalcular.Enabled = False
            btnCancelar.Enabled = True
            Label10.Visible = False
        End If
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Derives the daily variable from the annual amount: 3650 gives 10 and is shown as "10.00". A
    ''' blank field makes CDbl throw, and no Try wraps this handler.
    ''' </summary>
    Private Sub txtImporte_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImporte.LostFocus

        Dim importe As Double
        Dim variable As Double

        importe = CDbl(txtImporte.Text.Trim)
        variable = importe / 365

        txtVariable.Text = Format(variable, "##0.00")

    End Sub

    ''' <summary>
    ''' Asks the catalog layer to recalculate every factor of this key and company, logs the action,
    ''' reloads the grid, and enters the pending state when the result reports a difference.
    ''' </summary>
    Private Sub btnReCalculo_Click(sender As Object, e As EventArgs) Handles btnReCalculo.Click

        Try
            dtReCALCULO = CLS_CATALOGOS.ReCalculaFactoresIntegracion(_claveEmpresa.Trim, _clave.ToUpper.Trim, _integra.Trim)
            ' Reads the DIFERENCIA flag from the first result row. An empty result raises here and
            ' is reported by the Catch, so nothing is logged.
            Dim _Diferencia As String = dtReCALCULO.Rows(0).Item("DIFERENCIA")
            _descripcionBITA = "RECALCULO FACTORES DE INTEGRACION"
            _descripcionBITA &= ", Empresa: " & _claveEmpresa.Trim
            _descripcionBITA &= ", Factor: " & _clave.Trim
            _descripcionBITA &= ", Integra: " & _integra.Trim
            CreaBitacora()
            MessageBox.Show("ReCalculo Realizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            GetDetallesIntegracion()
            ' Only "S" means the factors changed. Any other value leaves the buttons as they were.
            If _Diferencia = "S" Then
                MessageBox.Show("El factor de integracion cambio, debe realizar calculo de sueldos integrados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                btnCalcular.Enabled = True
                btnCancelar.Enabled = False
                Label10.Visible = True
            End If
        Catch ex As Exception
            MessageBox.Show("btnReCalculo_Click : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Writes one user-log entry with _descripcionBITA, the date, the time, the login, the
    ''' executable and form name, and the machine name. Failures are only shown.
    ''' </summary>
    Private Sub CreaBitacora()

        Try

            Dim oParam As New CLS_PARAMETROS

            ' Mid is 1-based, so this keeps at most the first 2000 characters. A shorter text is
            ' unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            oParam.Bita_Fecha = Now.Date
            oParam.Bita_Hora = Format(System.DateTime.Now, "HH:mm:ss")
            oParam.Bita_Usuario = gUSUARIO.Login.Trim
            ' Records the executable's full path followed by this form's Name, so the entry shows
            ' which screen ran the recalculation.
            oParam.Bita_Ejecuta = Application.ExecutablePath + "   forma : " + Me.Name
            oParam.Bita_Descripcion = _descripcionBITA
            oParam.Bita_NombrePc = Environ("COMPUTERNAME")
            oParam.InsertBitacoraUsuarios()

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try

    End Sub

End Class
End Namespace
