' Drives the department and position checks on the worker capture form, loads its catalogs and
' user controls, and lays the form out by operation mode. Leaving txtDepto looks the key up in
' dtDEPTOS and reloads dtPUESTOS for that department. Leaving txtPuesto then runs ValidaPlazas
' against that table, which checks open positions and may open the opening-capture dialog or close
' the form. lValidando stops the two LostFocus handlers from re-entering while their message boxes
' and focus moves raise more focus events. lContinua is turned off around help dialogs so that
' validation is skipped while they hold focus.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions
Imports CrystalDecisions.ReportSource
Imports System.Drawing.Drawing2D

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC100010
    Inherits System.Windows.Forms.Form

#Region "Eventos"

    Private Sub txtDepto_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDepto.LostFocus
        Dim dr() As DataRow
        ' Without this guard, the MessageBox and DevuelveFoco calls below would move focus and
        ' raise LostFocus again while this handler is still running.
        If lValidando Then Exit Sub
        lValidando = True

        Try

            If lContinua Then

                ' The department is checked only once a branch key is present; with an empty
                ' branch nothing happens and the flag is released at the end.
                If Me.txtSucursal.Text.Trim <> String.Empty Then

                    If Me.txtDepto.Text.Trim <> String.Empty Then

                        ' Exact match on the trimmed key, and only the first matching row is used.
                        dr = dtDEPTOS.Select("CLAVE_DEPTO='" & Me.txtDepto.Text.Trim & "'")

                        If dr.Length > 0 Then
                            ' Replaces the typed text with the stored key and fills the cost
                            ' centre label, which SetDescripcionesFromCatalgoos later uses to look
                            ' up the centre name.
                            Me.txtDepto.Text = Trim(dr(0)("CLAVE_DEPTO"))
                            Me.lblDepto.Text = Trim(dr(0)("nombre_depto"))
                            Me.lblClaveCentro.Text = Trim(dr(0)("CLAVE_CENTRO"))

                            ' Mode "A" loads positions through the ABC catalog call and every
                            ' other mode uses the other call, both filtered by login, company
                            ' filter and this department; ValidaPlazas and
                            ' SetDescripcionesFromCatalgoos search the table loaded here.
                            If _modo_operacion.Trim = "A" Then

                                dtPUESTOS = CLS_CATALOGOS.GetCatalogoPuestosDeptoABCPfl(gUSUARIO.Login.Trim, _FiltroEmpresa.Trim, Me.txtDepto.Text.Trim)

                            Else

                                dtPUESTOS = CLS_CATALOGOS.GetCatalogoPuestosDeptoPfl(gUSUARIO.Login.Trim, _FiltroEmpresa.Trim, Me.txtDepto.Text.Trim)

                            End If
                        Else
                            MessageBox.Show("Clave de departamento no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Me.txtDepto.Text = "" : Me.lblDepto.Text = ""
                            DevuelveFoco(Me.txtDepto)
                            ' The reset is queued with BeginInvoke, so the flag stays true until
                            ' the focus change started by DevuelveFoco has finished and its
                            ' LostFocus is ignored; Exit Sub skips the reset below so only one is
                            ' queued.
                            BeginInvoke(New MethodInvoker(Sub() lValidando = False))
                            Exit Sub
                        End If
                    Else
                        ' An empty department is warned about and refocused but, unlike an unknown
                        ' key, nothing is cleared.
                        MessageBox.Show("Debe Seleccionar Departamento.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                        DevuelveFoco(Me.txtDepto)

                    End If

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("txtDepto_LostFocus : " & ex.Message)
        End Try
        ' Reached on every path except the unknown-key exit, including after an exception has been
        ' shown.
        BeginInvoke(New MethodInvoker(Sub() lValidando = False))


    End Sub

    Private Sub txtPuesto_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPuesto.GotFocus
    End Sub

    Private Sub txtPuesto_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPuesto.KeyDown
        ' lContinua is false while the help runs, so ValidaPlazas does nothing when focus leaves
        ' txtPuesto for the help window, and it is restored afterwards.
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaPuesto()
            lContinua = True
        End If
    End Sub

    ''' <summary>
    ''' Same help path as F4, reached by double-click.
    ''' </summary>
    Private Sub txtPuesto_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPuesto.DoubleClick
        lContinua = False
        ayudaPuesto()
        lContinua = True
    End Sub

    Private Sub txtPuesto_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPuesto.LostFocus

        ' The position is validated only once a department is typed, and the re-entry guard is
        ' tested only after that check.
        If txtDepto.Text.Trim <> String.Empty Then
            If lValidando Then Exit Sub
            lValidando = True
            ValidaPlazas()
            ' Declining to add openings closes the screen.
            If Not IsDisposed Then BeginInvoke(New MethodInvoker(Sub() lValidando = False))
        End If
    End Sub
    ''' <summary>
    ''' Looks up the typed position for the current department and decides by mode and open
    ''' positions. IngresaPuesto starts true and turns false only when an opening is required and
    ''' none is available. CapturaPlazas turns true only if the user then agrees to add openings.
    ''' </summary>
    Private Sub ValidaPlazas()

        Dim dr() As DataRow
        Dim dPlazas As Integer
        Dim IngresaPuesto As Boolean = True
        Dim CapturaPlazas As Boolean = False

        Try

            If lContinua Then
                If Me.txtPuesto.Text.Trim <> String.Empty Then

                    dr = dtPUESTOS.Select("CLAVE_PUESTO='" & Me.txtPuesto.Text.Trim & "' AND clave_depto = '" & Me.txtDepto.Text.Trim & "'")

                    If dr.Length > 0 Then

                        ' A null sueldo_base becomes 0; for example, 250.5 gives _SueldoBase
                        ' 250.5.
                        dPlazas = CType(dr(0)("plazas_disponibles"), Integer)
                        _SueldoBase = Double.Parse(IIf(Not IsDBNull(dr(0)("sueldo_base")), dr(0)("sueldo_base"), 0))

                        Me.txtPuesto.Text = Trim(dr(0)("CLAVE_PUESTO"))
                        Me.lblPuesto.Text = Trim(dr(0)("nombre_puesto"))
                        Me.lblClaveFactor.Text = Trim(dr(0)("CLAVE_FACTOR"))

                        ' In modes A and R, any position with zero or fewer openings blocks entry;
                        ' for example, plazas_disponibles 0 sets IngresaPuesto to false and asks
                        ' about capturing openings.
                        If _modo_operacion = "A" Or _modo_operacion = "R" Then

                            If dPlazas <= 0 Then
                                IngresaPuesto = False
                                If MessageBox.Show("El puesto " & Trim(dr(0)("CLAVE_PUESTO")) & " - " & Trim(dr(0)("nombre_puesto")) & " no tiene plazas disponibles." & Chr(13) & Chr(10) & " " & Chr(13) & Chr(10) & "¿ Desea Capturar Plazas al Puesto ? ", "Presione el botón para continuar", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                                    CapturaPlazas = True
                                End If
                            End If

                        ElseIf _modo_operacion = "M" Then

                            ' In mode M, openings are required only when the key differs from
                            ' txtPuesto.Tag, so keeping the same position never needs one. Modes
                            ' other than A, R and M skip the check and IngresaPuesto stays true.
                            If (Me.txtPuesto.Text.Trim <> Me.txtPuesto.Tag) Then

                                If dPlazas <= 0 Then
                                    IngresaPuesto = False
                                    If MessageBox.Show("El puesto " & Trim(dr(0)("CLAVE_PUESTO")) & " - " & Trim(dr(0)("nombre_puesto")) & " no tiene plazas disponibles." & Chr(13) & Chr(10) & " " & Chr(13) & Chr(10) & "¿ Desea Capturar Plazas al Puesto ? ", "Presione el botón para continuar", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                                        CapturaPlazas = True
                                    End If
                                End If
                            End If

                        End If

                        If IngresaPuesto Then

                            ' Prompts when the position differs from Tag or the catalog salary
                            ' differs from txtSueldoDiario; for example, Tag "P01", text "P01",
                            ' sueldo_base 300 and salary text "280" still prompts. Text that does
                            ' not convert to Double raises an exception, which the Catch below
                            ' shows.
                            If (Me.txtPuesto.Text.Trim <> Me.txtPuesto.Tag) Or
                                Not (_SueldoBase = CType(Me.txtSueldoDiario.Text, Double)) Then

                                ' The default button is No; Yes copies the catalog salary, or
                                ' "0.00" when it is null.
                                If MessageBox.Show("¿Desea modificar Salario Base del Trabajador? ", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                                    Me.txtSueldoDiario.Text = IIf(Not IsDBNull(dr(0)("sueldo_base")), dr(0)("sueldo_base"), "0.00")
                                End If

                                ' Whenever a change was detected, the change-reason combo is shown
                                ' and given focus; otherwise it is hidden.
                                Me.lblCambioPuesto.Visible = True
                                Me.cmbCambioPuesto.Visible = True
                                DevuelveFoco(Me.cmbCambioPuesto)
                            Else
                                Me.lblCambioPuesto.Visible = False
                                Me.cmbCambioPuesto.Visible = False
                            End If

                        Else

                            If CapturaPlazas Then

                                ' The capture dialog gets operation "E" and origin "T" for this
                                ' company, department and position, and runs modally before being
                                ' disposed.
                                Dim frmCapturaPlaza As New NC620011 With {
                                    .Operacion = "E",
                                    .CveEmpresa = _FiltroEmpresa.Trim,
                                    .cveDepto = Me.txtDepto.Text.Trim,
                                    .cvePuesto = Me.txtPuesto.Text.Trim,
                                    .usuario = gUSUARIO.Login,
                                    .OrigenOperacion = "T"
                                }

                                frmCapturaPlaza.ShowDialog()
                                frmCapturaPlaza.Dispose()

                                ' Reloads with the same mode-dependent call as txtDepto_LostFocus,
                                ' so the next check sees the updated plazas_disponibles.
                                If _modo_operacion.Trim = "A" Then

                                    dtPUESTOS = CLS_CATALOGOS.GetCatalogoPuestosDeptoABCPfl(gUSUARIO.Login.Trim, _FiltroEmpresa.Trim, Me.txtDepto.Text.Trim)

                                Else

                                    dtPUESTOS = CLS_CATALOGOS.GetCatalogoPuestosDeptoPfl(gUSUARIO.Login.Trim, _FiltroEmpresa.Trim, Me.txtDepto.Text.Trim)

                                End If

                                ' Runs the whole check again on the fresh data; if there are still
                                ' no openings the user is asked again, and this repeats until
                                ' openings exist or the user declines.
                                ValidaPlazas()

                            Else

                                ' Declining cancels the form: lContinua goes false so later focus
                                ' events skip validation, and the form is disposed here only when
                                ' it was not shown modally.
                                Me.lContinua = False
                                Me.DialogResult = DialogResult.Cancel
                                Me.Close()
                                If Not Me.Modal Then Me.Dispose(True)

                            End If
                        End If

                    Else
                        ' An unknown position clears the key and name and returns focus.
                        MessageBox.Show("Clave del puesto no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Me.txtPuesto.Text = "" : Me.lblPuesto.Text = ""
                        DevuelveFoco(Me.txtPuesto)
                    End If

                Else
                    MessageBox.Show("Debe Seleccionar Puesto.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                    DevuelveFoco(Me.txtPuesto)
                End If

            End If

        Catch ex As Exception
            ' Shows any exception, including failed conversions, with the method name; focus and
            ' fields are left as they were.
            MessageBox.Show("ValidaPlazas : " & ex.Message)
        End Try

    End Sub

    Private Sub btnFoto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFoto.Click
        ' lContinua is false while the photo help is open, so the LostFocus validations are
        ' skipped during it.
        lContinua = False
        ayudaFotografia()
        lContinua = True
    End Sub

    ''' <summary>
    ''' Bound to txtSueldoInfonavit; ProcessTabKey(True) moves focus straight to the next control in
    ''' tab order, so the field is passed over.
    ''' </summary>
    Private Sub txtSueldoIntegrado_GotFocus(sender As Object, e As EventArgs) Handles txtSueldoInfonavit.GotFocus
        Me.ProcessTabKey(True)
    End Sub

#End Region

#Region "Métodos"

    ''' <summary>
    ''' Loads the profile first because the requisition checkbox depends on it, then binds the
    ''' catalogs to the combos, and calls TomaPropiedadesEmpresa last, after cmbEmpresa and the
    ''' system parameters are set.
    ''' </summary>
    Private Sub SetCatalogosGenerales()

        mCATALOGOS.GetPropiedadesPerfilUsuario(gUSUARIO.Login.Trim)

        ' Only a trimmed value of exactly "SI" shows and checks the requisition box;
        ' Perfil_ReqModifica alone decides whether the user may change it.
        chkReqPersonal.Visible = IIf(mCATALOGOS.Perfil_ReqAcceso.Trim = "SI", True, False)
        chkReqPersonal.Checked = IIf(mCATALOGOS.Perfil_ReqAcceso.Trim = "SI", True, False)

        chkReqPersonal.Enabled = IIf(mCATALOGOS.Perfil_ReqModifica.Trim = "SI", True, False)

        dtEMPRESAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

        ' cmbEmpresa is bound, with its first company selected, only when the call returned rows.
        If Not IsNothing(dtEMPRESAS) Then
            If dtEMPRESAS.Rows.Count > 0 Then

                Me.cmbEmpresa.DataSource = dtEMPRESAS
                Me.cmbEmpresa.DisplayMember = "nombre_compania"
                Me.cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                Me.cmbEmpresa.SelectedIndex = 0

            End If
        End If

        ' A second table from the same call, kept in dtCOMPANIAS, where
        ' SetDescripcionesFromCatalgoos looks up the company name.
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

        dtBANCOS = CLS_CATALOGOS.GetCatalogoBancos
        dtTIPOSJORNADA = CLS_CATALOGOS.GetCatalogoTiposJornada
        dtREGIMENCONTRATA = CLS_CATALOGOS.GetCatalogoRegimenContratacion

        Me.cmbBanco.DataSource = dtBANCOS
        Me.cmbBanco.DisplayMember = "nombre"
        Me.cmbBanco.ValueMember = "clave"
        ' These fixed default indexes need the bank catalog to have at least one row, jornada at
        ' least three and regimen at least two, or setting SelectedIndex throws, with no Catch in
        ' this method.
        Me.cmbBanco.SelectedIndex = 0

        Me.cmbJornada.DataSource = dtTIPOSJORNADA
        Me.cmbJornada.DisplayMember = "DESCRIPCION"
        Me.cmbJornada.ValueMember = "ID"
        Me.cmbJornada.SelectedIndex = 2

        Me.cmbRegimen.DataSource = dtREGIMENCONTRATA
        Me.cmbRegimen.DisplayMember = "DESCRIPCION"
        Me.cmbRegimen.ValueMember = "CLAVE"
        Me.cmbRegimen.SelectedIndex = 1

        dtCAMBIoPUESTO = CLS_CATALOGOS.GetCatalogoCambioPuesto

        dtCUOTASIMSS = CLS_GENERAL.GetCatalogoCuotasIMSS()
        dtProbatorios = CLS_CATALOGOS.GetCatalogoSTPSProbatorios
        Me.cmbEstadoNivel.DataSource = dtProbatorios
        Me.cmbEstadoNivel.DisplayMember = "descripcion"
        Me.cmbEstadoNivel.ValueMember = "clave"
        Me.cmbEstadoNivel.SelectedIndex = 0

        ' No SelectedIndex is set for the state combos, so they keep whatever selection binding
        ' gives them.
        Me.cmbEstado.DataSource = CLS_CATALOGOS.GetCatalogoEstados2
        Me.cmbEstado.DisplayMember = "descripcion"
        Me.cmbEstado.ValueMember = "abreviacion"

        Me.cmbEscolaridad.DataSource = CLS_GENERAL.GetCatNivelAcademico("", "N")
        Me.cmbEscolaridad.DisplayMember = "descripcion"
        Me.cmbEscolaridad.ValueMember = "clave"
        Me.cmbEscolaridad.SelectedIndex = 0

        Me.cmbLugarNacimiento.DataSource = CLS_CATALOGOS.GetCatalogoEstados2
        Me.cmbLugarNacimiento.DisplayMember = "descripcion"
        Me.cmbLugarNacimiento.ValueMember = "abreviacion"

        Me.cmbTipoPago.DataSource = CLS_CATALOGOS.GetCatalogoTiposPago
        Me.cmbTipoPago.DisplayMember = "descripcion"
        ' Description is both display and value, so SelectedValue returns the description text.
        Me.cmbTipoPago.ValueMember = "descripcion"

        dtINSTITUTOS = CLS_GENERAL.GetCatInstituciones("", "N")
        Me.cmbInstitutos.DataSource = dtINSTITUTOS
        Me.cmbInstitutos.DisplayMember = "nombre"
        Me.cmbInstitutos.ValueMember = "clave"

        Me.cmbInstitutos.SelectedIndex = 0

        ' System parameters are loaded into a new CLS_PARAMETROS before TomaPropiedadesEmpresa
        ' runs.
        mPARAMETROS = New CLS_PARAMETROS
        mPARAMETROS.LoadParametrosSistema()

        Dim Usuario As String = gUSUARIO.Login.Trim()

        TomaPropiedadesEmpresa()

    End Sub

    ''' <summary>
    ''' Groups the department, position and relation tables into one DataSet. A DataTable can belong
    ''' to only one DataSet, so Tables.Add throws if dtDEPTOS or dtPUESTOS already belongs to one,
    ''' and the Catch shows the message.
    ''' </summary>
    Private Sub SetRelacionDepartamentoPuesto()

        Try

            dtDEPToPUESTO = CLS_CATALOGOS.GetRelacionDepartamentoPuesto
            dsDEPToPUESTO = New DataSet("DEPToPUESTO")

            dsDEPToPUESTO.Tables.Add(dtDEPTOS)
            dsDEPToPUESTO.Tables.Add(dtPUESTOS)
            dsDEPToPUESTO.Tables.Add(dtDEPToPUESTO)

            Dim column1 As DataColumn = dtDEPTOS.Columns("CLAVE_DEPTO")
            Dim column2 As DataColumn = dtDEPToPUESTO.Columns("CLAVE_DEPTO")

        Catch ex As Exception
            MessageBox.Show("SetRelacionDepartamentoPuesto : " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Each auxiliary control is built around mTRABAJADOR, gets its enable flag and is added to its
    ''' tab page. Notes and absences take the company from txtCompania, so that box must be filled
    ''' first; guards and pensions use _FiltroEmpresa. An exception stops the remaining controls
    ''' from being added.
    ''' </summary>
    Private Sub SetControlesAuxiliares()

        Try

            usrNOTAS = New CTRL_NOTAS(mTRABAJADOR)
            usrNOTAS.EnableControles = _activa_controles_nota
            usrNOTAS.ClaveEmpresa = Me.txtCompania.Text.Trim
            tpNotas.Controls.Add(usrNOTAS)

            usrAFILIATORIOS = New CTRL_AFILIATORIOS(mTRABAJADOR)
            usrAFILIATORIOS.EnableControles = _activa_controles_movs
            tpAfiliatorios.Controls.Add(usrAFILIATORIOS)

            usrAUSENTISMOS = New CTRL_AUSENTISMOS(mTRABAJADOR)
            usrAUSENTISMOS.EnableControles = _activa_controles_ause
            usrAUSENTISMOS.CveEmpresa = Me.txtCompania.Text.Trim
            tpAusentismos.Controls.Add(usrAUSENTISMOS)

            usrINFONAVIT = New CTRL_INFONAVIT(mTRABAJADOR)
            usrINFONAVIT.EnableControles = _activa_controles_info
            tpMovInfonavit.Controls.Add(usrINFONAVIT)

            usrRESGUARDOS = New CTRL_RESGUARDOS(mTRABAJADOR)
            usrRESGUARDOS.FiltroEmpresa = _FiltroEmpresa.Trim
            usrRESGUARDOS.EnableControles = _activa_controles_resg
            tpResguardos.Controls.Add(usrRESGUARDOS)

            usrPENSIONES = New CTRL_PENSIONES(mTRABAJADOR)
            usrPENSIONES.CveEmpresa = _FiltroEmpresa.Trim
            usrPENSIONES.EnableControles = _activa_controles_pens
            tpPension.Controls.Add(usrPENSIONES)

        Catch ex As Exception
            MessageBox.Show("SetControlesAuxiliares : " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Fills the description labels by looking up the keys in the text boxes and the hidden centre
    ''' and factor labels, so those labels must already hold the keys that txtDepto_LostFocus and
    ''' ValidaPlazas set. Each lookup is independent, and a label is left blank when its key has no
    ''' match.
    ''' </summary>
    Private Sub SetDescripcionesFromCatalgoos()
        Dim dr() As DataRow

        Dim sNombreEmpresa As String = ""
        Dim sNombreSucursal As String = ""
        Dim sNombreCentro As String
        Dim sNombreDepto As String = ""
        Dim sNombrePuesto As String = ""
        Dim sNombreTFactor As String = ""
        Dim sTipoTrabajador As String = ""

        Try

            dr = Me.dtCOMPANIAS.Select("CLAVE_COMPANIA='" & Me.txtCompania.Text.Trim & "'")

            If dr.Length > 0 Then
                sNombreEmpresa = CType(dr(0)("nombre_compania"), String)
            End If

            dr = Me.dtSUCURSALES.Select("CLAVE_SUCURSAL='" & Me.txtSucursal.Text.Trim & "'")

            If dr.Length > 0 Then
                sNombreSucursal = CType(dr(0)("nombre_sucursal"), String)
            End If

            dr = Me.dtCENTROS.Select("CLAVE_CENTRO='" & Me.lblClaveCentro.Text.Trim & "'")

            If dr.Length > 0 Then
                sNombreCentro = CType(dr(0)("nombre_centro"), String)
            End If

            dr = Me.dtDEPTOS.Select("CLAVE_DEPTO='" & Me.txtDepto.Text.Trim & "'")

            If dr.Length > 0 Then
                sNombreDepto = CType(dr(0)("nombre_depto"), String)
            End If

            dr = Me.dtPUESTOS.Select("CLAVE_PUESTO='" & Me.txtPuesto.Text.Trim & "' AND clave_depto = '" & Me.txtDepto.Text.Trim & "'")

            If dr.Length > 0 Then

                sNombrePuesto = CType(dr(0)("nombre_puesto"), String)
                ' Also refreshes _SueldoBase from the position row, with 0 when sueldo_base is
                ' null.
                _SueldoBase = IIf(Not IsDBNull(dr(0)("sueldo_base")), dr(0)("sueldo_base"), 0)

            End If

            dr = Me.dtFACTORES.Select("CLAVE_FACTOR='" & Me.lblClaveFactor.Text.Trim & "'")

            If dr.Length > 0 Then
                sNombreTFactor = CType(dr(0)("nombre_factor"), String)
                ' The factor row also gives the worker type that is shown in
                ' lblDescTipoTrabajador.
                sTipoTrabajador = CType(dr(0)("tipo_trabajador"), String)
            End If

            Me.lblCompania.Text = sNombreEmpresa
            Me.lblSucursal.Text = sNombreSucursal
            Me.lblDescCentro.Text = sNombreCentro
            Me.lblDepto.Text = sNombreDepto
            Me.lblPuesto.Text = sNombrePuesto
            Me.lblDescTipoFactor.Text = sNombreTFactor
            Me.lblDescTipoTrabajador.Text = sTipoTrabajador

        Catch ex As Exception
            MessageBox.Show("SetDescripcionesFromCatalgoos : " & ex.Message)
        End Try

    End Sub

    Private Sub SetMode(ByVal Mode As String)

        Try
            ' The eighteen file buttons are hidden in mode A and visible in every other mode.
            Me.btnFile1.Visible = IIf(Mode = "A", False, True)
            Me.btnFile2.Visible = IIf(Mode = "A", False, True)
            Me.btnFile3.Visible = IIf(Mode = "A", False, True)
            Me.btnFile4.Visible = IIf(Mode = "A", False, True)
            Me.btnFile5.Visible = IIf(Mode = "A", False, True)
            Me.btnFile6.Visible = IIf(Mode = "A", False, True)
            Me.btnFile7.Visible = IIf(Mode = "A", False, True)
            Me.btnFile8.Visible = IIf(Mode = "A", False, True)
            Me.btnFile9.Visible = IIf(Mode = "A", False, True)
            Me.btnFile10.Visible = IIf(Mode = "A", False, True)
            Me.btnFile11.Visible = IIf(Mode = "A", False, True)
            Me.btnFile12.Visible = IIf(Mode = "A", False, True)
            Me.btnFile13.Visible = IIf(Mode = "A", False, True)
            Me.btnFile14.Visible = IIf(Mode = "A", False, True)
            Me.btnFile15.Visible = IIf(Mode = "A", False, True)
            Me.btnFile16.Visible = IIf(Mode = "A", False, True)
            Me.btnFile17.Visible = IIf(Mode = "A", False, True)
            Me.btnFile18.Visible = IIf(Mode = "A", False, True)

            Select Case Mode
                Case "A"

                    ' A new record hides the entry and leaving dates, the contract and annex
                    ' panels and the status pictures.
                    Me.lblFechaIngreso.Visible = False
                    Me.mskFechaIngreso.Visible = False
                    Me.Label103.Visible = False
                    Me.mskFechaBaja.Visible = False
                    Me.pnlContrato.Visible = False
                    Me.pnlAnexos.Visible = False

                    Me.picEstatusActivo.Visible = False
                    Me.picEstatusInactivo.Visible = False
                    DeshabilitaRequeridos()

                Case "R"

                    ' R and M lock the worker key and dates, keeping them on a white background
                    ' while disabled.
                    Me.txtClaveTrabajador.Enabled = False
                    Me.txtClaveTrabajador.BackColor = Color.White
                    Me.mskFechaAlta.Enabled = False
                    Me.mskFechaAlta.BackColor = Color.White
                    Me.mskFechaBaja.Enabled = False
                    Me.mskFechaBaja.BackColor = Color.White
                    ' The test uses _modo_operacion, not Mode: today's short date only when both
                    ' are "R", otherwise the empty mask placeholder.
                    Me.mskFechaIngreso.Text = IIf(_modo_operacion = "R", Date.Now.ToShortDateString, "__/__/____")
                    Me.chkResAnt.Focus()
                    Me.pnlContrato.Visible = False
                    DeshabilitaRequeridos()

                Case "M"

                    Me.txtClaveTrabajador.Enabled = False
                    Me.txtClaveTrabajador.BackColor = Color.White
                    Me.mskFechaAlta.Enabled = False
                    Me.mskFechaAlta.BackColor = Color.White
                    Me.mskFechaBaja.Enabled = False
                    Me.mskFechaBaja.BackColor = Color.White
                    Me.mskFechaIngreso.Enabled = False
                    Me.mskFechaIngreso.BackColor = Color.White

                    ' As in R, the date fills only when _modo_operacion is also "M"; mode M
                    ' additionally locks the entry date and shows the modification date with
                    ' focus.
                    Me.mskFechaModificacion.Text = IIf(_modo_operacion = "M", Date.Now.ToShortDateString, "__/__/____")

                    Me.lblModificacion.Visible = True
                    Me.mskFechaModificacion.Visible = True

                    Me.mskFechaModificacion.Focus()

                    DeshabilitaRequeridos()

                Case "C"
                    ' Query mode only calls DeshabilitaCampos, leaving the file buttons visible.
                    DeshabilitaCampos()

            End Select

        Catch ex As Exception
            ' An exception stops the remaining layout steps and is shown with the method name.
            MessageBox.Show("SetMode : " & ex.Message)
        End Try

    End Sub

#End Region

End Class
End Namespace
