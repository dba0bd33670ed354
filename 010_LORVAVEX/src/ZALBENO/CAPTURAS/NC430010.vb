' Windows Forms screen that lists contract due dates for a date range and duration in dgContratos,
' and earlier bulk records for the same range in dgHistoricos. The user picks a contract key,
' checked against dtCONTRATOS, and can then generate contracts in bulk, preview a report file,
' delete records for the range, or print a report. Rows can be edited in pnlCaptura first. nID
' carries the edited row from btnEditar to btnActualizar. The flags lCargado, lEditar and
' lContinua control when change and focus handlers act. Table styles must exist before the grids
' are bound.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports LORVAVEX.PROCNASA

Namespace ZALBENO.CAPTURAS
Public Class NC430010

    ''' <summary>
    ''' dtVENCIMIENTOS and dtHISTORICO back the two grids, dtCONTRATOS backs key lookup and F4 help,
    ''' and dtDOCUMENTOS supplies the document type labels; all are filled in SetCatalogosGenerales_
    ''' or the GetCatalogo methods.
    ''' </summary>
    Private dtVENCIMIENTOS, dtHISTORICO, dtTRABAJADORES, dtDOCUMENTOS, dtCONTRATOS As DataTable
    ''' <summary>
    ''' ID of the dgContratos row opened by btnEditar; btnActualizar sends it with the edited
    ''' values.
    ''' </summary>
    Private nID As Integer
    ''' <summary>
    ''' True only between btnEditar and LimpiaCampos_; the lblFechaFinal recalculation in
    ''' txts_TextChanged runs only while it is set.
    ''' </summary>
    Private lEditar As Boolean = False
    ''' <summary>
    ''' Stays False while Load assigns the pickers and txtDuracion, so those assignments do not
    ''' start reloads or date adjustments.
    ''' </summary>
    Private lCargado As Boolean = False
    ''' <summary>
    ''' Cleared while the F4 help runs, so the LostFocus raised when the help takes focus does not
    ''' validate a partly typed key.
    ''' </summary>
    Private lContinua As Boolean = True

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

#Region " Form Events"

    ''' <summary>
    ''' Order matters: parameters, default filters, grid styles, catalogs, then lCargado. Only after
    ''' that is the default key "02" validated through the LostFocus handler.
    ''' </summary>
    Private Sub NC430010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        gPARAMS02.LoadParametrosSistema()
        Me.dtpFechaInicial.Value = Date.Now
        Me.dtpFechaFinal.Value = Date.Now
        ' Read by GetCatalogoVencimientos through CInt as its duration argument.
        Me.txtDuracion.Text = "28"

        LimpiaCampos_()
        Me.dgContratos.Height = 232
        ' The edit panel stays hidden until btnEditar opens it.
        Me.pnlCaptura.Visible = False
        SetTableStyle_()
        SetTableStyleHistorico_()
        SetCatalogosGenerales_()
        lCargado = True
        GetCatalogoVencimientos()
        GetCatalogoHistorico()
        Me.txtDocumento.Text = "02"
        ' Calling the handler directly checks "02" against dtCONTRATOS and fills lblDocumento; if
        ' the key is absent, the message box shows and the field is cleared.
        Me.txtDocumento_LostFocus(sender, e)
    End Sub

    Private Sub NC430010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus like Tab, which also triggers LostFocus validation on txtDocumento.
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

#Region "DataGrid Events"

    ''' <summary>
    ''' Both grids share one handler that forces whole-row selection on the current row.
    ''' </summary>
    Private Sub dgs_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgContratos.CurrentCellChanged, dgHistoricos.CurrentCellChanged
        If sender Is Me.dgContratos Then
            CurrentCellChanged(Me.dgContratos)
        ElseIf sender Is Me.dgHistoricos Then
            CurrentCellChanged(Me.dgHistoricos)
        End If
    End Sub

#End Region

