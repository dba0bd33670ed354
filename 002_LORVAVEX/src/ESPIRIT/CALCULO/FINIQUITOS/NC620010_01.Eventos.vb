' Event handlers for the settlement capture form. Load sets up the controls for the operation mode
' and loads the catalogs, and for a positive settlement id also the stored settlement and its
' balances. Worker, settlement-type and cause keys are checked against in-memory tables when their
' boxes lose focus, and lContinua switches that checking off while a help dialog or message box
' holds focus. Saving either updates the existing mFINIQUITO or inserts a new one, then writes an
' audit entry. Adding or removing a concept edits both the grid table and mFINIQUITO.Conceptos and
' marks the settlement for recalculation. Exit and close release the one-user lock.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared


Namespace ESPIRIT.CALCULO.FINIQUITOS


    Partial Public Class NC620010_01
        Inherits System.Windows.Forms.Form

#Region " Form events "

        ' ---------------------------------------
        '   Creacion de Pantalla                08Agosto2007A
        ' ---------------------------------------
        Private Sub NC620010_01_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' Any exception during setup is only reported by name and message, leaving the form
            ' open with whatever part of the setup had already run.
            Try
                Dim s As String = Global.LORVAVEX.My.Application.Info.Copyright.ToString.Trim
                Dim v As String = "21.3.4.1030"
                ' The fixed string is shown in the status message panel.
                sbpMensaje.Text = v.Trim
                Label26.Visible = False 'Leyenda de cambios
                ' Combos start on their first item except the calculation state, which starts on
                ' its second; setting an index beyond the design-time items would throw and land
                ' in the Catch.
                cmbCategoria.SelectedIndex = 0
                cmbConcFijos.SelectedIndex = 0
                cmbCatPago.SelectedIndex = 0
                cmbEstadoCalculo.SelectedIndex = 1
                pnlExcel.Visible = False

                mTRABAJADOR = New CLS_TRABAJADORc
                LimpiaCampos_()

                SetCatalogosGenerales_()
                SetTableStyle_()
                SetTableStyleSaldos_()
                CreateTablaConceptos_()

                ' A positive id means an existing settlement: it is loaded first, because the
                ' auxiliary controls and the balances are filled from it. With zero or less, a new
                ' settlement is being captured and calculation stays disabled.
                If _ID_FINIQUITO > 0 Then ' OPERACIONES
                    LoadFiniquito(_ID_FINIQUITO)
                    SetControlesAuxiliares()
                    CargaSaldos()
                Else
                    btnCalcularFiniquito.Enabled = False
                End If


                ' Mode strings are compared exactly and are case-sensitive; any other value keeps
                ' the full capture layout.
                If _modo_operacion = "CONSULTA" Then
                    Label1.Text = "CONSULTA DE FINIQUITO"
                    pnlConceptos.Visible = False
                    pnlBotones1.Visible = False
                    pnlBotonesCierre.Visible = False
                    pnlBotonesConsulta.Visible = True
                    pnlBotonesConsulta.BringToFront()
                    pnlExcel.Visible = True
                    dtpFechaBaja.Enabled = False
                    dtpFechaIngreso.Enabled = False
                    dtpFechaPago.Enabled = False

                    txtClaveFiniquito.Enabled = False
                    txtClaveCausa.Enabled = False
                    chkConsideraNomina.Enabled = False
                    chkAplicaSubs.Enabled = False
                    txtCheque.Enabled = False
                    dtpFiniquito.Enabled = False
                    cmbCategoria.Enabled = False
                    cmbCatPago.Enabled = False
                    cmbConcFijos.Enabled = False
                    chkHistVig.Enabled = False
                    cmbEstadoCalculo.Enabled = False

                ElseIf _modo_operacion = "CIERRE" Then
                    Label1.Text = "CIERRE DE FINIQUITO"
                    pnlConceptos.Visible = False
                    pnlBotones1.Visible = False
                    chkHistVig.Visible = False
                    pnlBotonesConsulta.Visible = True
                    pnlBotonesCierre.Visible = True
                    pnlBotonesCierre.BringToFront()

                    dtpFechaIngreso.Enabled = False
                    dtpFechaBaja.Enabled = False
                    txtClaveFiniquito.Enabled = False
                    txtClaveCausa.Enabled = False
                    txtCheque.Enabled = True

                    txtClaveTrabajador.BackColor = Color.White
                    dtpFechaIngreso.BackColor = Color.White
                    dtpFechaBaja.BackColor = Color.White
                    txtClaveFiniquito.BackColor = Color.White
                    txtClaveCausa.BackColor = Color.White

                    chkConsideraNomina.Visible = False
                    chkAplicaSubs.Visible = False
                    cmbCategoria.Enabled = False
                    cmbCatPago.Enabled = False
                    cmbConcFijos.Enabled = False
                    chkHistVig.Enabled = False
                    cmbEstadoCalculo.Enabled = False
                End If
                ' System parameters are loaded here; btnEliminarConcepto_Click later reads
                ' gPARAMS02.ClaveFormulario from them.
                gPARAMS02.LoadParametrosSistema()
                ' Nothing has focus before the form is shown: two tab moves take focus past the first
                ' controls in tab order, to the worker key of a new settlement.
                ProcessTabKey(True)
                ProcessTabKey(True)

            Catch ex As Exception
                MessageBox.Show("NC620010_01_Load : " & ex.Message)
            End Try
        End Sub

        ' ---------------------------------------
        '   Enter avanza al siguiente control   08Agosto2007A
        ' ---------------------------------------
        Private Sub NC620010_01_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown


            ' A form-level KeyDown sees keys typed in child controls only when KeyPreview is on.
            ' Moving focus forward also fires the LostFocus validations below, so Enter validates
            ' the field being left.
            If e.KeyCode = Keys.Enter Then
                Me.ProcessTabKey(True)
            End If

        End Sub

        ' ---------------------------------------
        '   Cerrar pantalla                     08Agosto2007A
        ' ---------------------------------------
        Private Sub NC620010_01_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
            ' Releases the one-user lock for a settlement that was opened with an id or inserted
            ' during this session, checking mFINIQUITO.Id the same way as btnSalir_Click.
            If Not mFINIQUITO Is Nothing AndAlso mFINIQUITO.Id > 0 Then
                ' When btnSalir_Click has already released the lock, its Me.Close raises this
                ' event again, so the release call runs a second time for the same id.
                CLS_TRABAJADOR.ExitFiniquitoenLinea(mFINIQUITO.Id, mFINIQUITO.ClaveTrabajador.Trim, gUSUARIO.Login.Trim, "")
            End If


        End Sub

