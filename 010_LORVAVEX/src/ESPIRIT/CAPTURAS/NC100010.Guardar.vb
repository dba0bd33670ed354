' Captures one worker's record in a mode chosen by a letter: alta "A", reingreso "R", modificación
' "M" or consulta "C". ModoOperacion turns the letter into an operation name and a set of enable
' flags. Load builds the worker and catalog objects, fills the catalogs and, when a worker key is
' already set, loads that worker's kardex and clock data. btnGrabar_Click validates, runs the
' mode's checks, copies the screen into mTRABAJADOR through SetDatosTrabajador and calls Alta,
' Reingreso or Modificacion. lContinua turns the company and branch lookups on focus loss on and
' off, and lValidando keeps the key and branch checks from re-entering each other.
Imports System.Security.Cryptography
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OleDb
Imports System.ComponentModel

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC100010
    Inherits System.Windows.Forms.Form

#Region "Declaraciones"

    'validaciones si o si tiene que hacer un cambio de suc, pue o dep 

#End Region

#Region "Propiedades"
    ''' <summary>
    ''' The setter maps the letter to _operacion and six enable flags. "A" and "R" enable the same
    ''' groups, "M" also enables the ause group, "C" leaves only the nota group on, and no letter
    ''' enables the movs group. Matching is exact and case-sensitive, and an unknown letter turns
    ''' every flag off without touching _operacion.
    ''' </summary>
    Public Property ModoOperacion() As String
        Get
            Return _modo_operacion
        End Get
        Set(ByVal Value As String)
            _modo_operacion = Value
            Select Case _modo_operacion

                Case "A"
                    _operacion = "ALTA"

                    _activa_controles_nota = True
                    _activa_controles_movs = False
                    _activa_controles_ause = False
                    _activa_controles_info = True
                    _activa_controles_resg = True
                    _activa_controles_pens = True

                Case "R"
                    _operacion = "REINGRESO"

                    _activa_controles_nota = True
                    _activa_controles_movs = False
                    _activa_controles_ause = False
                    _activa_controles_info = True
                    _activa_controles_resg = True
                    _activa_controles_pens = True

                Case "M"
                    _operacion = "MODIFICACION"

                    _activa_controles_nota = True
                    _activa_controles_movs = False
                    _activa_controles_ause = True
                    _activa_controles_info = True
                    _activa_controles_resg = True
                    _activa_controles_pens = True

                Case "C"
                    _operacion = "CONSULTA"

                    _activa_controles_nota = True
                    _activa_controles_movs = False
                    _activa_controles_ause = False
                    _activa_controles_info = False
                    _activa_controles_resg = False
                    _activa_controles_pens = False

                Case Else
                    _activa_controles_nota = False
                    _activa_controles_movs = False
                    _activa_controles_ause = False
                    _activa_controles_info = False
                    _activa_controles_resg = False
                    _activa_controles_pens = False
            End Select


        End Set
    End Property
    ''' <summary>
    ''' Has no backing field; it reads and writes the title label directly.
    ''' </summary>
    Public Property Titulo() As String
        Get
            Return lblTitulo.Text
        End Get
        Set(ByVal Value As String)
            lblTitulo.Text = Value
        End Set
    End Property
    ''' <summary>
    ''' CompaniaLostFocus also overwrites the backing field, and the Closing handler passes its
    ''' trimmed value to ExitTrabajadorenLinea, so it should be set before the form is shown.
    ''' </summary>
    Public Property FiltroEmpresa() As String
        Get
            Return _FiltroEmpresa
        End Get
        Set(ByVal Value As String)
            _FiltroEmpresa = Value
        End Set
    End Property
#End Region

#Region "Eventos"
    ''' <summary>
    ''' lContinua stays False during setup so that focus moves made here do not fire the company and
    ''' branch lookups. It becomes True only on the last line, so if any step throws, the message is
    ''' shown and those lookups stay off.
    ''' </summary>
    Private Sub NC100010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim Ver = Global.LORVAVEX.My.Application.Info.Copyright.ToString.Trim
            Dim Version As String = "20.6.22.1533"
            sbpMensajes.Text = Version.Trim

            mTRABAJADOR = New CLS_TRABAJADOR
            mCATALOGOS = New CLS_CATALOGOS
            Label108.Visible = False
            lContinua = False
            _TipoNominaActual = ""
            _aplica_validacion = "S"
            _CveSupervisorAntes = ""
            ' Catalogs are loaded before the fields are reset, and FiltraPorEmpresa then uses
            ' whatever company filter the caller assigned before loading the form.
            SetCatalogosGenerales()
            InicializaCampos()
            FiltraPorEmpresa()

            ' A key is generated only for an alta and only when the catalog flag CLAVE_AUTOMATICA
            ' is on. And does not short-circuit, so the flag is read in every mode.
            If _modo_operacion.Trim = "A" And mCATALOGOS.CLAVE_AUTOMATICA Then
                ClaveNuevaAlta()
            End If

            ' The checkbox is shown only in reingreso mode and starts unchecked in all modes.
            chkResAnt.Visible = IIf(_modo_operacion.Trim = "R", True, False)
            chkResAnt.Checked = False
            cmbOmiteCalculo.SelectedIndex = 0

            ' The kardex, descriptions, auxiliary controls and clock data load only when a worker
            ' key was supplied; an alta with a blank key skips all four.
            If _CLAVE_TRABAJADOR.Trim <> String.Empty Then
                LoadKardexTrabajador(_CLAVE_TRABAJADOR)
                SetDescripcionesFromCatalgoos()
                SetControlesAuxiliares()

                LoadKardexTrabajadorRelojABC(_CLAVE_TRABAJADOR)
            End If

            ValidaBotonesHabiles()
            SetValidDataEntryEvents()
            ' The mode is applied after the data is loaded, so the enable flags act on filled
            ' controls.
            SetMode(_modo_operacion)

            ' Both "M" and "R" lock the company field. "R" then moves focus four stops along the
            ' tab order while lContinua is still False, so the lookups on the fields it passes do
            ' not run. After that it resets the salary and contract type and puts focus on the
            ' checkbox.
            Select Case _modo_operacion
                Case "M" : txtCompania.Enabled = False
                Case "R" : txtCompania.Enabled = False
                    ProcessTabKey(True)
                    ProcessTabKey(True)
                    ProcessTabKey(True)
                    ProcessTabKey(True)

                    ' If VariableEnBimestre returns False for today's date, the variable salary is
                    ' zeroed both in the object and in the field. Setting the Tag too keeps any
                    ' later comparison between the field's text and its Tag from seeing a change.
                    If Not VariableEnBimestre(System.DateTime.Now, mTRABAJADOR) Then
                        mTRABAJADOR.SueldoVariable = 0.0
                        txtSueldoVariable.Text = "0.00"
                        txtSueldoVariable.Tag = "0.00"
                    End If

                    ' The contract type is forced to the second item in the list.
                    cmbTipoContrato.SelectedIndex = 1

                    chkResAnt.Focus()
            End Select

            lContinua = True

        Catch ex As Exception
            MessageBox.Show("NC100010_Load : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Enter acts like Tab and moves to the next control. F1 is caught but does nothing.
    ''' </summary>
    Private Sub NC100010_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        ElseIf e.KeyCode = Keys.F1 Then
        End If
    End Sub
    ''' <summary>
    ''' Runs on every close, including the closes from btnGrabar_Click and btnCancelar_Click. On a
    ''' modify or consult save, ExitTrabajadorenLinea is therefore called twice: once in the save
    ''' and again here.
    ''' </summary>
    Private Sub NC100010_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ValidaRegistroGrabado()
        CLS_TRABAJADOR.ExitTrabajadorenLinea(FiltroEmpresa.Trim, _CLAVE_TRABAJADOR, gUSUARIO.Login.Trim, _operacion)
        lContinua = False
    End Sub
    ''' <summary>
    ''' Nothing is saved and the form stays open unless ValidaCampos passes. Every abort below uses
    ''' Exit Sub, so the form also stays open for correction.
    ''' </summary>
    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click

        Try
            ' The replace flags start False on every click. A "No" answer to a duplicate-date
            ' prompt then leaves its flag False, and the check after the prompt stops the save.
            _ReemSUC = False
            _ReemDEP = False
            _ReemPUE = False

            If ValidaCampos() Then
                If _modo_operacion.Trim = "A" Then

                    ' The key is checked again at save time, whatever the Validating check found
                    ' earlier. If the key exists, the alta stops before anything is written and
                    ' before the log entry.
                    If CLS_TRABAJADOR.ValidaExisteTrabajador(txtClaveTrabajador.Text.Trim) Then
                        MessageBox.Show("La clave de trabajador " & txtClaveTrabajador.Text.Trim & " ya existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    Else
                        ' The screen must be copied into mTRABAJADOR before Alta, because Alta
                        ' works on that object.
                        SetDatosTrabajador()
                        mTRABAJADOR.Alta()
                        ' The saved flag is set right after Alta and before the photo and clock
                        ' steps, so it stays set even if one of those later steps throws.
                        _RegistroGuardado = True

                        ' A photo is stored only when the Tag holds one. FormatPicture converts
                        ' it, and the result is written back to the Tag before being inserted.
                        If Not picFoto.Tag = Nothing Then
                            picFoto.Tag = FormatPicture(picFoto.Tag)
                            mTRABAJADOR.InsertFotografia(picFoto.Tag)
                        End If

                        ActualizaKardexTrabajadorRelojABC(txtClaveTrabajador.Text.Trim)

                        MessageBox.Show("Datos del Trabajador han sido actualizados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                        '*---Se llaman a los Reportes--*
                        Dim d As DialogResult = MessageBox.Show("Desea Generar su Contrato de Alta?", "Registro de Vacaiones Actualizado", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                        ' The contract screen opens modally for this worker and company, with its
                        ' key field and accept button disabled so the user cannot switch to
                        ' another worker.
                        If d = DialogResult.Yes Then
                            Dim Captura As New NC330012
                            Me.Enabled = False

                            Captura.ClaveTrabajador = txtClaveTrabajador.Text.Trim
                            Captura.Clave_Empresa = CStr(cmbEmpresa.SelectedValue)

                            Captura.txtClave.Enabled = False
                            Captura.btnAceptar.Enabled = False
                            Captura.ShowDialog()
                        End If

                    End If
                    CreaBitacora()
                ElseIf _modo_operacion.Trim = "R" Then
                    ' The concept "54" balance check runs against the ingreso date still held in
                    ' mTRABAJADOR, which is read before SetDatosTrabajador replaces it. If the
                    ' answer is not "SI", _ConservaSaldo keeps whatever value it already had.
                    If CLS_TRABAJADOR.ValidaSaldoActivoByConcepto_(CStr(cmbEmpresa.SelectedValue), txtClaveTrabajador.Text.Trim, "54", mTRABAJADOR.FechaIngreso) = "SI" Then
                        _ConservaSaldo = False
                        If MessageBox.Show("Existen Saldos de Fondo de Ahorro ACTIVOS, Desea Conservar ?", "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                            _ConservaSaldo = True
                        End If
                    End If


                    ' CDate throws on masked text that is not a valid date. The catch below then
                    ' reports the error and nothing is saved.
                    If Not ValidaFechaMovimientoReingreso(CDate(mskFechaIngreso.Text)) Then
                        mskFechaIngreso.SelectAll()
                        mskFechaIngreso.Focus()
                        Exit Sub
                    End If
                    If Not ValidaExisteMovimientoEnFecha(CDate(mskFechaIngreso.Text)) Then
                        mskFechaIngreso.SelectAll()
                        mskFechaIngreso.Focus()
                        Exit Sub
                    End If

                    'Valida ya exista Fecha de Modificacion en DBSDP_ para Suc Dep o Pues
                    If txtSucursal.Text.Trim <> txtSucursal.Tag.ToString.Trim Then
                        ' A change is found by comparing the text with the Tag, which holds the
                        ' loaded value; if the Tag is Nothing, ToString throws.
                        ' ValidaFechaHistorialSDP is called with "S", "D" or "P" and the
                        ' modification date, not the ingreso date. When it returns True, "Yes"
                        ' allows the entry to be replaced and "No" stops the save.
                        If CLS_TRABAJADOR.ValidaFechaHistorialSDP(txtCompania.Text.Trim, txtClaveTrabajador.Text.Trim, "S", mskFechaModificacion.Text) Then
                            If MessageBox.Show("La Fecha para Cambio de Sucursal esta Duplicada, Desea Reemplazarla ?", "", MessageBoxButtons.YesNo, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Yes Then
                                _ReemSUC = True
                            Else
                                MessageBox.Show("Debe Modificar la Fecha para Cambio de Sucursal", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                mskFechaModificacion.SelectAll()
                                mskFechaModificacion.Focus()
                            End If
                            If _ReemSUC = False Then
                                Exit Sub
                            End If
                        End If
                    End If

                    If txtDepto.Text.Trim <> txtDepto.Tag.ToString.Trim Then
                        If CLS_TRABAJADOR.ValidaFechaHistorialSDP(txtCompania.Text.Trim, txtClaveTrabajador.Text.Trim, "D", mskFechaModificacion.Text) Then
                            If MessageBox.Show("La Fecha para Cambio de Departamento esta Duplicada, Desea Reemplazarla ?", "", MessageBoxButtons.YesNo, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Yes Then
                                _ReemDEP = True
                            Else
                                MessageBox.Show("Debe Modificar la Fecha para Cambio de Departamento", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                mskFechaModificacion.SelectAll()
                                mskFechaModificacion.Focus()
                            End If
                            If _ReemDEP = False Then
                                Exit Sub
                            End If
                        End If
                    End If

                    ' The position check follows the same steps as the branch and department
                    ' checks. Each of the three can stop the save on its own, and any flags
                    ' already set are kept only for this click.
                    If txtPuesto.Text.Trim <> txtPuesto.Tag.ToString.Trim Then
                        If CLS_TRABAJADOR.ValidaFechaHistorialSDP(txtCompania.Text.Trim, txtClaveTrabajador.Text.Trim, "P", mskFechaModificacion.Text) Then
                            If MessageBox.Show("La Fecha para Cambio de Puesto esta Duplicada, Desea Reemplazarla ?", "", MessageBoxButtons.YesNo, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Yes Then
                                _ReemPUE = True
                            Else
                                MessageBox.Show("Debe Modificar la Fecha para Cambio de Puesto", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                mskFechaModificacion.SelectAll()
                                mskFechaModificacion.Focus()
                            End If

                            If _ReemPUE = False Then
                                Exit Sub
                            End If
                        End If
                    End If

                    ' The reingreso is written only after every date check above has passed.
                    SetDatosTrabajador()
                    mTRABAJADOR.Reingreso()

                    ' _tpago_actual holds the pay type shown at load. A different selection only
                    ' triggers a recalculation warning; it does not mark the worker for
                    ' recalculation.
                    If _tpago_actual.Trim <> cmbTipoPago.Text.Trim Then
                        MessageBox.Show("Se Realizo cambio en Forma de Pago debera realizar Re-Calculo.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If

                    If Not picFoto.Tag = Nothing Then
                        picFoto.Tag = FormatPicture(picFoto.Tag)
                        mTRABAJADOR.InsertFotografia(picFoto.Tag)
                    End If

                    ' Here the clock data and log entry are written after the save, the same order
                    ' as in alta.
                    ActualizaKardexTrabajadorRelojABC(txtClaveTrabajador.Text.Trim)
                    CreaBitacora()

                    MessageBox.Show("Reingreso de Trabajador ha sido actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ElseIf _modo_operacion.Trim = "M" Or _modo_operacion.Trim = "C" Then

                    ' Consulta shares this save path with modificación. A salary counts as changed
                    ' when the trimmed text of either field differs from its Tag. The three checks
                    ' then run in order (minimum wage, date, existing movement), and each failure
                    ' clears the flag and stops the save.
                    _CamioSueldo = False 'Asume que no cambio de sueldo

                    'Si cambio de sueldo, verificar si es mayor que sueldo minimo
                    If (txtSueldoDiario.Text.Trim <> txtSueldoDiario.Tag) Or (txtSueldoIntegrado.Text.Trim <> txtSueldoIntegrado.Tag) Then
                        _CamioSueldo = True
                        If Not ValidaSueldoMinimo(mskFechaModificacion.Text) Then
                            txtSueldoDiario.SelectAll()
                            txtSueldoDiario.Focus()
                            _CamioSueldo = False
                            Exit Sub
                        End If
                        If Not ValidaFechaMovimientoModificacion(mskFechaModificacion.Text) Then
                            mskFechaModificacion.SelectAll()
                            mskFechaModificacion.Focus()
                            _CamioSueldo = False
                            Exit Sub
                        End If
                        If Not ValidaExisteMovimientoEnFecha(mskFechaModificacion.Text) Then
                            mskFechaModificacion.SelectAll()
                            mskFechaModificacion.Focus()
                            _CamioSueldo = False
                            Exit Sub
                        End If
                    End If

                    'Valida ya exista Fecha de Modificacion en DBSDP_ para Suc Dep o Pues
                    If txtSucursal.Text.Trim <> txtSucursal.Tag.ToString.Trim Then
                        If CLS_TRABAJADOR.ValidaFechaHistorialSDP(txtCompania.Text.Trim, txtClaveTrabajador.Text.Trim, "S", mskFechaModificacion.Text) Then
                            If MessageBox.Show("La Fecha para Cambio de Sucursal esta Duplicada, Desea Reemplazarla ?", "", MessageBoxButtons.YesNo, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Yes Then
                                _ReemSUC = True
                            Else
                                MessageBox.Show("Debe Modificar la Fecha para Cambio de Sucursal", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                mskFechaModificacion.SelectAll()
                                mskFechaModificacion.Focus()
                            End If
                            If _ReemSUC = False Then
                                Exit Sub
                            End If
                        End If
                    End If

                    If txtDepto.Text.Trim <> txtDepto.Tag.ToString.Trim Then
                        If CLS_TRABAJADOR.ValidaFechaHistorialSDP(txtCompania.Text.Trim, txtClaveTrabajador.Text.Trim, "D", mskFechaModificacion.Text) Then
                            If MessageBox.Show("La Fecha para Cambio de Departamento esta Duplicada, Desea Reemplazarla ?", "", MessageBoxButtons.YesNo, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Yes Then
                                _ReemDEP = True
                            Else
                                MessageBox.Show("Debe Modificar la Fecha para Cambio de Departamento", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                mskFechaModificacion.SelectAll()
                                mskFechaModificacion.Focus()
                            End If
                            If _ReemDEP = False Then
                                Exit Sub
                            End If
                        End If
                    End If

                    If txtPuesto.Text.Trim <> txtPuesto.Tag.ToString.Trim Then
                        If CLS_TRABAJADOR.ValidaFechaHistorialSDP(txtCompania.Text.Trim, txtClaveTrabajador.Text.Trim, "P", mskFechaModificacion.Text) Then
                            If MessageBox.Show("La Fecha para Cambio de Puesto esta Duplicada, Desea Reemplazarla ?", "", MessageBoxButtons.YesNo, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Yes Then
                                _ReemPUE = True
                            Else
                                MessageBox.Show("Debe Modificar la Fecha para Cambio de Puesto", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                mskFechaModificacion.SelectAll()
                                mskFechaModificacion.Focus()
                            End If

                            If _ReemPUE = False Then
                                Exit Sub
                            End If
                        End If
                    End If

                    ' In this branch the log entry is written before the screen is copied and
                    ' saved, while alta and reingreso write it afterwards.
                    CreaBitacora()
                    SetDatosTrabajador()
                    mTRABAJADOR.Modificacion()
                    ActualizaKardexTrabajadorRelojABC(txtClaveTrabajador.Text.Trim)


                    If _tpago_actual.Trim <> cmbTipoPago.Text.Trim Then
                        MessageBox.Show("Se Realizo cambio en Forma de Pago debera realizar Re-Calculo.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If

                    ' The worker is marked for recalculation only when a salary changed and all
                    ' three salary checks passed.
                    If _CamioSueldo Then
                        Call CLS_GENERAL.MarcaTrabajadorCalculo(txtClaveTrabajador.Text.Trim, txtCompania.Text.Trim)
                    End If

                    If Not picFoto.Tag = Nothing Then
                        picFoto.Tag = FormatPicture(picFoto.Tag)
                        mTRABAJADOR.InsertFotografia(picFoto.Tag)
                    End If
                    ' On a branch change, AplicaAfiliatorioCRP receives the old branch from the
                    ' Tag and the new one from the text. A True result adds a second log entry
                    ' through CreaBitacora2.
                    If txtSucursal.Text.Trim <> txtSucursal.Tag.ToString.Trim Then
                        If mTRABAJADOR.AplicaAfiliatorioCRP(txtCompania.Text.Trim, txtClaveTrabajador.Text.Trim, txtSucursal.Tag.ToString.Trim, txtSucursal.Text.Trim, mskFechaModificacion.Text) Then
                            CreaBitacora2()
                        End If

                    End If

                    CLS_TRABAJADOR.ExitTrabajadorenLinea(FiltroEmpresa.Trim, _CLAVE_TRABAJADOR, gUSUARIO.Login, _operacion)

                    MessageBox.Show("Datos de Trabajador han sido actualizados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

                ' Closes the form after any branch that reached its end, including a mode letter
                ' that matched no branch. Under Mono a close that a field's check cancels would leave the screen behind disabled.
                DialogResult = DialogResult.OK
                ' Close raises the Closing handler, which calls ValidaRegistroGrabado and
                ' ExitTrabajadorenLinea.
                Close()
                ' A form opened modally is not disposed here, so its caller can still read
                ' DialogResult.
                If Not Modal Then Dispose(True)

            End If
        Catch ex As Exception
            ' An exception stops the rest of the save, but steps already done are not undone; for
            ' example, an alta already written stays written if storing the photo then throws.
            MessageBox.Show("btnGrabar_Click : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Close raises Closing, so ValidaRegistroGrabado runs once here and once again in that
    ''' handler. lContinua is cleared first so that focus leaving a field during the close does not
    ''' start a lookup.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ValidaRegistroGrabado()
        lContinua = False
        DialogResult = DialogResult.Cancel
        Close()
        If Not Modal Then Dispose(True)
    End Sub
    ''' <summary>
    ''' lValidando is shared with the branch check. While either check is showing its message, a new
    ''' validation of the key is cancelled, which keeps focus in place. The flag is cleared through
    ''' BeginInvoke, after the focus messages already queued have been handled.
    ''' </summary>
    Private Sub txtClaveTrabajador_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtClaveTrabajador.Validating
        If lValidando Then e.Cancel = True : Exit Sub
        lValidando = True
        Try
            ' Only an alta checks the key. A blank key shows a warning and asks for focus without
            ' cancelling, while a key that already exists cancels the validation.
            If _modo_operacion = "A" Then
                'Verifica que no existe trabajador
                If txtClaveTrabajador.Text.Trim = String.Empty Or txtClaveTrabajador.Text.Trim = "" Then
                    MessageBox.Show("Indique Clave de Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtClaveTrabajador.Focus()
                Else
                    If CLS_TRABAJADOR.ExisteTrabajador(txtClaveTrabajador.Text.Trim) Then
                        MessageBox.Show("Clave de Trabajador ya Registrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        e.Cancel = True
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClaveTrabajador_Validating : " & ex.Message)
        End Try
        BeginInvoke(New MethodInvoker(Sub() lValidando = False))
    End Sub

    Private Sub txtCompania_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCompania.GotFocus
    End Sub
    ''' <summary>
    ''' lContinua is cleared while the help dialog is open, so the focus loss it causes does not
    ''' check a half-entered key.
    ''' </summary>
    Private Sub txtCompania_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCompania.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaCompania()
            lContinua = True
        End If
    End Sub
    ''' <summary>
    ''' A double-click opens the same help as F4, with the same guard.
    ''' </summary>
    Private Sub txtCompania_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCompania.DoubleClick
        lContinua = False
        ayudaCompania()
        lContinua = True
    End Sub
    ''' <summary>
    ''' Runs the lookup only while lContinua is set, so it is skipped during Load, during help
    ''' dialogs and on cancel.
    ''' </summary>
    Private Sub txtCompania_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCompania.LostFocus
        If lContinua Then CompaniaLostFocus()
    End Sub
    ''' <summary>
    ''' Single quotes are doubled for the DataTable.Select filter; for example, A'B becomes
    ''' CLAVE_COMPANIA='A''B'. A match restores the stored key, shows its name, makes it the company
    ''' filter and filters again. A miss clears both fields and asks for focus, and blank text is
    ''' ignored.
    ''' </summary>
    Private Sub CompaniaLostFocus()

        Try
            If txtCompania.Text.Trim <> String.Empty Then
                Dim rows() As DataRow = dtCOMPANIAS.Select("CLAVE_COMPANIA='" & txtCompania.Text.Trim.Replace("'", "''") & "'")
                If rows.Length > 0 Then
                    txtCompania.Text = Trim(rows(0)("CLAVE_COMPANIA"))
                    lblCompania.Text = Trim(rows(0)("nombre_compania"))
                    _FiltroEmpresa = txtCompania.Text.Trim
                    FiltraPorEmpresa()
                Else
                    MessageBox.Show("Clave de compañia no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtCompania.Text = ""
                    lblCompania.Text = ""
                    txtCompania.Focus()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("CompaniaLostFocus : " & ex.Message)
        End Try

    End Sub
    Private Sub txtSucursal_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSucursal.GotFocus
    End Sub
    ''' <summary>
    ''' F4 opens the branch help, with lContinua cleared just as for the company field.
    ''' </summary>
    Private Sub txtSucursal_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSucursal.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaSucursal()
            lContinua = True
        End If
    End Sub
    Private Sub txtSucursal_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSucursal.DoubleClick
        lContinua = False
        ayudaSucursal()
        lContinua = True
    End Sub
    ' Set while a check shows its message: under Mono, the box takes the focus from the field the user clicked, whose own check
    ' would run, and closing it raises LostFocus again; the field's Focus waits until Mono has moved the focus where the user went.
    Private lValidando As Boolean
    ''' <summary>
    ''' When lValidando is already set, this returns without any check or message, unlike the key
    ''' check, which cancels. A blank branch is an error here, although a blank company is ignored.
    ''' A match reloads the system parameters through CargaParametrosSistema.
    ''' </summary>
    Private Sub txtSucursal_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSucursal.LostFocus
        If lValidando Then Exit Sub
        lValidando = True
        Try
            If lContinua Then
                If txtSucursal.Text.Trim <> String.Empty Then
                    Dim rows() As DataRow = dtSUCURSALES.Select("CLAVE_SUCURSAL='" & txtSucursal.Text.Trim.Replace("'", "''") & "'")
                    If rows.Length > 0 Then
                        txtSucursal.Text = Trim(rows(0)("CLAVE_SUCURSAL"))
                        lblSucursal.Text = Trim(rows(0)("nombre_sucursal"))
                        CargaParametrosSistema()
                    Else
                        MessageBox.Show("Clave de sucursal no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        txtSucursal.Text = ""
                        lblSucursal.Text = ""
                        DevuelveFoco(txtSucursal)
                    End If
                Else
                    MessageBox.Show("Debe Seleccionar Sucursal.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    DevuelveFoco(txtSucursal)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtSucursal_LostFocus : " & ex.Message)
        End Try
        ' The flag is cleared only after the focus changes caused by the message box have been
        ' processed.
        BeginInvoke(New MethodInvoker(Sub() lValidando = False))
    End Sub
    Private Sub txtDepto_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDepto.GotFocus
    End Sub
    ''' <summary>
    ''' The department help uses the same lContinua guard as the company and branch help.
    ''' </summary>
    Private Sub txtDepto_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDepto.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaDepartamento()
            lContinua = True
        End If
    End Sub
    Private Sub txtDepto_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDepto.DoubleClick
        lContinua = False
        ayudaDepartamento()
        lContinua = True
    End Sub

#End Region

End Class
End Namespace