#Region "TextBox Events"

    Private Sub txtDocumento_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDocumento.KeyDown
        ' F4 opens the contract help with LostFocus validation paused, then turns validation back
        ' on.
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaContratos_()
            lContinua = True
        End If
    End Sub

    Private Sub txtDocumento_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDocumento.DoubleClick
        ' Double-click offers the same help as F4, with the same pause of validation.
        lContinua = False
        ayudaContratos_()
        lContinua = True
    End Sub

    Private Sub txtDocumento_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDocumento.LostFocus
        ' Empty text only clears the description; unknown keys are rejected, and the field is
        ' cleared and refocused.
        Try
            If lContinua Then
                sbpMensaje.Text = ""
                If Me.txtDocumento.Text.Trim <> String.Empty Then
                    ' Exact match on CLAVE_CONTRATO using the trimmed typed text.
                    Dim Row As DataRow() = dtCONTRATOS.Select("CLAVE_CONTRATO='" & Me.txtDocumento.Text.Trim & "'")
                    If Row.Length > 0 Then
                        ' Puts the stored key, trimmed, back into the box in place of the typed
                        ' text.
                        Me.txtDocumento.Text = Trim(Row(0)("CLAVE_CONTRATO"))
                        Me.lblDocumento.Text = Trim(Row(0)("descripcion"))
                    Else
                        MessageBox.Show("Clave de contrato no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Me.txtDocumento.Text = ""
                        Me.txtDocumento.Focus()
                    End If
                Else
                    Me.lblDocumento.Text = ""
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtDocumento_LostFocus : " + ex.Message)
        End Try
    End Sub

#End Region

#Region "DateTime Picker Events"

    ''' <summary>
    ''' Keeps start ≤ end by moving the other picker. Setting it raises this handler again for that
    ''' picker, whose check then passes, so both grids reload twice. Example: final at day 5, user
    ''' sets initial to day 12; final becomes day 12, reloads, then this call reloads again.
    ''' </summary>
    Private Sub dtps_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFechaInicial.ValueChanged, dtpFechaFinal.ValueChanged
        If lCargado Then
            If sender Is Me.dtpFechaInicial Then
                If Me.dtpFechaInicial.Value > Me.dtpFechaFinal.Value Then
                    Me.dtpFechaFinal.Value = Me.dtpFechaInicial.Value
                End If
            ElseIf sender Is Me.dtpFechaFinal Then
                If Me.dtpFechaFinal.Value < Me.dtpFechaInicial.Value Then
                    Me.dtpFechaInicial.Value = Me.dtpFechaFinal.Value
                End If
            End If

            GetCatalogoVencimientos()
            GetCatalogoHistorico()
        End If
    End Sub

#End Region

#Region "TextBox Events"

    Private Sub txts_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDuracion.TextChanged, txtEditarDuracion.TextChanged
        ' Ignored until Load finishes.
        If lCargado Then
            Dim nDuracion As Integer
            If sender Is Me.txtDuracion Then
                ' An empty or non-numeric duration becomes "1" so that CInt in
                ' GetCatalogoVencimientos never fails. Setting Text raises this event again, so
                ' that change triggers its own reload as well.
                If Not Integer.TryParse(Me.txtDuracion.Text.Trim, nDuracion) Then
                    Me.txtDuracion.Text = "1"
                End If
                GetCatalogoVencimientos()
            ElseIf sender Is Me.txtEditarDuracion Then
                ' Only in edit mode, so resetting the field in LimpiaCampos_ does not parse an
                ' empty lblFechaInicial.
                If lEditar Then
                    If Not Integer.TryParse(Me.txtEditarDuracion.Text.Trim, nDuracion) Then
                        Me.txtEditarDuracion.Text = "1"
                    End If
                    ' End date counts the start day, so the result is start + duration − 1 days.
                    ' Example: duration 28 starting on day 1 ends on day 28; duration 1 ends on
                    ' the start day itself.
                    Me.lblFechaFinal.Text = CDate(Me.lblFechaInicial.Text.Trim).AddDays(CInt(Me.txtEditarDuracion.Text.Trim) - 1)
                End If
            End If
        End If
    End Sub

    Private Sub txts_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDuracion.KeyPress, txtEditarDuracion.KeyPress
        ' Only digits and backspace pass; any other key is swallowed. Pasted text still reaches
        ' TextChanged, where TryParse guards it.
        Dim nKey As Short = NumerosCantidad(Asc(e.KeyChar), CType(sender, TextBox).Text)
        If nKey = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

#End Region

    Private Sub tcMasivos_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tcMasivos.SelectedIndexChanged
        ' Tab 0 shows the duration filter and tab 1 hides it; other indexes leave it as is.
        If tcMasivos.SelectedIndex = 0 Then
            Me.pnlDuracion.Visible = True
        ElseIf tcMasivos.SelectedIndex = 1 Then
            Me.pnlDuracion.Visible = False
        End If
    End Sub

    Private Sub btnEditar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        Try
            ' The duration and date filters and Salir are locked while editing so the grid is not
            ' reloaded under nID. LimpiaCampos_ unlocks them.
            Me.txtDuracion.Enabled = False
            Me.dtpFechaInicial.Enabled = False
            Me.dtpFechaFinal.Enabled = False
            Me.btnSalir.Enabled = False
            lEditar = True
            Dim nFecha, nFechaFinal As Date,
                nDuracion As Integer,
                cGenerar As String
            ' Columns are read by position in SetTableStyle_ order: 0 ID, 5 fecha_inicio, 6
            ' duracion, 7 fecha_final, 8 generar. Reordering the styles breaks these reads and the
            ' writes in btnActualizar.
            nID = Me.dgContratos.Item(Me.dgContratos.CurrentRowIndex, 0)
            nFecha = Me.dgContratos.Item(Me.dgContratos.CurrentRowIndex, 5)
            nDuracion = Me.dgContratos.Item(Me.dgContratos.CurrentRowIndex, 6)
            nFechaFinal = Me.dgContratos.Item(Me.dgContratos.CurrentRowIndex, 7)
            cGenerar = Me.dgContratos.Item(Me.dgContratos.CurrentRowIndex, 8)
            Me.pnlCaptura.Visible = True
            Me.pnlCaptura.BringToFront()
            ' Must come before the next line: setting txtEditarDuracion in edit mode recalculates
            ' lblFechaFinal from this label.
            Me.lblFechaInicial.Text = Format(nFecha, "dd/MM/yyyy")
            Me.txtEditarDuracion.Text = nDuracion
            ' Overwrites the recalculated end date with the stored one, so the panel shows the row
            ' as saved.
            Me.lblFechaFinal.Text = Format(nFechaFinal, "dd/MM/yyyy")
            ' "SI" selects index 0; any other value selects index 1.
            Me.cmbGenerar.SelectedIndex = IIf(cGenerar = "SI", 0, 1)
            Me.txtEditarDuracion.Focus()
        Catch ex As Exception
            MessageBox.Show("btnEditar_Click : " + ex.Message)
        End Try
    End Sub

    Private Sub btnContratos_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnContratos.Click
        Try
            ' Asks for confirmation, then keeps the form disabled while generating; Finally
            ' re-enables it on success, on No, or on error.
            If ValidaCampos_() Then
                If MessageBox.Show("¿Desea Generar los Contratos?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    Me.Enabled = False

                    ' Passes the chosen contract key and the document type key shown in
                    ' lblClaveTipoDoc.
                    CLS_CONTRATOS.InsertContratosMasivos(Me.txtDocumento.Text.Trim, Me.lblClaveTipoDoc.Text.Trim)
                    MessageBox.Show("Los Contratos se han generado con exito", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    '--- despliega datos.
                    Dim RD As ReportDocument
                    Dim aReport As String, ErrReport As String

                    ' Report file path for the chosen contract; Dir returns "" when the file is
                    ' missing, which skips the preview.
                    aReport = CLS_CONTRATOS.TomaArchivoDocumento(Me.txtDocumento.Text.Trim)

                    If Dir(aReport) <> "" Then
                        RD = New ReportDocument
                        ' Opens a temporary copy of the report file instead of the file itself.
                        RD.Load(aReport, OpenReportMethod.OpenReportByTempCopy)

                        Dim frm As New CR_VISOR
                        ' Logon is applied before the report becomes the viewer's source.
                        frm.ReporteLogon(RD)
                        frm.crvVisor.ReportSource = RD
                        frm.ShowDialog()
                        frm.Dispose()
                        RD.Close()
                        RD.Dispose()
                    Else
                        ErrReport = "No existe el documento seleccionado ... el documento no se imprimira"
                        MessageBox.Show(ErrReport, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If

                    ' Reloads both grids after generation.
                    GetCatalogoVencimientos()
                    GetCatalogoHistorico()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("btnContratos_Click : " + ex.Message)
        Finally
            Me.Enabled = True
        End Try
    End Sub

    Private Sub btnActualizar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnActualizar.Click
        Try
            Dim nDuracion As Integer,
                dFechaFinal As Date,
                cGenerar As String
            ' Text is converted implicitly to Integer and Date; a bad value throws before any
            ' save, and the panel stays open with the message.
            nDuracion = Me.txtEditarDuracion.Text.Trim
            dFechaFinal = Me.lblFechaFinal.Text.Trim
            cGenerar = Me.cmbGenerar.Text.Trim
            ' Saves the row identified by nID, then copies the same values into grid cells 6–8
            ' instead of reloading the grid.
            CLS_CONTRATOS.ActualizaDuracionVencimientos(nID, nDuracion, dFechaFinal, cGenerar)
            Me.dgContratos.Item(Me.dgContratos.CurrentRowIndex, 6) = nDuracion
            Me.dgContratos.Item(Me.dgContratos.CurrentRowIndex, 7) = Format(dFechaFinal, "dd/MM/yyyy")
            Me.dgContratos.Item(Me.dgContratos.CurrentRowIndex, 8) = cGenerar
            Me.pnlCaptura.SendToBack()
            Me.pnlCaptura.Visible = False
            Me.dgContratos.Focus()
            ' Ends edit mode and unlocks the filters and Salir.
            LimpiaCampos_()
            Me.btnContratos.Focus()
        Catch ex As Exception
            MessageBox.Show("btnActualizar_Click : " + ex.Message)
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Closes the panel without saving; the grid keeps its values.
        Me.pnlCaptura.SendToBack()
        Me.pnlCaptura.Visible = False
        Me.dgContratos.Focus()
        LimpiaCampos_()
        Me.btnContratos.Focus()
    End Sub

    Private Sub btnDesacumular_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDesacumular.Click
        Try
            If MessageBox.Show("¿Desea Desacumular los Contratos Masivos?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ' Passes the current range and the flag "H", then reloads both grids.
                CLS_CONTRATOS.DeleteMasivos(dtpFechaInicial.Value, dtpFechaFinal.Value, "H")
                MessageBox.Show("Los Contratos se han desacumulado con exito", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                GetCatalogoVencimientos()
                GetCatalogoHistorico()
            End If
        Catch ex As Exception
            MessageBox.Show("btnDesacumular_Click : " + ex.Message)
        End Try
    End Sub

    Private Sub btnReporte_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReporte.Click
        Try
            ' The form is disabled while the report viewer is open; Finally re-enables it.
            Me.Enabled = False
            Dim [FOR] As New RPT_CONTRATOS_MASIVOS
            Dim CR As New CR_VISOR
            CR.ReporteLogon([FOR])
            ' Report parameters: historical mode on, plus the picker range.
            [FOR].SetParameterValue("@historico", True)
            [FOR].SetParameterValue("@fecha_inicial", dtpFechaInicial.Value)
            [FOR].SetParameterValue("@fecha_final", dtpFechaFinal.Value)
            CR.crvVisor.ReportSource = [FOR]
            CR.ShowDialog()
            CR.Dispose()
            [FOR].Close()
            [FOR].Dispose()
        Catch ex As Exception
            MessageBox.Show("btnReporte_Click : " + ex.Message)
        Finally
            Me.Enabled = True
        End Try
    End Sub

    Private Sub btnSalir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Disposing the form closes it.
        Me.Dispose(True)
    End Sub

#End Region

#Region " Methods & Functions"

    Private Sub SetCatalogosGenerales_()
        ' Loads every catalog; this runs before lCargado is set.
        dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresActivos()

        dtCONTRATOS = CLS_CONTRATOS.GetCatalogoDeContratos()

        Dim I As Int32
        Select Case gPARAMS02.ClaveFormulario
            Case "PAL"
                ' For "PAL" the row at index 2 is removed four times; each removal shifts the next
                ' row down. Example: rows A,B,C,D,E,F,G become A,B,G. With fewer than six rows
                ' RemoveAt throws.
                For I = 0 To 3
                    dtCONTRATOS.Rows.RemoveAt(2)
                Next
            Case Else

        End Select

        dtDOCUMENTOS = CLS_CATALOGOS.GetCatalogoTipoDocumentos()
        ' The second document type row (index 1) is always used, so the catalog needs at least two
        ' rows.
        Me.lblClaveTipoDoc.Text = dtDOCUMENTOS.Rows(1).Item("CLAVE_TIPO").trim
        Me.lblTipoDoc.Text = dtDOCUMENTOS.Rows(1).Item("descripcion").trim()
        GetCatalogoVencimientos()
        GetCatalogoHistorico()
    End Sub

    ''' <summary>
    ''' Shared by Load, the filters and every action that changes data; CInt relies on txtDuracion
    ''' holding a number.
    ''' </summary>
    Public Sub GetCatalogoVencimientos()
        dtVENCIMIENTOS = CLS_CONTRATOS.GetVencimientosContratos(Me.dtpFechaInicial.Value, Me.dtpFechaFinal.Value, CInt(Me.txtDuracion.Text.Trim))
        ' With rows the grid is bound and the first row selected; without rows btnEditar and
        ' btnContratos are disabled, so no edit reads a missing row.
        If dtVENCIMIENTOS.DefaultView.Count > 0 Then
            Me.dgContratos.Enabled = True
            Me.dgContratos.DataSource = dtVENCIMIENTOS
            Me.btnEditar.Enabled = True
            Me.btnContratos.Enabled = True
            Me.dgContratos.Select(0)
        Else
            Me.btnEditar.Enabled = False
            Me.btnContratos.Enabled = False
            Me.dgContratos.Enabled = False
            Me.dgContratos.DataSource = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for history: btnDesacumular and btnReporte are enabled only when the range has
    ''' history rows.
    ''' </summary>
    Public Sub GetCatalogoHistorico()
        dtHISTORICO = CLS_CONTRATOS.GetHistoricoVencimientos(Me.dtpFechaInicial.Value, Me.dtpFechaFinal.Value)
        If dtHISTORICO.DefaultView.Count > 0 Then
            Me.dgHistoricos.Enabled = True
            Me.dgHistoricos.DataSource = dtHISTORICO
            Me.btnDesacumular.Enabled = True
            Me.btnReporte.Enabled = True
            Me.dgHistoricos.Select(0)
        Else
            Me.btnDesacumular.Enabled = False
            Me.btnReporte.Enabled = False
            Me.dgHistoricos.Enabled = False
            Me.dgHistoricos.DataSource = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Maps columns by name. ID has width 0, so it stays hidden but keeps index 0, which btnEditar
    ''' reads.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            With Me.tsContratos
                Dim nTextCol As New DataGridTextBoxColumn

                nTextCol.MappingName = "ID"
                nTextCol.HeaderText = "Id"
                nTextCol.Alignment = HorizontalAlignment.Left
                nTextCol.Width = 0
                nTextCol.NullText = ""
                .GridColumnStyles.Add(nTextCol)

                nTextCol = New DataGridTextBoxColumn
                nTextCol.MappingName = "CLAVE_TRABAJADOR"
                nTextCol.HeaderText = "Clave"
                nTextCol.Alignment = HorizontalAlignment.Center
                nTextCol.Width = 70
                nTextCol.NullText = ""
                .GridColumnStyles.Add(nTextCol)

                nTextCol = New DataGridTextBoxColumn
                nTextCol.MappingName = "nombre_completo"
                nTextCol.HeaderText = "Nombre"
                nTextCol.Alignment = HorizontalAlignment.Left
                nTextCol.Width = 243
                nTextCol.NullText = ""
                .GridColumnStyles.Add(nTextCol)

                nTextCol = New DataGridTextBoxColumn
                nTextCol.MappingName = "fecha_alta"
                nTextCol.HeaderText = "Alta/Reing."
                nTextCol.Alignment = HorizontalAlignment.Center
                nTextCol.Width = 70
                nTextCol.NullText = ""
                nTextCol.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(nTextCol)

                nTextCol = New DataGridTextBoxColumn
                nTextCol.MappingName = "fecha_vencimiento"
                nTextCol.HeaderText = "Vencimiento"
                nTextCol.Alignment = HorizontalAlignment.Center
                nTextCol.Width = 80
                nTextCol.NullText = ""
                nTextCol.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(nTextCol)

                nTextCol = New DataGridTextBoxColumn
                nTextCol.MappingName = "fecha_inicio"
                nTextCol.HeaderText = "F. Inicio"
                nTextCol.Alignment = HorizontalAlignment.Center
                nTextCol.Width = 70
                nTextCol.NullText = ""
                nTextCol.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(nTextCol)

                nTextCol = New DataGridTextBoxColumn
                nTextCol.MappingName = "duracion"
                nTextCol.HeaderText = "Duracion"
                nTextCol.Alignment = HorizontalAlignment.Center
                nTextCol.Width = 65
                nTextCol.NullText = ""
                .GridColumnStyles.Add(nTextCol)

                nTextCol = New DataGridTextBoxColumn
                nTextCol.MappingName = "fecha_final"
                nTextCol.HeaderText = "F. Final"
                nTextCol.Alignment = HorizontalAlignment.Center
                nTextCol.Width = 70
                nTextCol.NullText = ""
                nTextCol.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(nTextCol)

                nTextCol = New DataGridTextBoxColumn
                nTextCol.MappingName = "generar"
                nTextCol.HeaderText = "Generar"
                nTextCol.Alignment = HorizontalAlignment.Center
                nTextCol.Width = 55
                nTextCol.NullText = ""
                .GridColumnStyles.Add(nTextCol)

                ' Read-only grid: changes go only through the edit panel.
                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same layout as the contracts grid minus the generar column, with slightly wider columns.
    ''' </summary>
    Private Sub SetTableStyleHistorico_()
        Try
            With Me.tsHistorico
                Dim nTextCol As New DataGridTextBoxColumn

                nTextCol.MappingName = "ID"
                nTextCol.HeaderText = "Id"
                nTextCol.Alignment = HorizontalAlignment.Left
                nTextCol.Width = 0
                nTextCol.NullText = ""
                .GridColumnStyles.Add(nTextCol)

                nTextCol = New DataGridTextBoxColumn
                nTextCol.MappingName = "CLAVE_TRABAJADOR"
                nTextCol.HeaderText = "Clave"
                nTextCol.Alignment = HorizontalAlignment.Center
                nTextCol.Width = 70
                nTextCol.NullText = ""
                .GridColumnStyles.Add(nTextCol)

                nTextCol = New DataGridTextBoxColumn
                nTextCol.MappingName = "nombre_completo"
                nTextCol.HeaderText = "Nombre"
                nTextCol.Alignment = HorizontalAlignment.Left
                nTextCol.Width = 248
                nTextCol.NullText = ""
                .GridColumnStyles.Add(nTextCol)

                nTextCol = New DataGridTextBoxColumn
                nTextCol.MappingName = "fecha_alta"
                nTextCol.HeaderText = "Alta/Reing."
                nTextCol.Alignment = HorizontalAlignment.Center
                nTextCol.Width = 80
                nTextCol.NullText = ""
                nTextCol.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(nTextCol)

                nTextCol = New DataGridTextBoxColumn
                nTextCol.MappingName = "fecha_vencimiento"
                nTextCol.HeaderText = "Vencimiento"
                nTextCol.Alignment = HorizontalAlignment.Center
                nTextCol.Width = 90
                nTextCol.NullText = ""
                nTextCol.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(nTextCol)

                nTextCol = New DataGridTextBoxColumn
                nTextCol.MappingName = "fecha_inicio"
                nTextCol.HeaderText = "F. Inicio"
                nTextCol.Alignment = HorizontalAlignment.Center
                nTextCol.Width = 80
                nTextCol.NullText = ""
                nTextCol.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(nTextCol)

                nTextCol = New DataGridTextBoxColumn
                nTextCol.MappingName = "duracion"
                nTextCol.HeaderText = "Duracion"
                nTextCol.Alignment = HorizontalAlignment.Center
                nTextCol.Width = 75
                nTextCol.NullText = ""
                .GridColumnStyles.Add(nTextCol)

                nTextCol = New DataGridTextBoxColumn
                nTextCol.MappingName = "fecha_final"
                nTextCol.HeaderText = "F. Final"
                nTextCol.Alignment = HorizontalAlignment.Center
                nTextCol.Width = 80
                nTextCol.NullText = ""
                nTextCol.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(nTextCol)

                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyleHistorico_ : " + ex.Message)
        End Try
    End Sub

    Private Sub CurrentCellChanged(ByVal dg As DataGrid)
        ' Moves the current cell to column 0 of the same row and highlights the whole row.
        Dim DataGridCell As DataGridCell
        With DataGridCell
            .RowNumber = dg.CurrentRowIndex
            .ColumnNumber = 0
        End With
        dg.CurrentCell = DataGridCell
        dg.Select(DataGridCell.RowNumber)
    End Sub

    Private Sub ayudaContratos_()
        ' Passes the catalog, current text, title and column/header pairs; a returned row fills
        ' the key and description.
        Dim ROW As DataRow = ayudaF4x_(Me.dtCONTRATOS, Me.txtDocumento.Text.Trim, "Catálogo de Contratos", "descripcion", "Descripcion", "CLAVE_CONTRATO", "Clave", "", "", "", "")
        If Not ROW Is Nothing Then
            Me.txtDocumento.Text = Trim(ROW("CLAVE_CONTRATO"))
            ' DataRow lookup by name ignores case here, so "Descripcion" reads the "descripcion"
            ' column.
            Me.lblDocumento.Text = Trim(ROW("Descripcion"))
        End If
    End Sub

    Private Sub LimpiaCampos_()
        ' lEditar is cleared before txtEditarDuracion is set, so the TextChanged it raises skips
        ' the date recalculation on the emptied label.
        lEditar = False
        Me.lblFechaInicial.Text = ""
        Me.txtEditarDuracion.Text = "1"
        Me.lblFechaFinal.Text = ""
        Me.txtDuracion.Enabled = True
        Me.dtpFechaInicial.Enabled = True
        Me.dtpFechaFinal.Enabled = True
        Me.btnSalir.Enabled = True
    End Sub

    ''' <summary>
    ''' Returns the key code for backspace (8) and digits, and 0 for anything else. Example: '5'
    ''' returns 53 and 'a' returns 0; InStr gives 0 when the character is not found.
    ''' </summary>
    Public Function NumerosCantidad(ByVal Keyascii As Short, ByVal texto As String) As Short
        If Keyascii = 8 Then
            NumerosCantidad = Keyascii
        Else
            If InStr("1234567890", Chr(Keyascii)) = False Then
                NumerosCantidad = 0
            Else
                NumerosCantidad = Keyascii
            End If
        End If
    End Function

    Public Function ValidaCampos_() As Boolean
        ' Only rejects an empty box; unknown keys were already cleared by LostFocus.
        If Me.txtDocumento.Text = String.Empty Then
            MessageBox.Show("Debe capturar el Documento", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.txtDocumento.Focus()
            Return False
        End If
        Return True
    End Function

    Public Function CargaTrabajadores() As Integer
        'cargar trabajadores a cada contrato
        Dim cClaveTrabajador As String, nId As Integer

        ' "S" goes with the first row only and "N" with every later row.
        Dim cLimpiar As String = "S"

        ' Walks the rows bound to dgContratos and sends each worker key with its row ID; the
        ' return value is always 0.
        For Each row As DataRow In CType(dgContratos.DataSource, DataTable).Rows
            cClaveTrabajador = row("CLAVE_TRABAJADOR")
            nId = row("ID")
            CLS_CONTRATOS.CargaTrabajadoresContrato(cClaveTrabajador.Trim, nId, cLimpiar, "")
            cLimpiar = "N"
        Next

        Return 0
    End Function

#End Region

End Class
End Namespace