#End Region

#Region " Buttons events "
        ' ---------------------------------------
        '   Grabar Finiquito / Valida campos    
        ' ---------------------------------------
        Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
            ' The flag makes grabar_finiquito show its confirmation. DesabilitaCalculo runs
            ' afterwards whether or not validation passed or the save failed.
            _mostrarmensaje = True
            grabar_finiquito()
            DesabilitaCalculo()
        End Sub
        ''' <summary>
        ''' Saves the form into mFINIQUITO. An existing object only receives the editable fields and
        ''' is updated. Otherwise a new object is built with the worker's identity fields, inserted
        ''' and locked for this user.
        ''' </summary>
        Private Sub grabar_finiquito()
            Try

                ' When validation fails, nothing is saved and no audit entry is written.
                If ValidaCampos_() = True Then
                    If Not mFINIQUITO Is Nothing Then

                        With mFINIQUITO
                            ' CDbl on label text throws for empty or non-numeric text. The Catch
                            ' below reports it, and nothing is saved. The integrated salary is
                            ' carried in the label's Tag.
                            .SalarioDiario = CDbl(lblSueldoDiario.Text)
                            .SalarioIntegrado = CDbl(lblSueldoDiario.Tag)
                            .FechaIngreso = dtpFechaIngreso.Value
                            .FechaBaja = dtpFechaBaja.Value
                            .ClaveFiniquito = txtClaveFiniquito.Text.Trim
                            .ClaveCausa = txtClaveCausa.Text.Trim
                            .ConsideraNomina = chkConsideraNomina.Checked
                            .FechaAplicacion = dtpFiniquito.Value
                            .Fecha_Pago = dtpFechaPago.Value
                            .LiquidaSaldos = "SI"
                            .Historial_Vig = IIf(chkHistVig.Checked = True, "SI", "NO")
                            .PagaVac = IIf(chkPagarVac.Checked = True, "SI", "NO")
                            ' The cheque box accepts only digits and control keys, so it has no
                            ' decimal point. An empty box still makes CDbl throw before anything
                            ' is saved.
                            .Cheque = CDbl(txtCheque.Text)
                            .operacion() = "N" 'NUEVO REGISTRO = N
                            .modo() = _Modo
                            ' Six or more extra months round the years up: 3 years and 7 months
                            ' give 4, and 3 years and 5 months give 3. Val yields 0 for
                            ' non-numeric label text.
                            .Anios = IIf(Val(lblMeses.Text) >= 6, Val(lblAnios.Text) + 1, Val(lblAnios.Text))
                            .DiasAguinaldo = Val(lblDiasAguinaldo.Text.Trim)
                            .DiasVacaciones = Val(lblDiasVacaciones.Text.Trim)
                            .PorcentajePrima = Val(lblPorcentajePrima.Text.Trim)
                            .Categoria = cmbCategoria.Text.Trim
                            .Confijos = cmbConcFijos.SelectedIndex
                            .Cat_Pago = cmbCatPago.SelectedIndex
                            .Estado_Calculo = cmbEstadoCalculo.Text.Trim
                            .AplicaPagoSubs = chkAplicaSubs.Checked
                            ' The F99 type key switches the settlement to day-based calculation;
                            ' every other key clears that flag.
                            If txtClaveFiniquito.Text.Trim = "F99" Then  ' 24-11-2008
                                .CalculoPorDias = True ' 27-01-2009
                                .FechaIngreso = dtpFechaIngreso.Value
                            Else
                                .CalculoPorDias = False ' 27-01-2009
                            End If
                        End With
                        ' The header is written before its concept detail.
                        mFINIQUITO.Update()
                        mFINIQUITO.UpdateFiniquitoDetalle()
                    Else
                        ' A new settlement is always stored in MANUAL mode, whereas the update
                        ' path takes the form's current _Modo.
                        mFINIQUITO = New CLS_FINIQUITO

                        With mFINIQUITO
                            .ClaveTrabajador = txtClaveTrabajador.Text.Trim
                            .Nombre = lblNombreTrabajador.Text
                            .RFC = lblRFC.Text
                            .ClaveCompania = lblClaveCompania.Text
                            .ClaveSucursal = lblClaveSucursal.Text
                            .ClaveDepartamento = lblClaveDepto.Text
                            .ClavePuesto = lblClavePuesto.Text
                            .TipoFactor = lblClaveIntegracion.Text
                            .FactorIntegracion = CDbl(lblFactor.Text)
                            .SalarioDiario = CDbl(lblSueldoDiario.Text)
                            .SalarioIntegrado = CDbl(lblSueldoDiario.Tag)
                            .PercepcionesMes = CDbl(lblPercepcion.Text)
                            .ISPT = CDbl(lblISPT.Text)
                            .FechaIngreso = dtpFechaIngreso.Value
                            .FechaBaja = dtpFechaBaja.Value
                            .ClaveFiniquito = txtClaveFiniquito.Text
                            .ClaveCausa = txtClaveCausa.Text
                            .ConsideraNomina = chkConsideraNomina.Checked
                            .FechaAplicacion = dtpFiniquito.Value
                            .Fecha_Pago = dtpFechaPago.Value
                            .LiquidaSaldos = "SI"
                            .Historial_Vig = IIf(chkHistVig.Checked = True, "SI", "NO")
                            .PagaVac = IIf(chkPagarVac.Checked = True, "SI", "NO")
                            .Cheque = CDbl(txtCheque.Text)
                            .operacion() = "N" 'NUEVO REGISTRO = N
                            .modo() = "MANUAL"
                            .Categoria = cmbCategoria.Text.Trim
                            .Confijos = cmbConcFijos.SelectedIndex
                            .Cat_Pago = cmbCatPago.SelectedIndex
                            .Estado_Calculo = cmbEstadoCalculo.Text.Trim
                            .AplicaPagoSubs = chkAplicaSubs.Checked

                        End With
                        ' The Id read on the next line for the lock request is the one the
                        ' settlement holds after Insert.
                        mFINIQUITO.Insert()


                        ' Requests the online lock for the new record and reads only the first
                        ' returned row; an empty result makes Rows(0) throw into the Catch.
                        dtTRABFINI = CLS_TRABAJADOR.GetFiniquitoenLinea(mFINIQUITO.Id, txtClaveTrabajador.Text.Trim, gUSUARIO.Login.Trim, "NUEVO")
                        _FINIcvetra = dtTRABFINI.Rows(0).Item("CLAVE_TRABAJADOR")
                        _FINIusuario = dtTRABFINI.Rows(0).Item("USUARIO")
                        _FINIopcion = dtTRABFINI.Rows(0).Item("OPCION")
                        _FINIenLinea = dtTRABFINI.Rows(0).Item("ENLINEA")

                        ' When another user holds the record, the routine stops before the audit
                        ' entry and the confirmation, but the insert has already happened.
                        ' mFINIQUITO stays set, so the next save takes the update path.
                        If _FINIenLinea Then
                            MessageBox.Show("El Registro del Finiquito " & mFINIQUITO.Id.ToString.Trim & " del Trabajador " & _FINIcvetra.Trim & " se Encuentra Ocupado por el Usuario " & _FINIusuario.Trim & " en la Opcion " & _FINIopcion.Trim, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Sub
                        End If

                    End If

                    ' _descripcion is filled just before CreaBitacora, the same way
                    ' btnEliminarConcepto_Click does before its own audit call.
                    _descripcion = "FINIQUITOS " &
                    "Operacion : " & Operacion.Trim
                    _descripcion += ", Estado Calculo: " & cmbEstadoCalculo.Text.Trim
                    _descripcion += ", Empresa: " & lblClaveCompania.Text.Trim
                    _descripcion += ", ID : " & mFINIQUITO.Id
                    _descripcion += ", Trabajador : " & txtClaveTrabajador.Text.Trim
                    _descripcion += ", Sucursal : " & lblClaveSucursal.Text.Trim
                    _descripcion += ", Departamento : " & lblClaveDepto.Text.Trim
                    _descripcion += ", Puesto : " & lblClavePuesto.Text.Trim
                    _descripcion += ", Tipo Factor : " & lblClaveIntegracion.Text.Trim
                    _descripcion += ", Factor : " & lblFactor.Text.Trim
                    _descripcion += ", Sueldo Diario : " & lblSueldoDiario.Text.Trim
                    ' The integrated salary comes from the label's Tag, not its Text.
                    _descripcion += ", Sueldo Integrado : " & lblSueldoDiario.Tag
                    _descripcion += ", Fecha Ingreso : " & dtpFechaIngreso.Value.ToShortDateString
                    _descripcion += ", Fecha Baja : " & dtpFechaBaja.Value.ToShortDateString
                    _descripcion += ", Fecha Pago : " & dtpFechaPago.Value.ToShortDateString
                    _descripcion += ", Clave Finiquito : " & txtClaveFiniquito.Text.Trim
                    _descripcion += ", Causa Finiquito : " & txtClaveCausa.Text.Trim
                    _descripcion += ", Concidera Nomina : " & IIf(chkConsideraNomina.Checked, "SI", "NO")
                    _descripcion += ", Fecha Aplicacion : " & dtpFiniquito.Value.ToShortDateString
                    _descripcion += ", Con. Fijos : " & cmbConcFijos.Text.Trim
                    _descripcion += ", Aplica Pago Subs : " & IIf(chkAplicaSubs.Checked, "SI", "NO")
                    CreaBitacora()
                    If _mostrarmensaje Then
                        MessageBox.Show("Información de Finiquito actualizada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If



                End If

            Catch ex As Exception
                MessageBox.Show("btnGrabar_Click : " & ex.Message)
            End Try

        End Sub

        ' ---------------------------------------
        '   Salir                               
        ' ---------------------------------------
        Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click

            ' The lock is only released for a settlement that has an id, whether it was opened
            ' with one or inserted in this session.
            If Not mFINIQUITO Is Nothing Then
                If (mFINIQUITO.Id > 0) Then
                    CLS_TRABAJADOR.ExitFiniquitoenLinea(mFINIQUITO.Id, mFINIQUITO.ClaveTrabajador.Trim(), gUSUARIO.Login.Trim(), "")
                End If
            End If

            Me.Close()
            ' Close on a modeless form already disposes it. A modal form is left for the code that
            ' showed it.
            If Not Me.Modal Then Me.Dispose()
        End Sub

#End Region

#Region " Textboxes events "

#Region " Trabajador "
        ' ---------------------------------------
        '   Ayuda de Clave de Trabajador 
        ' ---------------------------------------
        Private Sub txtClaveTrabajador_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveTrabajador.KeyDown

            ' Validation is switched off while the help dialog is open, because that dialog taking
            ' focus raises LostFocus on this box. It is switched back on after the dialog returns.
            If e.KeyCode = Keys.F4 Then
                lContinua = False
                ayudaTrabajadores_()
                lContinua = True
            End If

        End Sub

        Private Sub txtClaveTrabajador_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.DoubleClick
            lContinua = False
            ayudaTrabajadores_()
            lContinua = True
        End Sub

        Private Sub txtClaveTrabajador_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.GotFocus
            ' Status bar panel 1 holds the context hint for the focused field.
            staBar.Panels(1).Text = "<F4> Ayuda trabajadores"
        End Sub
        ' ---------------------------------------
        '   Carga de trabajador por Clave de Trabajador 
        ' ---------------------------------------
        Private Sub txtClaveTrabajador_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.LostFocus
            Dim rowArray() As DataRow
            Dim row As DataRow
            Try
                ' lContinua is false while help or a message box holds focus, so those focus
                ' changes do not re-run validation.
                If lContinua Then
                    If txtClaveTrabajador.Text.Trim <> String.Empty Then
                        ' Any open settlement for this worker rejects the key, whatever the number
                        ' of rows found.
                        dtVALIDAFIN = CLS_TRABAJADOR.ValidaExisteFiniquito(txtClaveTrabajador.Text.Trim)

                        If Not dtVALIDAFIN Is Nothing AndAlso dtVALIDAFIN.Rows.Count > 0 Then
                            MessageBox.Show("Existen Finiquitos Abiertos de Este Trabajador ... Revisar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            ' Clearing both Text and Tag makes the next valid key count as a
                            ' change, so its data are recalculated.
                            txtClaveTrabajador.Text = ""
                            txtClaveTrabajador.Tag = ""
                            LimpiaCampos_()
                            txtClaveTrabajador.Focus()
                            lContinua = True
                        Else

                            rowArray = dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & txtClaveTrabajador.Text.Trim & "'")

                            If rowArray.Length > 0 Then ' Encontro clave
                                row = rowArray(0)
                                LoadTrabajador(txtClaveTrabajador.Text.Trim)

                                ' The Tag holds the last key whose salaries, seniority, income and
                                ' balances were computed. Leaving the box again with the same key
                                ' reloads the worker but recomputes nothing.
                                If txtClaveTrabajador.Text.Trim <> txtClaveTrabajador.Tag Then

                                    ' Salaries are checked as of the termination date before
                                    ' seniority and monthly income are derived. The Tag is updated
                                    ' before the auxiliary controls and balances are refreshed.
                                    ValidaSalariosUltimoMovimientoBaja(dtpFechaBaja.Value)
                                    CalculaAnioMesDia_()
                                    CalculaPercepcionesMes_(dtpFechaBaja.Value)
                                    txtClaveTrabajador.Tag = txtClaveTrabajador.Text.Trim
                                    SetControlesAuxiliares()
                                    CargaSaldos()
                                End If

                            Else
                                ' Validation is switched off while the message box takes focus;
                                ' otherwise LostFocus would fire again on the now-empty key.
                                lContinua = False
                                MessageBox.Show("Clave de Trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                txtClaveTrabajador.Text = ""
                                txtClaveTrabajador.Tag = ""
                                LimpiaCampos_()
                                txtClaveTrabajador.Focus()
                                lContinua = True
                            End If
                        End If
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("txtClave_LostFocus : " & ex.Message)
            End Try
        End Sub

#End Region

#Region " Finiquito "
        ' ---------------------------------------
        '   Ayuda de Clave de Finiquito
        ' ---------------------------------------
        Private Sub txtClaveFiniquito_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveFiniquito.KeyDown

            If e.KeyCode = Keys.F4 Then
                lContinua = False
                ayudaLiquidaciones_()
                lContinua = True
            End If

        End Sub

        Private Sub txtClaveFiniquito_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveFiniquito.DoubleClick
            lContinua = False
            ayudaLiquidaciones_()
            lContinua = True

        End Sub

        Private Sub txtClaveFiniquito_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveFiniquito.GotFocus
            staBar.Panels(1).Text = "<F4> Ayuda tipo de finiquitos"
        End Sub

        ' ---------------------------------------
        '   Carga de Descripcion de Finiquito
        ' ---------------------------------------
        Private Sub txtClaveFiniquito_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveFiniquito.LostFocus

            Try
                Dim row As DataRow
                Dim rowArray() As DataRow
                If lContinua Then
                    If txtClaveFiniquito.Text.Trim <> String.Empty Then

                        ' The lookup uses the untrimmed text even though the empty check trims it.
                        ' On a match, the box is rewritten with the catalog's trimmed key and the
                        ' description label is filled.
                        rowArray = dtLIQUIDACIONES.Select("CLAVE_FINIQUITO='" & txtClaveFiniquito.Text & "'")
                        If rowArray.Length > 0 Then ' Encontro clave
                            row = rowArray(0)
                            txtClaveFiniquito.Text = Trim(row.Item("CLAVE_FINIQUITO"))
                            lblNombreFiniquito.Text = Trim(row.Item("descripcion"))

                        Else
                            ' Only the key is cleared; the description from an earlier valid key
                            ' stays in its label.
                            MessageBox.Show("Clave tipo finiquito no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            txtClaveFiniquito.Text = ""
                            txtClaveFiniquito.Focus()
                        End If
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("txtClaveFiniquito_LostFocus : " & ex.Message)
            End Try

        End Sub

        ' ---------------------------------------
        '   Ayuda de Clave de Causa de Baja     
        ' ---------------------------------------
        Private Sub txtClaveCausa_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveCausa.KeyDown

            If e.KeyCode = Keys.F4 Then
                lContinua = False
                ayudaCausas_()
                lContinua = True
            End If

        End Sub

        Private Sub txtClaveCausa_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveCausa.DoubleClick

            lContinua = False
            ayudaCausas_()
            lContinua = True

        End Sub

        Private Sub txtClaveCausa_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveCausa.GotFocus
            staBar.Panels(1).Text = "<F4> Ayuda causas baja"
        End Sub

        ' ---------------------------------------
        '   Carga validar clave de causa 
        ' ---------------------------------------
        Private Sub txtClaveCausa_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveCausa.LostFocus
            Dim row As DataRow
            Dim rowArray() As DataRow

            Try
                If lContinua Then
                    If txtClaveCausa.Text.Trim <> String.Empty Then
                        ' A matching cause key is rewritten in its catalog form; the cause catalog
                        ' has no description to show.
                        rowArray = dtCAUSAS.Select("CLAVE_CAUSA='" & txtClaveCausa.Text & "'")
                        If rowArray.Length > 0 Then ' Encontro clave
                            row = rowArray(0)
                            txtClaveCausa.Text = Trim(row.Item("CLAVE_CAUSA"))
                            'No hay mas descripcion de clave de causa
                        Else
                            MessageBox.Show("Clave causa no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                            txtClaveCausa.Text = ""
                            txtClaveCausa.Focus()
                        End If
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("txtClaveCausa_LostFocus : " & ex.Message)
            End Try
        End Sub

        Private Sub txtCheque_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCheque.KeyPress
            ' Only digits and control characters such as Backspace get through. Text that is
            ' pasted is not filtered by this handler.
            If Char.IsNumber(e.KeyChar) = False And Char.IsControl(e.KeyChar) = False Then
                e.Handled = True
            End If
        End Sub

#End Region


#End Region

#Region " DateTimePickers events "

#Region " Fechas Bajas "
        ' ---------------------------------------
        '   Movimiento fuera del ultimo salario 
        ' ---------------------------------------
        Private Sub dtpFechaBaja_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFechaBaja.LostFocus, dtpFechaBaja.CloseUp
            ' The handler is bound to both LostFocus and CloseUp, so picking from the calendar and
            ' then leaving the picker runs the recalculation twice.
            Dim dtSavedDateFiniq, dtSavedDateBaja As Date

            If lContinua Then
                dtSavedDateFiniq = dtpFechaIngreso.Value
                dtSavedDateBaja = dtpFechaBaja.Value

                ' LoadTrabajador can reset both date pickers from the worker's data, so the dates
                ' the user chose are saved before the call and restored after it. The
                ' recalculations then use them.
                LoadTrabajador(txtClaveTrabajador.Text.Trim)
                dtpFechaIngreso.Value = dtSavedDateFiniq
                dtpFechaBaja.Value = dtSavedDateBaja

                ValidaSalariosUltimoMovimientoBaja(dtpFechaBaja.Value)
                CalculaAnioMesDia_()
                CalculaPercepcionesMes_(dtpFechaBaja.Value)
                ' For a new settlement mFINIQUITO is Nothing. The exception is swallowed and the
                ' application date is left as it was.
                Try
                    dtpFiniquito.Value = mFINIQUITO.FechaAplicacion
                Catch
                End Try

            End If
        End Sub

#End Region

#End Region

#Region " Datagrid events "
        Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
            ' Whatever cell is clicked, the current cell moves to column 0 of the same row and the
            ' whole row is selected, so the grid behaves as a row picker.
            Dim myCell As New DataGridCell
            myCell.RowNumber = dgDatos.CurrentRowIndex
            myCell.ColumnNumber = 0
            dgDatos.CurrentCell = myCell
            dgDatos.Select(myCell.RowNumber)
        End Sub
#End Region

        Private Sub btnAgregarConcepto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgregarConcepto.Click
            Dim dtConceptos As DataTable
            Dim dr As DataRow
            Dim clave As String
            Try
                ' The dialog works on the same DataTable instance the grid shows, so changes it
                ' makes are visible here through GetChanges after it closes.
                dtConceptos = dgDatos.DataSource
                Dim oCtl As New NC620010_03
                With oCtl
                    .Conceptos = dtConceptos
                    .IdFin = _ID_FINIQUITO
                End With

                oCtl.ClaveTrab = txtClaveTrabajador.Text.Trim
                oCtl.ShowDialog()

                If Not dtConceptos.GetChanges Is Nothing Then

                    ' Only the first changed row is applied to mFINIQUITO. Its concept key must
                    ' already exist in mFINIQUITO.Conceptos, or the Catch reports the error.
                    dr = dtConceptos.GetChanges.Rows(0)

                    clave = dr("CLAVE_CONCEPTO")


                    mFINIQUITO.Conceptos(clave.Trim).Cap1 = dr("cap1")
                    mFINIQUITO.Conceptos(clave.Trim).Cap2 = dr("cap2")
                    mFINIQUITO.Conceptos(clave.Trim).Cap3 = dr("cap3")
                    mFINIQUITO.Conceptos(clave.Trim).Capturado = dr("capturado")
                    mFINIQUITO.Conceptos(clave.Trim).Captura = dr("captura")
                    mFINIQUITO.Conceptos(clave.Trim).Exento = dr("exento")
                    mFINIQUITO.Conceptos(clave.Trim).Gravado = dr("gravado")


                    ' Accepting the changes clears the change tracking, so the next dialog is
                    ' compared only against its own edits.
                    dtConceptos.AcceptChanges()

                    ' The settlement is marked "NO" and printing is disabled, and the change
                    ' legend appears, until the settlement is calculated again. Unlike deletion,
                    ' this handler does not write the detail here.
                    CLS_FINIQUITO.MarcaFiniquito(mFINIQUITO.Id, "NO")
                    btnImprimir1.Enabled = False 'se hizo ajuste y debe de calcular el finiquito nuevamente para imprimir
                    Label26.Visible = True
                End If


            Catch ex As Exception
                MessageBox.Show("btnAgregarConcepto_Click : " & ex.Message)
            End Try
        End Sub

        Private Sub btnEliminarConcepto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEliminarConcepto.Click

            Try
                ' Column 1 of the current grid row holds the concept key. An empty grid has no
                ' valid current row, and that error is reported by the Catch.
                Dim clave As String = dgDatos.Item(dgDatos.CurrentRowIndex, 1)

                Dim dtConceptos As DataTable
                Dim drArray() As DataRow

                clave = clave.Trim

                dtConceptos = dgDatos.DataSource
                drArray = dtConceptos.Select("CLAVE_CONCEPTO='" & clave & "'")
                If drArray.Length > 0 Then
                    ' The row leaves the grid table, and the concept's captured values and total
                    ' are zeroed in mFINIQUITO rather than being removed from it.
                    dtConceptos.Rows.Remove(drArray(0))
                    mFINIQUITO.Conceptos(clave).Cap1 = 0
                    mFINIQUITO.Conceptos(clave).Cap2 = 0
                    mFINIQUITO.Conceptos(clave).Cap3 = 0
                    mFINIQUITO.Conceptos(clave).Total = 0
                    ' Under one specific form key the deleted concept stays flagged as captured;
                    ' every other key clears the flag.
                    Select Case gPARAMS02.ClaveFormulario.ToUpper.Trim
                        Case "HYATTRM"
                            mFINIQUITO.Conceptos(clave).Capturado = True
                        Case Else
                            mFINIQUITO.Conceptos(clave).Capturado = False
                    End Select

                    CLS_FINIQUITO.MarcaFiniquito(mFINIQUITO.Id, "NO")
                    Label26.Visible = True
                    btnImprimir1.Enabled = False 'se hizo ajuste y debe de calcular el finiquito nuevamente para imprimir

                    _descripcion = "FINIQUITOS " &
                   "Operacion : BORRA CONCEPTO "
                    _descripcion += ", ID : " & mFINIQUITO.Id
                    _descripcion += ", Trabajador : " & txtClaveTrabajador.Text.Trim
                    _descripcion += ", Concepto : " & clave.Trim

                    CreaBitacora()

                    ' Deletion writes the detail at once, after the audit entry, whereas an added
                    ' concept only changes memory until the next save.
                    mFINIQUITO.UpdateFiniquitoDetalle()
                End If

            Catch ex As Exception
                MessageBox.Show("btnEliminarConcepto_Click : " & ex.Message)
            End Try

        End Sub
    End Class

End Namespace
