' Windows Forms screen that looks up one worker by key within a chosen company, works out
' seniority and the vacation days owed as of a calculation date, lists the worker's vacation
' records in a grid with running balances, and lets the user add, delete and print them. Leaving
' the key box drives the load: LoadTrabajador_ computes seniority and saldoDias from the
' integration table, then GetVacacionesTrabajador_ binds the records and rewrites their saldo_dias
' column through the ActualizaSaldos functions, which read the fields LoadTrabajador_ has just
' set. Saving and deleting both write a log entry through CreaBitacora, call the worker object,
' reload the grid and can open NC400010 modally. Form fields carry this state between handlers, so
' a worker must be loaded before the capture panel, the factors button or the report buttons do
' anything meaningful.
Imports Procesos.VariablesComunesCOM
Imports DevExpress.XtraExport.Helpers
Imports System.Math

Namespace ESPIRIT.CAPTURAS
Public Class NC310010

#Region "DATOS LOCALES"
    ''' <summary>
    ''' Worker object reused for every lookup; LoadTrabajador_ overwrites its key and reloads its
    ''' data each time, and the save, delete and factors handlers read from whatever worker it last
    ''' held.
    ''' </summary>
    Private mTRABAJADOR As CLS_TRABAJADORc
    ''' <summary>
    ''' Result of the last key lookup in txtClaveTrabajador_LostFocus, limited to the logged-in user
    ''' and the selected company; ayudaTrabajador searches over it.
    ''' </summary>
    Private dtTRABAJADORES As DataTable
    Private dtSUCURSALES As DataTable
    Private dtDEPTOS As DataTable
    Private dtPUESTOS As DataTable
    Private dtCOMPANIAS As DataTable
    ''' <summary>
    ''' Integration rows for the current worker, loaded in LoadTrabajador_; both saldo calculations
    ''' read antiguedad and dias_vacaciones from it, and NC310020 receives it.
    ''' </summary>
    Private dtINTEGRACION As DataTable
    ''' <summary>
    ''' Records fetched with pago "T"; this is the same table the grid shows, so the saldo rewrites
    ''' and the delete handler work on the visible rows.
    ''' </summary>
    Private dtVACACIONES As DataTable
    ''' <summary>
    ''' Records fetched with pago "V"; only the last row's fecha_final is used, as the lower bound
    ''' for a new start date.
    ''' </summary>
    Private dtVACACIONES2 As DataTable
    Private dtINCAPACIDADES As DataTable
    ''' <summary>
    ''' Help catalog for the selected company, reloaded by FiltraPorEmpresa and used by the name
    ''' search dialogs.
    ''' </summary>
    Private dtTRABAYUDA As DataTable
    ''' <summary>
    ''' Set to False while a search dialog is open so the LostFocus raised on the key box does not
    ''' try to validate a half-typed key.
    ''' </summary>
    Private lContinua As Boolean = True
    ''' <summary>
    ''' Whole years of seniority (truncated), passed to InsertVacaciones and used as the year
    ''' cut-off when rewriting saldos.
    ''' </summary>
    Private sp_antiguedad As Double
    ''' <summary>
    ''' Seniority in years rounded to two decimals; differs from sp_antiguedad only when the current
    ''' year has a fraction left after rounding.
    ''' </summary>
    Private antiguedad_real As Double
    ''' <summary>
    ''' Days owed as computed by LoadTrabajador_, before days already taken are subtracted.
    ''' </summary>
    Private saldoDias As Integer
    Private vacaciones_gozadas As Integer = 0
    Private fecha_alta_ingreso As Date
    ''' <summary>
    ''' Days owed for the part-year, set only by CalculaSaldoVacacionesReal and read by
    ''' ActualizaSaldosNegativosReal.
    ''' </summary>
    Private proporcion_dias As Integer
    ''' <summary>
    ''' Company key taken from cmbEmpresa.SelectedValue; every catalog and worker query is filtered
    ''' by it.
    ''' </summary>
    Private FiltroEmpresa As String
    ''' <summary>
    ''' Stays False during Load so the company combo's change event does not reload catalogs while
    ''' SetCatalogosGenerales binds it; that method calls FiltraPorEmpresa itself once.
    ''' </summary>
    Private lContinua2 As Boolean = False
    ''' <summary>
    ''' Text built by the save and delete handlers just before each CreaBitacora call, which reads
    ''' it.
    ''' </summary>
    Private _descripcion As String
#End Region

#Region " Código generado por el Diseñador de Windows Forms "
    Public Sub New()
        MyBase.New()
        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()
        'Agregue cualquier inicialización después de la llamada a InitializeComponent()
    End Sub
#End Region

#Region " Código agregado "

    ''' <summary>
    ''' Order matters: SetCatalogosGenerales enables the buttons when companies exist, and the lines
    ''' after it disable the record buttons again until a worker is loaded. lContinua2 turns on last
    ''' so later company changes reload the catalogs.
    ''' </summary>
    Private Sub NC310010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LimpiaCampos_()
            SetCatalogosGenerales()
            mTRABAJADOR = New CLS_TRABAJADORc
            dtVACACIONES = New DataTable
            dtVACACIONES2 = New DataTable
            dtpFechaCalculo.Value = Date.Now.Date
            ' The grid is 240 high when the capture panel is hidden and 192 when it is shown, to
            ' make room for the panel.
            dgDatos.Height = 240
            pnlCaptura.Visible = False
            btnNuevo.Enabled = False
            btnFactores.Enabled = False
            btnAceptar.Enabled = False
            btnBorrar.Enabled = False
            Button1.Enabled = False
            Button2.Enabled = False
            cmbCancelaDias.SelectedIndex = 0
            cmbPagoDe.SelectedIndex = 0
            SetTableStyle_()
            lContinua2 = True
        Catch ex As Exception
            MessageBox.Show("NC310010_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub NC310010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves to the next control, like Tab.
        If e.KeyCode = Keys.Enter Then ProcessTabKey(True)
    End Sub

    ''' <summary>
    ''' Closes the capture panel and resets the screen to an empty lookup; the focus order below has
    ''' to run before LimpiaCampos_ unbinds the grid.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        pnlCaptura.SendToBack()
        pnlCaptura.Visible = False
        dgDatos.Height = 240
        dgDatos.Focus()
        ' The grid gives up the focus before LimpiaCampos_ unbinds it: Mono's grid throws when it loses the focus unbound.
        txtClaveTrabajador.Focus()
        LimpiaCampos_()
        dtpFechaCalculo.Value = Date.Now.Date
        btnFactores.Enabled = False
        btnNuevo.Enabled = False
        btnBorrar.Enabled = False
        btnAceptar.Enabled = False
        Button1.Enabled = False
        Button2.Enabled = False
    End Sub

    ''' <summary>
    ''' Validates the new range against sick leave, logs, inserts the record and reloads. NC400010
    ''' is declared outside the Try so the Finally block can dispose it; it stays Nothing when the
    ''' user declines to capture rest days.
    ''' </summary>
    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click
        Dim NC400010 As NC400010
        Try
            Dim oTrabajador As New CLS_TRABAJADOR
            Dim filtro_periodo As String
            Dim propuestaDescanso As String
            Dim SaldoD As Double
            Dim seFecha As String
            Dim seFecha2 As String
            Dim filtro As String
            seFecha = CDate(dtpFechaInicial.Value).ToShortDateString
            ' Last day of the range is start plus duration minus one: start 10/01 with duracion 5
            ' gives 14/01.
            seFecha2 = CDate(CDate(dtpFechaInicial.Value).AddDays(Val(txtDuracion.Text) - 1)).ToShortDateString
            oTrabajador.Clave = txtClaveTrabajador.Text.Trim
            ' Absences come from the worker object keyed by the text box, not by mTRABAJADOR, so a
            ' changed key box is what gets checked.
            dtINCAPACIDADES = oTrabajador.GetAusentismosReloj(FiltroEmpresa.Trim)
            ' Only sick leave (tipo 'I') blocks the save. The range runs from the start date to
            ' the final date shown in lblFechaFinal.
            filtro = "(fecha_ausentismo >= '" & seFecha & "') AND (fecha_ausentismo <='" & seFecha2 & "') AND (tipo_ausentismo = 'I')"
            If dtINCAPACIDADES.Select(filtro).Length > 0 Then
                MessageBox.Show("Vacaciones se empalma con Incapacidades en fechas del " & seFecha & " al " & seFecha2, "Presiona el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                dtpFechaInicial.Focus()
                Exit Sub
            End If
            ' With advance vacations the chosen period key is stored; otherwise an empty period is
            ' sent.
            If chkAnticipadas.Checked Then
                propuestaDescanso = "SI"
                filtro_periodo = cmbPeriodos.Text.Trim
            Else
                propuestaDescanso = "NO"
                filtro_periodo = ""
            End If

            _descripcion = "VACACIONES Operacion : Insertar"
            _descripcion += ", Trabajador: " & txtClaveTrabajador.Text.Trim
            _descripcion += ", FInicio : " & dtpFechaInicial.Value.ToString.Trim
            _descripcion += ", Duracion : " & Val(txtDuracion.Text)
            _descripcion += ", Anticipadas : " & propuestaDescanso.Trim
            _descripcion += ", Pago de : " & cmbPagoDe.Text.Trim
            ' The period part is only added to the log text when advance vacations are checked.
            _descripcion &= IIf(chkAnticipadas.Checked, ", Periodo : " & filtro_periodo.Trim, "")
            ' The log entry is written before the insert, and CreaBitacora handles its own errors,
            ' so a logging failure does not stop the insert below.
            CreaBitacora()
            ' Balance after this record: a shown saldo of 14 and duracion 5 store 9.
            SaldoD = CDbl(lblSaldoDias.Text.Trim) - Val(txtDuracion.Text)
            mTRABAJADOR.InsertVacaciones(dtpFechaInicial.Value, CInt(Val(txtDuracion.Text)), cmbD1.SelectedIndex, cmbD2.SelectedIndex, sp_antiguedad, FiltroEmpresa.Trim, propuestaDescanso, filtro_periodo.Trim, SaldoD, cmbCancelaDias.Text.Trim, cmbPagoDe.Text.Trim)
            If MessageBox.Show("Desea Capturar Descansos?", "Registro de Vacaciones Actualizado", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                NC400010 = New NC400010
                Me.Enabled = False
                NC400010.txtClaveTrabajador.Text = txtClaveTrabajador.Text.Trim
                NC400010.Button1.Enabled = False
                NC400010.fecha_vacaciones = dtpFechaInicial.Value
                ' Modal; this form stays disabled until the dialog closes, and the Finally block
                ' re-enables it on every path.
                NC400010.ShowDialog()
            End If
            pnlCaptura.SendToBack()
            pnlCaptura.Visible = False
            dgDatos.Height = 240
            dgDatos.Focus()
            ' Reload so the grid, the saldo label and the recalculated saldo_dias column include
            ' the new record.
            GetVacacionesTrabajador_()
        Catch ex As Exception
            MessageBox.Show("btnGuardar_Click : " & ex.Message)
        Finally
            Me.Enabled = True
            If Not NC400010 Is Nothing Then NC400010.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Opening the panel fires pnlCaptura_VisibleChanged, which presets the start date and
    ''' duration.
    ''' </summary>
    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        dgDatos.Height = 192
        pnlCaptura.Visible = True
        pnlCaptura.BringToFront()
        cmbD1.SelectedIndex = 0
        cmbD2.SelectedIndex = 0
        dtpFechaInicial.Focus()
    End Sub

    ''' <summary>
    ''' Deletes only the last row of dtVACACIONES. Grid cells are read by column position, which
    ''' follows the order set in SetTableStyle_: 0 is ID, 2 is fecha_inicial and 4 is duracion.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Dim NC400010 As NC400010
        Try
            Dim fecha_ As Date
            Dim id_ As Integer
            ' Moves the selection to the last row so the prompt and the cells read below refer to
            ' it.
            dgDatos.CurrentRowIndex = dtVACACIONES.Rows.Count - 1

            If MessageBox.Show("¿Desea borrar la ultima captura de Vacaciones?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

                _descripcion = "VACACIONES Operacion : Borrar"
                _descripcion += ", Trabajador: " & txtClaveTrabajador.Text.Trim
                _descripcion &= ", FInicio : " & dgDatos.Item(dgDatos.CurrentRowIndex, 2)
                _descripcion &= ", Duracion : " & dgDatos.Item(dgDatos.CurrentRowIndex, 4)
                CreaBitacora()

                id_ = dgDatos.Item(dgDatos.CurrentRowIndex, 0)
                ' The start date is kept before the delete because the reload rebinds the grid and
                ' the row is gone afterwards; NC400010 receives it.
                fecha_ = dgDatos.Item(dgDatos.CurrentRowIndex, 2)
                mTRABAJADOR.DeleteVacaciones(id_)
                GetVacacionesTrabajador_()
                If MessageBox.Show("Desea Borrar los Descansos correspondientes a este periodo?", "Registro de Vacaiones Actualizado", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    NC400010 = New NC400010
                    Me.Enabled = False
                    NC400010.txtClaveTrabajador.Text = txtClaveTrabajador.Text.Trim
                    NC400010.Button1.Enabled = False
                    NC400010.fecha_vacaciones = fecha_
                    NC400010.ShowDialog()
                End If
            End If

            txtClaveTrabajador.Focus()
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)
        Finally
            Me.Enabled = True
            If Not NC400010 Is Nothing Then NC400010.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Opens NC310020 modally with the integration table and a seniority value; with proportional
    ''' calculation the value passed is antiguedad_real + 1.
    ''' </summary>
    Private Sub btnFactores_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFactores.Click
        Dim NC310020 As NC310020
        Try
            NC310020 = New NC310020
            Me.Enabled = False
            NC310020.dtINTEGRACION_ = dtINTEGRACION
            With NC310020
                If (rbCalculoAnios.Checked = True) Then
                    .Antiguedad_ = antiguedad_real
                Else
                    .Antiguedad_ = antiguedad_real + 1
                End If
                .Clave_Empleado_ = txtClaveTrabajador.Text.Trim
                .Nombre_Empleado_ = mTRABAJADOR.Paterno.Trim & " " & mTRABAJADOR.Materno.Trim & " " & mTRABAJADOR.Nombre.Trim
            End With
            NC310020.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("btnFactores_Click : " & ex.Message)
        Finally
            Me.Enabled = True
            If Not NC310020 Is Nothing Then NC310020.Dispose()
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Disposing the form closes it; there is no separate Close call.
        Me.Dispose(True)
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        pnlCaptura.SendToBack()
        pnlCaptura.Visible = False
        dgDatos.Height = 240
        dgDatos.Focus()
    End Sub

    Private Sub txtClaveTrabajador_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.GotFocus
        sbpMensaje.Text = "<F4>Busqueda por Nombre"
    End Sub

    Private Sub txtClaveTrabajador_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveTrabajador.KeyDown
        If e.KeyCode = Keys.F4 Then
            ' The flag is restored right after the help dialog returns, so the next LostFocus on
            ' the key box performs the lookup with the chosen key.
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

    ''' <summary>
    ''' Main entry for loading a worker. The lookup uses the user login and company, so a key
    ''' outside that scope reports as not existing and the box is cleared.
    ''' </summary>
    Private Sub txtClaveTrabajador_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.LostFocus
        Try
            Dim Vigente As String
            Dim filtro As String
            Dim foundRows As DataRow()

            If lContinua = True Then
                If txtClaveTrabajador.Text.Trim <> String.Empty Then
                    'Filtra solo por usuarios que capturo
                    dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresActivosPorEmpresaVacaciones(gUSUARIO.Login, FiltroEmpresa.Trim, txtClaveTrabajador.Text.Trim)
                    sbpMensaje.Text = ""
                    filtro = "CLAVE_TRABAJADOR='" & txtClaveTrabajador.Text.Trim & "'"
                    foundRows = dtTRABAJADORES.Select(filtro)
                    If foundRows.Length > 0 Then
                        Vigente = Trim(foundRows(0).Item("vigente"))
                        mTRABAJADOR.Clave = txtClaveTrabajador.Text.Trim
                        ' Tag holds the key last loaded, so leaving the box again with the same
                        ' key only refreshes the status and buttons. Order matters:
                        ' LoadTrabajador_ fills lblCveNomina, which TomaPeriodos reads.
                        If txtClaveTrabajador.Text.Trim <> txtClaveTrabajador.Tag Then
                            LoadTrabajador_(txtClaveTrabajador.Text.Trim)
                            GetDescripcionesDatos_()
                            GetVacacionesTrabajador_()
                            TomaPeriodos()
                        End If
                        ' Only workers with vigente "SI" can get new records or view factors; for
                        ' others Aceptar stays enabled so the user can clear the screen.
                        If (Vigente = "SI") Then
                            picEmpActivo.Visible = True
                            picEmpBaja.Visible = False
                            btnFactores.Enabled = True
                            btnNuevo.Enabled = True
                            btnAceptar.Enabled = True
                        Else
                            picEmpActivo.Visible = False
                            picEmpBaja.Visible = True
                            btnFactores.Enabled = False
                            btnNuevo.Enabled = False
                            btnBorrar.Enabled = False
                            btnAceptar.Enabled = True
                            Button1.Enabled = False
                            Button2.Enabled = False
                        End If
                        ' Recorded after a successful load so the same key is not reloaded until
                        ' LimpiaCampos_ resets the Tag.
                        txtClaveTrabajador.Tag = txtClaveTrabajador.Text.Trim
                    Else
                        MessageBox.Show("Clave del Trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        txtClaveTrabajador.Text = ""
                        txtClaveTrabajador.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_LostFocus : " & ex.Message)
        End Try
    End Sub

    Private Sub dtpFechaInicial_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFechaInicial.ValueChanged
        ' Final date is start plus duration minus one days; a duration of 1 ends on the start
        ' date.
        lblFechaFinal.Text = DateAdd(DateInterval.Day, Val(txtDuracion.Text) - 1, dtpFechaInicial.Value).ToShortDateString
    End Sub

    ''' <summary>
    ''' Durations of zero, negative or non-numeric text become 1. The final date is only shown when
    ''' both cmbD1 and cmbD2 are at index 0; any other choice blanks it.
    ''' </summary>
    Private Sub txtDuracion_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDuracion.Validated
        If Val(txtDuracion.Text) <= 0 Then txtDuracion.Text = "1"
        If cmbD1.SelectedIndex = 0 And cmbD2.SelectedIndex = 0 Then
            lblFechaFinal.Text = DateAdd(DateInterval.Day, Val(txtDuracion.Text) - 1, dtpFechaInicial.Value).ToShortDateString
        Else
            lblFechaFinal.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Shared by both combos; when both are back at index 0 it reruns the duration check to
    ''' recompute the final date.
    ''' </summary>
    Private Sub cmbDs_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbD1.SelectedIndexChanged, cmbD2.SelectedIndexChanged
        If cmbD1.SelectedIndex = 0 And cmbD2.SelectedIndex = 0 Then
            txtDuracion_Validated(sender, e)
        Else
            lblFechaFinal.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' On showing the panel, the start date defaults to the day after the last record's fecha_final
    ''' (a record ending 14/01 gives 15/01), or to today when there are no records.
    ''' </summary>
    Private Sub pnlCaptura_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlCaptura.VisibleChanged
        If pnlCaptura.Visible = True Then
            If dtVACACIONES.Rows.Count = 0 Then
                dtpFechaInicial.Value = Date.Now
            Else
                dtpFechaInicial.Value = CDate(dtVACACIONES.Rows(dtVACACIONES.Rows.Count - 1).Item("fecha_final")).AddDays(1)
            End If
            txtDuracion.Text = "1"
            lblFechaFinal.Text = DateAdd(DateInterval.Day, Val(txtDuracion.Text) - 1, dtpFechaInicial.Value).ToShortDateString
        End If
    End Sub

    ''' <summary>
    ''' Whatever cell the user clicks, the current cell moves to column 0 and the whole row is
    ''' selected, so the delete and report handlers read column 0 of that row.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim dgCelda As DataGridCell
        dgCelda.RowNumber = dgDatos.CurrentRowIndex
        dgCelda.ColumnNumber = 0
        dgDatos.CurrentCell = dgCelda
        dgDatos.Select(dgCelda.RowNumber)
    End Sub

#End Region

#Region " Métodos locales "

    ''' <summary>
    ''' Companies are those allowed for the logged-in user. With none, the inputs stay disabled and
    ''' no company filter is set. Setting SelectedIndex = 0 needs at least one row, which the check
    ''' above ensures.
    ''' </summary>
    Private Sub SetCatalogosGenerales()
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.Enabled = True
            btnFactores.Enabled = True
            btnAceptar.Enabled = True
            btnNuevo.Enabled = True
            btnBorrar.Enabled = True
            txtClaveTrabajador.Enabled = True
            dtpFechaCalculo.Enabled = True
            rbCalculoAnios.Enabled = True
            rbCalculoProporcional.Enabled = True

            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            FiltraPorEmpresa()
        Else
            rbCalculoProporcional.Enabled = False
            rbCalculoAnios.Enabled = False
            dtpFechaCalculo.Enabled = False
            cmbEmpresa.Enabled = False
            btnFactores.Enabled = False
            btnAceptar.Enabled = False
            btnNuevo.Enabled = False
            btnBorrar.Enabled = False
            txtClaveTrabajador.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Loads the worker and computes seniority and days owed as of dtpFechaCalculo. Its errors are
    ''' shown and swallowed, leaving fields from the previous worker in place.
    ''' </summary>
    Private Sub LoadTrabajador_(ByVal ClaveTrabajador As String)
        Try
            mTRABAJADOR.Clave = ClaveTrabajador
            mTRABAJADOR.LoadKardexBasico()
            mTRABAJADOR.GetTrabajadorDatosNomina()
            Dim anios As Double
            With mTRABAJADOR
                lblNombre.Text = .Paterno.Trim & " " & .Materno.Trim & " " & .Nombre.Trim
                ' When FechaAlta is unset (Date.MinValue) the alta label shows FechaIngreso and
                ' the ingreso label is blank; otherwise alta shows FechaAlta and ingreso shows
                ' FechaIngreso.
                lblFechaAlta.Text = IIf(.FechaAlta = Date.MinValue, .FechaIngreso.ToShortDateString, .FechaAlta.ToShortDateString)
                lblFechaIngreso.Text = IIf(.FechaAlta = Date.MinValue, "", .FechaIngreso.ToShortDateString)
                lblClaveSucursal.Text = .ClaveSucursal.Trim
                lblClaveDepto.Text = .ClaveDepartamento.Trim
                lblClavePuesto.Text = .ClavePuesto.Trim
                lblCveNomina.Text = .ClaveTipoNomina.Trim
                lblDescNomina.Text = .DescTipoNomina.Trim
                fecha_alta_ingreso = IIf(.FechaIngreso.ToShortDateString <> Nothing, .FechaIngreso.ToShortDateString, .FechaAlta.ToShortDateString)
                ' Years are days divided by 365: 913 days gives 2.501, so antiguedad_real becomes
                ' 2.5 and sp_antiguedad 2; anything under one year counts as 1.
                anios = DateDiff(DateInterval.Day, .FechaIngreso.Date, dtpFechaCalculo.Value, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) / 365
                If anios < 1 Then anios = 1
                antiguedad_real = Math.Round(anios, 2)
                anios = CDbl(Decimal.Truncate(anios))
                sp_antiguedad = anios
                ' The integration table is fetched with the truncated years, before the saldo is
                ' computed from it.
                dtINTEGRACION = mTRABAJADOR.GetTrabajadorTiposIntegracionByHistorialPuesto(anios)
                ' Whole-years mode sums entitlements up to the truncated year. Proportional mode
                ' adds a share of the next year only when the rounded seniority has a fraction;
                ' 731 days rounds to 2.00 and takes the whole-years path.
                If rbCalculoAnios.Checked = True Then
                    saldoDias = Me.CalculaSaldoVacaciones(CInt(anios))
                    lblAntiguedad.Text = Format(anios, "##0.00")
                Else
                    If anios <> antiguedad_real Then
                        saldoDias = Me.CalculaSaldoVacacionesReal(antiguedad_real)
                    Else
                        saldoDias = Me.CalculaSaldoVacaciones(CInt(anios))
                    End If
                    lblAntiguedad.Text = Format(antiguedad_real, "##0.00")
                End If
                lblSaldoDias.Text = Format(saldoDias, "##0.00")
                picFoto.Image = .GetFotografia
            End With
        Catch ex As Exception
            MessageBox.Show("LoadTrabajador_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the branch, department and job names from the company catalogs; a key not found leaves
    ''' that label unchanged.
    ''' </summary>
    Private Sub GetDescripcionesDatos_()
        Try
            Dim foundRows As DataRow()
            foundRows = dtSUCURSALES.Select("CLAVE_SUCURSAL='" & mTRABAJADOR.ClaveSucursal.Trim & "'")
            If foundRows.Length > 0 Then lblDescSucursal.Text = foundRows(0).Item("nombre_sucursal")
            foundRows = dtDEPTOS.Select("CLAVE_DEPTO='" & mTRABAJADOR.ClaveDepartamento.Trim & "'")
            If foundRows.Length > 0 Then lblDescDepto.Text = foundRows(0).Item("nombre_depto")
            foundRows = dtPUESTOS.Select("CLAVE_PUESTO='" & mTRABAJADOR.ClavePuesto & "'")
            If foundRows.Length > 0 Then lblDescPuesto.Text = foundRows(0).Item("nombre_puesto")
        Catch ex As Exception
            MessageBox.Show("GetDescripcionesDatos_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Clearing the Tag makes the next LostFocus reload even if the same key is typed again.
    ''' </summary>
    Private Sub LimpiaCampos_()
        txtClaveTrabajador.Text = ""
        txtClaveTrabajador.Tag = ""
        lblNombre.Text = ""
        lblClaveSucursal.Text = ""
        lblDescSucursal.Text = ""
        lblClaveDepto.Text = ""
        lblDescDepto.Text = ""
        lblClavePuesto.Text = ""
        lblDescPuesto.Text = ""
        lblCveNomina.Text = ""
        lblDescNomina.Text = ""
        lblSaldoDias.Text = ""
        lblSaldoPrimas.Text = ""
        lblAntiguedad.Text = ""
        lblFechaAlta.Text = ""
        lblFechaIngreso.Text = ""
        picFoto.Image = Nothing
        dtINTEGRACION = Nothing
        dgDatos.Enabled = False
        dgDatos.DataSource = Nothing
        picEmpActivo.Visible = False
        picEmpBaja.Visible = False
    End Sub

    Private Sub ayudaTrabajador()
        Try
            Dim foundRow As DataRow
            ' Help dialog over the last lookup result; a returned row fills both the key and the
            ' name.
            foundRow = PROCNASA.Funciones.ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            If Not foundRow Is Nothing Then
                txtClaveTrabajador.Text = foundRow("CLAVE_TRABAJADOR")
                lblNombre.Text = foundRow("nombre_completo")
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajador : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the grid and balances for the current worker. Order matters: LoadTrabajador_ must
    ''' run before the ActualizaSaldos calls, which read lblSaldoDias, sp_antiguedad,
    ''' antiguedad_real and proporcion_dias as it leaves them.
    ''' </summary>
    Private Sub GetVacacionesTrabajador_()
        Try
            dtVACACIONES.Clear()
            dtVACACIONES2.Clear()
            Dim dt As DataTable
            dt = mTRABAJADOR.GetVacacionesByPagoDe("T")
            If dt.Rows.Count > 0 Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dt
                btnBorrar.Enabled = True
                ' The grid, dtVACACIONES and dt now point to the same table, so the rewrites below
                ' change the rows shown on screen.
                dtVACACIONES = dt
                dtVACACIONES.DefaultView.AllowNew = False
                dtVACACIONES2 = mTRABAJADOR.GetVacacionesByPagoDe("V")
                vacaciones_gozadas = Me.CalculaVacacionesGozadas
                If vacaciones_gozadas = 0 Then
                    LoadTrabajador_(txtClaveTrabajador.Text.Trim)
                Else
                    LoadTrabajador_(txtClaveTrabajador.Text.Trim)
                    ' The label shows days owed minus days taken: 14 owed and 5 taken shows 9.
                    ' ActualizaSaldosNegativos reads this adjusted value.
                    lblSaldoDias.Text = CInt(saldoDias - vacaciones_gozadas)
                End If
                If rbCalculoAnios.Checked = True Then
                    dt = Me.ActualizaSaldosNegativos(dt)
                Else
                    dt = Me.ActualizaSaldosNegativosReal(dt)
                End If
                dt = Me.ActualizaSaldosACeros(dt)
                btnBorrar.Enabled = True
                Button1.Enabled = True
                Button2.Enabled = True
            Else
                btnBorrar.Enabled = False
                Button1.Enabled = False
                Button2.Enabled = False
                ' With no records only the worker data and days owed are reloaded; no saldo
                ' rewriting is needed.
                LoadTrabajador_(txtClaveTrabajador.Text.Trim)
            End If
        Catch ex As Exception
            MessageBox.Show("GetVacacionesTrabajador_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sums dias_vacaciones for every integration row whose antiguedad is at most the given years,
    ''' with nulls counted as 0: rows 1:6, 2:8, 3:10 and seniority 2 give 14.
    ''' </summary>
    Private Function CalculaSaldoVacaciones(ByVal Antiguedad As Integer) As Integer
        Try
            Dim ItemRows As DataRow()
            Dim datarow As DataRow
            Dim Saldo As Integer = 0
            ItemRows = dtINTEGRACION.Select("antiguedad<=" & Antiguedad.ToString)
            If ItemRows.Length > 0 Then
                For Each datarow In ItemRows
                    Saldo += IIf(IsDBNull(datarow("dias_vacaciones")) = False, datarow("dias_vacaciones"), 0)
                Next
            End If
            Return Saldo
        Catch ex As Exception
            MessageBox.Show("CalculaSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rows up to the whole years count in full, and the next year counts by the fraction. With 2.5
    ''' years and rows 1:6, 2:8, 3:10, fraccion is 0.5, the cut-off becomes 3, the saldo is 6 + 8 +
    ''' 5 = 19 and proporcion_dias is 5.
    ''' </summary>
    Private Function CalculaSaldoVacacionesReal(ByVal Antiguedad As Double) As Integer
        Try
            Dim ItemRows As DataRow()
            Dim datarow As DataRow
            Dim fraccion_anios As Double
            Dim Saldo As Integer
            fraccion_anios = Math.Round(Antiguedad, 2) - Decimal.Truncate(Antiguedad)
            Antiguedad = Decimal.Truncate(Antiguedad) + 1
            Saldo = 0
            ItemRows = dtINTEGRACION.Select("antiguedad<=" & Antiguedad.ToString)
            If ItemRows.Length > 0 Then
                For Each datarow In ItemRows
                    If datarow("antiguedad") < Antiguedad Then
                        Saldo += datarow("dias_vacaciones")
                    Else
                        Saldo += IIf(IsDBNull(datarow("dias_vacaciones")) = False, datarow("dias_vacaciones"), 0) * fraccion_anios
                        proporcion_dias = IIf(IsDBNull(datarow("dias_vacaciones")) = False, datarow("dias_vacaciones"), 0) * fraccion_anios
                    End If
                Next
            End If
            Return Saldo
        Catch ex As Exception
            MessageBox.Show("CalculaSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Days taken are the durations of the records whose fecha_alta_ingreso column matches the
    ''' worker's ingreso date, so records tied to an earlier hire date are not counted.
    ''' </summary>
    Private Function CalculaVacacionesGozadas() As Integer
        Try
            Dim ItemRows As DataRow()
            Dim datarow As DataRow
            Dim gozadas As Integer
            Dim fecha_ As Date
            gozadas = 0
            fecha_ = IIf(mTRABAJADOR.FechaIngreso.ToShortDateString <> Nothing, mTRABAJADOR.FechaIngreso.ToShortDateString, mTRABAJADOR.FechaAlta)
            ItemRows = dtVACACIONES.Select("fecha_alta_ingreso ='" & fecha_ & "'")
            If ItemRows.Length > 0 Then
                For Each datarow In ItemRows
                    gozadas += IIf(IsDBNull(datarow("duracion")) = False, datarow("duracion"), 0)
                Next
            End If
            Return gozadas
        Catch ex As Exception
            MessageBox.Show("CalculaVacacionesGozadas : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Column order here fixes the cell positions read by the delete and report handlers; the ID
    ''' column has width 0 so it is hidden but still readable at position 0.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            With tsVacaciones
                Dim cm As DataGridTextBoxColumn
                cm = New DataGridTextBoxColumn
                cm.MappingName = "ID"
                cm.HeaderText = "Id"
                cm.Alignment = HorizontalAlignment.Left
                cm.Width = 0
                cm.NullText = ""
                .GridColumnStyles.Add(cm)

                cm = New DataGridTextBoxColumn
                cm.MappingName = "PERIODO"
                cm.HeaderText = "Año - Periodo"
                cm.Alignment = HorizontalAlignment.Center
                cm.Width = 105
                cm.NullText = ""
                .GridColumnStyles.Add(cm)

                cm = New DataGridTextBoxColumn
                cm.MappingName = "fecha_inicial"
                cm.HeaderText = "Inicio"
                cm.Alignment = HorizontalAlignment.Center
                cm.Width = 68
                cm.Format = "dd/MM/yyyy"
                cm.NullText = ""
                .GridColumnStyles.Add(cm)

                cm = New DataGridTextBoxColumn
                cm.MappingName = "dias_vacaciones"
                cm.HeaderText = "Prestacion"
                cm.Alignment = HorizontalAlignment.Center
                cm.Width = 80
                cm.NullText = ""
                .GridColumnStyles.Add(cm)

                cm = New DataGridTextBoxColumn
                cm.MappingName = "duracion"
                cm.HeaderText = "Duración"
                cm.Alignment = HorizontalAlignment.Center
                cm.Width = 64
                cm.NullText = ""
                .GridColumnStyles.Add(cm)

                cm = New DataGridTextBoxColumn
                cm.MappingName = "D1"
                cm.HeaderText = "D1"
                cm.Alignment = HorizontalAlignment.Center
                cm.Width = 25
                cm.NullText = ""
                .GridColumnStyles.Add(cm)

                cm = New DataGridTextBoxColumn
                cm.MappingName = "D2"
                cm.HeaderText = "D2"
                cm.Alignment = HorizontalAlignment.Center
                cm.Width = 25
                cm.NullText = ""
                .GridColumnStyles.Add(cm)


                cm = New DataGridTextBoxColumn
                cm.MappingName = "fecha_final"
                cm.HeaderText = "Termino"
                cm.Alignment = HorizontalAlignment.Center
                cm.Width = 68
                cm.Format = "dd/MM/yyyy"
                cm.NullText = ""
                .GridColumnStyles.Add(cm)

                cm = New DataGridTextBoxColumn
                cm.MappingName = "saldo_dias"
                cm.HeaderText = "Saldo"
                cm.Alignment = HorizontalAlignment.Center
                cm.Width = 43
                cm.NullText = ""
                .GridColumnStyles.Add(cm)

                cm = New DataGridTextBoxColumn
                cm.MappingName = "anticipadas"
                cm.HeaderText = "Anticipadas"
                cm.Alignment = HorizontalAlignment.Center
                cm.Width = 78
                cm.NullText = ""
                .GridColumnStyles.Add(cm)

                cm = New DataGridTextBoxColumn
                cm.MappingName = "aplicaEn"
                cm.HeaderText = "Periodo Aplica"
                cm.Alignment = HorizontalAlignment.Center
                cm.Width = 90
                .GridColumnStyles.Add(cm)

                cm = New DataGridTextBoxColumn
                cm.MappingName = "cancela_dias"
                cm.HeaderText = "Cancela"
                cm.Alignment = HorizontalAlignment.Center
                cm.Width = 50
                .GridColumnStyles.Add(cm)

                cm = New DataGridTextBoxColumn
                cm.MappingName = "PAGODE"
                cm.HeaderText = "Pago De"
                cm.Alignment = HorizontalAlignment.Center
                cm.Width = 80
                .GridColumnStyles.Add(cm)

                .ReadOnly = True
                .AllowSorting = False
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' A new start date must fall after the fecha_final of the last pago "V" record; an earlier
    ''' date is replaced by the day after it and the focus is kept on the picker.
    ''' </summary>
    Private Sub dtpFechaInicial_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFechaInicial.LostFocus
        If dtVACACIONES2.Rows.Count <> 0 Then
            If dtpFechaInicial.Value <= CDate(dtVACACIONES2.Rows(dtVACACIONES2.Rows.Count - 1).Item("fecha_final")) Then
                MessageBox.Show("La Fecha Inicial debe ser mayor que el Termino Vacaciones del ultimo Periodo", "Presione el botón para Continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                dtpFechaInicial.Value = CDate(dtVACACIONES2.Rows(dtVACACIONES2.Rows.Count - 1).Item("fecha_final")).AddDays(1)
                dtpFechaInicial.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Changing the calculation date recomputes seniority, days owed and the grid balances.
    ''' </summary>
    Private Sub dtpFechaCalculo_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFechaCalculo.ValueChanged
        If txtClaveTrabajador.Text <> String.Empty Then GetVacacionesTrabajador_()
    End Sub

    ''' <summary>
    ''' The calculation date cannot precede fecha_alta_ingreso; it is reset to the day after, which
    ''' fires ValueChanged and recomputes.
    ''' </summary>
    Private Sub dtpFechaCalculo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFechaCalculo.LostFocus
        If txtClaveTrabajador.Text <> String.Empty Then
            If dtpFechaCalculo.Value < fecha_alta_ingreso.Date Then
                MessageBox.Show("La Fecha Calculo no puede ser menor a la Fecha de Alta/Ingreso", "Presione el botón para Continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                dtpFechaCalculo.Value = fecha_alta_ingreso.AddDays(1)
                dtpFechaCalculo.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only when the shown balance is negative, records in years past the whole seniority get a
    ''' saldo of minus their duration: with sp_antiguedad 2, a year 3 record of 4 days shows -4.
    ''' </summary>
    Private Function ActualizaSaldosNegativos(ByVal dt As DataTable) As DataTable
        If CInt(lblSaldoDias.Text) < 0 Then
            Dim foundrow As DataRow()
            Dim datarow As DataRow
            foundrow = dt.Select("anio > " & sp_antiguedad)
            For Each datarow In foundrow
                datarow("saldo_dias") = datarow("duracion") * -1
            Next
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Proportional version of the negative rewrite; with no fraction (sp_antiguedad equal to
    ''' antiguedad_real) it defers to ActualizaSaldosNegativos.
    ''' </summary>
    Private Function ActualizaSaldosNegativosReal(ByVal dt As DataTable) As DataTable
        Dim foundrow As DataRow()
        Dim datarow As DataRow
        Dim total_dias_Asignados As Double
        total_dias_Asignados = 0
        If sp_antiguedad = antiguedad_real Then
            dt = Me.ActualizaSaldosNegativos(dt)
        Else
            If proporcion_dias = 0 Then
                ' With no proportional days, records of the part-year get a saldo of 0.
                foundrow = dt.Select("anio = " & (sp_antiguedad + 1))
                For Each datarow In foundrow
                    datarow("saldo_dias") = 0
                Next
            Else
                ' Records of the part-year draw down proporcion_dias in row order: with 5 days and
                ' durations 2 and 2, the saldos become 3 and 1.
                If dt.Rows(dt.Rows.Count - 1).Item("anio") > sp_antiguedad Then
                    foundrow = dt.Select("anio = " & (sp_antiguedad + 1))
                    For Each datarow In foundrow
                        datarow("saldo_dias") = proporcion_dias - total_dias_Asignados - datarow("duracion")
                        total_dias_Asignados += datarow("duracion")
                    Next
                End If
            End If
            ' Records past the part-year always owe their full duration as a negative saldo.
            foundrow = dt.Select("anio > " & (sp_antiguedad + 1))
            For Each datarow In foundrow
                datarow("saldo_dias") = datarow("duracion") * -1
            Next
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Zeroes saldo_dias from the first row until the first negative saldo, and never touches the
    ''' last row: saldos 5, 3, -2, -4 become 0, 0, -2, -4, and 5, 3, 1 become 0, 0, 1. Null counts
    ''' as 0 and is zeroed.
    ''' </summary>
    Private Function ActualizaSaldosACeros(ByVal dt As DataTable) As DataTable
        Dim pos As Integer
        For pos = 0 To dt.Rows.Count - 1
            If Double.Parse(IIf(IsDBNull(dt.Rows(pos).Item("saldo_dias")) = False, dt.Rows(pos).Item("saldo_dias"), 0)) < 0 OrElse dt.Rows.Count - 1 = pos Then
                Exit For
            Else
                dt.Rows(pos).Item("saldo_dias") = 0
            End If
        Next
        Return dt
    End Function

    ''' <summary>
    ''' Both radio buttons share this handler; switching the calculation mode recomputes everything
    ''' for the loaded worker.
    ''' </summary>
    Private Sub rbs_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbCalculoAnios.CheckedChanged, rbCalculoProporcional.CheckedChanged
        If txtClaveTrabajador.Text <> String.Empty Then GetVacacionesTrabajador_()
    End Sub

    Private Sub ayudaTrabajadoresByNombre2_()
        Try
            Dim foundRow As DataRow
            ' Help dialog searching by name, paternal and maternal surname; a returned row fills
            ' the key and the name.
            foundRow = PROCNASA.Funciones.ayudaF4x_(dtTRABAYUDA, "", "Catálogo de Trabajadores", "nombre", "Nombre", "paterno", "Paterno", "materno", "Materno", "", "")
            If Not foundRow Is Nothing Then
                txtClaveTrabajador.Text = Trim(foundRow("CLAVE_TRABAJADOR"))
                lblNombre.Text = Trim(foundRow("nombre_completo"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadorByNombre2_: " & ex.Message)
        End Try
    End Sub

    Private Sub ayudaTrabajadoresByNombre_()
        Try
            Dim foundRow As DataRow
            ' Only the key is filled; the name and other data come from the lookup the following
            ' LostFocus performs.
            foundRow = PROCNASA.Funciones.ayudaF4x_(dtTRABAYUDA, "", "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            If Not foundRow Is Nothing Then
                txtClaveTrabajador.Text = Trim(foundRow("CLAVE_TRABAJADOR"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the help list and the branch, department and job catalogs for the company now
    ''' selected in the combo.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        FiltroEmpresa = cmbEmpresa.SelectedValue
        dtTRABAYUDA = CLS_TRABAJADOR.GetTrabajadoresAyuda(gUSUARIO.Login, FiltroEmpresa.Trim)
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa.Trim)
        dtDEPTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa.Trim)
        dtPUESTOS = CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa.Trim)
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua2 Then FiltraPorEmpresa()
    End Sub

    Private Sub CreaBitacora()
        Try
            Dim NCLS_PARAMETROS As New CLS_PARAMETROS
            ' The log text is cut to its first 4000 characters before it is stored.
            _descripcion = Mid(_descripcion, 1, 4000)
            NCLS_PARAMETROS.Bita_Fecha = Now.Date
            NCLS_PARAMETROS.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            NCLS_PARAMETROS.Bita_Usuario = gUSUARIO.Login.Trim
            NCLS_PARAMETROS.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Name
            NCLS_PARAMETROS.Bita_Descripcion = _descripcion
            ' Errors are shown and swallowed here, so callers carry on whether or not the log
            ' entry was written.
            NCLS_PARAMETROS.Bita_NombrePc = Environ("COMPUTERNAME")
            NCLS_PARAMETROS.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Lists the open periods for the company and the payroll type in lblCveNomina. Whatever was
    ''' found, the combo is only enabled while advance vacations are checked.
    ''' </summary>
    Private Sub TomaPeriodos()
        Dim tbl_Periodos As DataTable
        tbl_Periodos = CLS_PERIODO.GetFrecuenciasPeriodosAbiertos(Me.FiltroEmpresa.Trim, Me.lblCveNomina.Text.Trim)
        If Not tbl_Periodos Is Nothing AndAlso tbl_Periodos.Rows.Count > 0 Then
            cmbPeriodos.Enabled = True
            cmbPeriodos.DataSource = tbl_Periodos
            cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
            cmbPeriodos.ValueMember = "CLAVE_PERIODO"
            cmbPeriodos.SelectedIndex = 0
        Else
            cmbPeriodos.Enabled = False
            cmbPeriodos.DataSource = Nothing
        End If
        cmbPeriodos.Enabled = chkAnticipadas.Checked
    End Sub

    Private Sub chkAnticipadas_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAnticipadas.CheckedChanged
        cmbPeriodos.Enabled = chkAnticipadas.Checked
    End Sub

    ''' <summary>
    ''' Prints the request report for the ID in column 0 of the selected row; logon runs before the
    ''' parameter is set, and the viewer and report are released after the modal viewer closes.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim v_id_vacacion As Integer
        Dim oRpt As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim visor As CR_VISOR
        v_id_vacacion = dgDatos.Item(dgDatos.CurrentRowIndex, 0)
        oRpt = New RPT_SOLICITUDVAC
        visor = New CR_VISOR
        visor.ReporteLogon(oRpt)
        oRpt.SetParameterValue("@idvac", v_id_vacacion)
        visor.crvVisor.ReportSource = oRpt
        visor.ShowDialog()
        visor.Dispose()
        oRpt.Close()
        oRpt.Dispose()
    End Sub

    ''' <summary>
    ''' Same flow as Button1_Click with the receipt report, keyed by the ID in column 0 of the
    ''' selected row.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim v_id_vacacion As Integer
        Dim oRpt As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim visor As CR_VISOR
        v_id_vacacion = dgDatos.Item(dgDatos.CurrentRowIndex, 0)
        oRpt = New RPT_RECIBOVAC
        visor = New CR_VISOR
        visor.ReporteLogon(oRpt)
        oRpt.SetParameterValue("@idvac", v_id_vacacion)
        visor.crvVisor.ReportSource = oRpt
        visor.ShowDialog()
        visor.Dispose()
        oRpt.Close()
        oRpt.Dispose()
    End Sub

#End Region

End Class
End Namespace
