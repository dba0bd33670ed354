' Records audit-log entries for worker operations and checks the integrated daily salary against
' the daily salary. It also confirms payroll-type changes that would delete an existing payroll,
' loads the career combo from the selected schooling level, and manages 18 document buttons, each
' with a file and a print variant. Form fields carry the shared state: _modo_operacion picks the
' logged operation, lValidando blocks re-entry during salary validation, _aplica_validacion lets
' code change the payroll combo without re-running its checks, and mTRABAJADOR holds the
' per-document image counters. The document flow runs from checkbox to enabled buttons, then to
' the NC770010 dialog, then reloads requirements and recolors the buttons.
Imports LORVAVEX.ESPIRIT.CAPTURAS.CLS_GENERAL
Imports System.Data.SqlClient
Imports Procnasa
Imports System.Convert
Imports CVUtilerias


Imports MINETRA.LIB.MODULOS
Imports MINETRA.LIB
Imports MINETRA.UI.CONTROLES


Imports MINETRA.LIB.RDB.BDW.INTERFACE

Imports MINETRA.LIB.RDB.BDW.CLASSES

Imports LORVAVEX.ESPIRIT.CAPTURAS.DAC_GRUPO_CUENTA

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC100010
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Builds one comma-separated description of the worker data on screen and inserts it as an
    ''' audit row through CLS_PARAMETROS. Any exception is shown in a message box and not rethrown,
    ''' so a failed log insert never stops the caller.
    ''' </summary>
    Private Sub CreaBitacora()


        Try
            '*************
            '*Se crea BITACORA de LA FORMA 
            '*************
            Dim DB As New CLS_PARAMETROS
            Dim Observaciones As String
            Dim vOperacion As String
            ' Maps the mode letter to a label: "A" gives ALTA, "M" gives MODIFICACION, "R" gives
            ' REINGRESO, and any other value, including an empty one, gives CONSULTA.
            If _modo_operacion = "A" Then
                vOperacion = "ALTA"
            ElseIf _modo_operacion = "M" Then

                vOperacion = "MODIFICACION"
            ElseIf _modo_operacion = "R" Then

                vOperacion = "REINGRESO"
            Else

                vOperacion = "CONSULTA"
            End If
            Observaciones = "ABC TRABAJADORES, Operacion: " & vOperacion
            ' The active flag comes from whether the status picture is visible, not from a stored
            ' data value.
            Observaciones = Observaciones & ", Activo: " & IIf(picEstatusActivo.Visible = True, "SI", "NO")
            Observaciones = Observaciones & ", Trabajador: " & Me.txtClaveTrabajador.Text.Trim
            Observaciones = Observaciones & ", Empresa : " & Me.txtCompania.Text.Trim
            Observaciones = Observaciones & ", Sucursal : " & Me.txtSucursal.Text.Trim
            Observaciones = Observaciones & ", Departamento : " & Me.txtDepto.Text.Trim
            Observaciones = Observaciones & ", Puesto : " & Me.txtPuesto.Text.Trim
            Observaciones = Observaciones & ", Sueldo Diario : " & Me.txtSueldoDiario.Text.Trim
            Observaciones = Observaciones & ", Sueldo Variable : " & Me.txtSueldoVariable.Text.Trim
            Observaciones = Observaciones & ", Sueldo Integrado : " & Me.txtSueldoIntegrado.Text.Trim
            Observaciones = Observaciones & ", Sueldo Mensual : " & Me.txtSueldoMensual.Text.Trim
            Observaciones = Observaciones & ", Tipo Nomina : " & Me.cmbTipoNomina.Text.Trim
            Observaciones = Observaciones & ", Tipo Pago : " & Me.cmbTipoPago.Text.Trim
            Observaciones = Observaciones & ", Omite Calculo : " & Me.cmbOmiteCalculo.Text.Trim
            Observaciones = Observaciones & ", Calcula Nomina : " & Me.cmbCalcularNomina.Text.Trim
            Observaciones = Observaciones & ", Derecho PTU : " & Me.cmbDerechoPTU.Text.Trim
            Observaciones = Observaciones & ", Cuota Sindical : " & Me.cmbCuotaSindical.Text.Trim
            Observaciones = Observaciones & ", Tipo Contratacion : " & Me.cmbTipoContrato.Text.Trim
            ' The original supervisor comes from a field captured earlier. The current one is the
            ' combo's SelectedValue, which the & operator turns into an empty string when nothing
            ' is selected.
            Observaciones = Observaciones & ", Supervisor Original : " & Me._CveSupervisorAntes.Trim
            Observaciones = Observaciones & ", Supervisor Actual : " & cmbSupervisores.SelectedValue
            Observaciones = Observaciones & ", Requisicion Personal : " & IIf(chkReqPersonal.Checked = True, "SI", "NO")
            Observaciones = Observaciones & ", Turno Nom. " & txtTurno.Text.Trim
            Observaciones = Observaciones & ", Turno Act. " & txtTurnoActual.Text.Trim
            ' The seniority-respect flag is only logged for a reingreso, the only mode where that
            ' checkbox is relevant here.
            If _modo_operacion = "R" Then
                Observaciones = Observaciones & ", Respeto Antiguedad " & IIf(chkResAnt.Checked = True, "SI", "NO")
            End If

            ' Keeps at most the first 4000 characters, so a 4200-character description loses its
            ' last 200 and shorter text is unchanged.
            Observaciones = Mid(Observaciones, 1, 4000)

            With DB
                ' Date and time are stored separately; the time uses a 24-hour pattern, so 2:05:09
                ' PM is logged as "14:05:09".
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(System.DateTime.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim 'usuario con que se logeo al sistema
                ' The executing program's path plus the form name identifies where the entry came
                ' from.
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = Observaciones
                ' The machine name is read from the COMPUTERNAME environment variable; if that
                ' variable is absent, Environ returns an empty string.
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Writes the audit row for a termination followed by re-entry because the employer
    ''' registration changed. The origin branch is read from txtSucursal.Tag and the destination
    ''' from its Text, so the caller must have stored the origin in Tag first.
    ''' </summary>
    Private Sub CreaBitacora2()


        Try
            '*************
            '*Se crea BITACORA CUANDO ES BAJA-REINGRESO POR CAMBIO R. PATRONAL
            '*************
            Dim DB As New CLS_PARAMETROS
            Dim Observaciones As String

            Observaciones = "ABC TRABAJADORES, Operacion: BAJA-REINGRESO POR CAMBIO REGISTRO PATRONAL"
            Observaciones = Observaciones & ", Empresa : " & Me.txtCompania.Text.Trim
            Observaciones = Observaciones & ", Trabajador: " & Me.txtClaveTrabajador.Text.Trim
            ' If Tag is Nothing, ToString throws; the Catch below reports that in a message box
            ' and no row is inserted.
            Observaciones = Observaciones & ", Sucursal Origen : " & Me.txtSucursal.Tag.ToString.Trim
            Observaciones = Observaciones & ", Sucursal Destino : " & Me.txtSucursal.Text.Trim

            ' Same 4000-character cap as CreaBitacora.
            Observaciones = Mid(Observaciones, 1, 4000)

            With DB
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(System.DateTime.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim 'usuario con que se logeo al sistema
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = Observaciones
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With
        Catch ex As Exception
            MessageBox.Show("CreaBitacora2 : " & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Showing a message box moves focus, which can raise LostFocus again. The lValidando flag
    ''' makes any such nested call return immediately.
    ''' </summary>
    Private Sub txtSueldoIntegrado_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSueldoIntegrado.LostFocus

        Dim _sd As Double
        Dim _si As Double
        If lValidando Then Exit Sub
        lValidando = True

        ' An empty box counts as 0. Non-numeric text makes Double.Parse throw, and this handler
        ' has no Try to catch it.
        If Me.txtSueldoDiario.Text.Trim <> String.Empty Then
            _sd = Double.Parse(Me.txtSueldoDiario.Text.Trim)
        Else
            _sd = 0
        End If
        If Me.txtSueldoIntegrado.Text.Trim <> String.Empty Then
            _si = Double.Parse(Me.txtSueldoIntegrado.Text.Trim)
        Else
            _si = 0
        End If
        ' The integrated salary must be strictly greater than the daily salary unless _EsTopado is
        ' True. For example, daily 300 with integrated 300 is rejected and reset to "0", while
        ' integrated 320 is accepted.
        If _si <= _sd And _EsTopado = False Then
            MessageBox.Show("Sueldo Integrado No Puede Ser Menor o Igual Salario Diario", _
                   "Presione el botón para continuar", _
                   MessageBoxButtons.OK, _
                   MessageBoxIcon.Error)

            Me.txtSueldoIntegrado.Text = "0"
            ' BeginInvoke delays clearing the flag until queued messages are processed. This way,
            ' the focus events caused by the message box still see lValidando = True and are
            ' ignored.
            BeginInvoke(New MethodInvoker(Sub() lValidando = False))
            Exit Sub
        End If
        ' The Infonavit salary copies the integrated salary only when the value passes the check.
        Me.txtSueldoInfonavit.Text = Me.txtSueldoIntegrado.Text
        BeginInvoke(New MethodInvoker(Sub() lValidando = False))
    End Sub
    ''' <summary>
    ''' The payroll-type change is only questioned when all of these hold: lContinua is True,
    ''' _aplica_validacion is "S", the mode is not ALTA, the new value differs from
    ''' _TipoNominaActual, and ABCBuscaNomina reports "SI" for an existing payroll under the current
    ''' type.
    ''' </summary>
    Private Sub cmbTipoNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoNomina.SelectedIndexChanged

        If lContinua = True Then
            If _aplica_validacion = "S" Then
                If _modo_operacion <> "A" Then
                    If _TipoNominaActual <> Me.cmbTipoNomina.SelectedValue Then
                        If CLS_GENERAL.ABCBuscaNomina(Me.txtCompania.Text.Trim, Me.txtClaveTrabajador.Text.Trim, _TipoNominaActual.Trim) = "SI" Then
                            If MessageBox.Show("Al cambiar tipo de nomina, se borrara la nomina existente" & Chr(13) & Chr(10) & " " & Chr(13) & Chr(10) & "Desea borrar la nomina ...", _
                            "Cambio de Nomina", _
                            MessageBoxButtons.YesNo, _
                            MessageBoxIcon.Exclamation, _
                            MessageBoxDefaultButton.Button1) = _
                            DialogResult.Yes Then
                                ' Answering Yes deletes the payroll stored under the previous type
                                ' and keeps the newly selected type in the combo.
                                CLS_GENERAL.ABCBorraNomina(Me.txtCompania.Text.Trim, Me.txtClaveTrabajador.Text.Trim, _TipoNominaActual.Trim)
                                MessageBox.Show("Nomina borrada satisfactoriamente", _
                                                "Cambio de Nomina", _
                                                MessageBoxButtons.OK, _
                                                MessageBoxIcon.Information, _
                                                MessageBoxDefaultButton.Button1)
                                ' Returning here skips the revert below; _TipoNominaActual is not
                                ' changed in this handler.
                                Exit Sub
                            End If
                            ' Answering No restores the previous value held in the combo's Tag.
                            ' Setting _aplica_validacion to "N" first makes the
                            ' SelectedIndexChanged raised by that assignment skip the whole check,
                            ' and it is set back to "S" afterwards.
                            _aplica_validacion = "N"
                            Me.cmbTipoNomina.SelectedValue = Me.cmbTipoNomina.Tag
                            _aplica_validacion = "S"
                        End If
                    End If
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Loads the academic-grade catalog for the selected schooling level, passing an empty string
    ''' when nothing is selected. The career combo is enabled and bound (text "descripcion", value
    ''' "clave") only when the catalog returns at least one row.
    ''' </summary>
    Private Sub FiltraNiveles()
        dtGRADO = CLS_GENERAL.GetCatGradoAcademico(If(Me.cmbEscolaridad.SelectedValue, ""), "")
        If Not dtGRADO Is Nothing Then
            If dtGRADO.Rows.Count > 0 Then
                Me.cmbCarrera.Enabled = True
                Me.cmbCarrera.DataSource = dtGRADO
                Me.cmbCarrera.DisplayMember = "descripcion"
                Me.cmbCarrera.ValueMember = "clave"
            Else
                ' An empty result and a Nothing result are handled the same way: the combo is
                ' disabled and unbound, so it shows no stale options.
                Me.cmbCarrera.Enabled = False
                Me.cmbCarrera.DataSource = Nothing
            End If
        Else
            Me.cmbCarrera.Enabled = False
            Me.cmbCarrera.DataSource = Nothing
        End If
    End Sub
    ''' <summary>
    ''' One handler serves all 18 file buttons. It finds the clicked button by reference comparison
    ''' to get its number from 1 to 18 and its document title; for example, btnFile3 gives 3 and
    ''' "CREDENCIAL DE ELECTOR".
    ''' </summary>
    Private Sub btnFile1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFile1.Click, _
    btnFile2.Click, _
    btnFile3.Click, _
    btnFile4.Click, _
    btnFile5.Click, _
    btnFile6.Click, _
    btnFile7.Click, _
    btnFile8.Click, _
    btnFile9.Click, _
    btnFile10.Click, _
    btnFile11.Click, _
    btnFile12.Click, _
    btnFile13.Click, _
    btnFile14.Click, _
    btnFile15.Click, _
    btnFile16.Click, _
    btnFile17.Click, _
    btnFile18.Click

        Dim i, Index As Integer
        Dim Titulo As String
        Dim NC As LORVAVEX.ESPIRIT.CAPTURAS.NC770010
        ' If the sender matched none of the branches, Index would stay 0 and Titulo Nothing; the
        ' Handles list only wires these 18 buttons.
        If sender Is btnFile1 Then
            Index = 1
            Titulo = "ACTA DE NACIMIENTO"
        ElseIf sender Is btnFile2 Then
            Index = 2
            Titulo = "COMPROBANTE DE DOMICILIO"
        ElseIf sender Is btnFile3 Then
            Index = 3
            Titulo = "CREDENCIAL DE ELECTOR"
        ElseIf sender Is btnFile4 Then
            Index = 4
            Titulo = "CONSTANCIA DE ESTUDIOS"
        ElseIf sender Is btnFile5 Then
            Index = 5
            Titulo = "HOJA DE IMSS"
        ElseIf sender Is btnFile6 Then
            Index = 6
            Titulo = "CEDULA C.U.R.P."
        ElseIf sender Is btnFile7 Then
            Index = 7
            Titulo = "CEDULA R.F.C."
        ElseIf sender Is btnFile8 Then
            Index = 8
            Titulo = "FOTOS"
        ElseIf sender Is btnFile9 Then
            Index = 9
            Titulo = "HOJA RETENSION INFONAVIT"
        ElseIf sender Is btnFile10 Then
            Index = 10
            Titulo = "CONSTANCIAS LABORALES"
        ElseIf sender Is btnFile11 Then
            Index = 11
            Titulo = "INDUCCION AL PUESTO"
        ElseIf sender Is btnFile12 Then
            Index = 12
            Titulo = "POLIZA DE SEGURO DE VIDA"
        ElseIf sender Is btnFile13 Then
            Index = 13
            Titulo = "TARJETA DE SALUD"
        ElseIf sender Is btnFile14 Then
            Index = 14
            Titulo = "ORDEN DE LA CROC"
        ElseIf sender Is btnFile15 Then
            Index = 15
            Titulo = "ANTECEDENTES NO PENALES"
        ElseIf sender Is btnFile16 Then
            Index = 16
            Titulo = "CARTILLA MILITAR"
        ElseIf sender Is btnFile17 Then
            Index = 17
            Titulo = "LICENCIA DE MANEJO"
        ElseIf sender Is btnFile18 Then
            Index = 18
            Titulo = "PRUEBA DE NO GRAVIDEZ"
        End If

        ' The document dialog receives the field number, title, worker key and company key. It is
        ' shown modally, then disposed explicitly, because a form shown with ShowDialog is not
        ' disposed when it closes.
        NC = New LORVAVEX.ESPIRIT.CAPTURAS.NC770010
        With NC
            .NumCampo = Index
            .Descripcion = Titulo
            .Cvetrab = Me.txtClaveTrabajador.Text.Trim
            .Cveempresa = Me.txtCompania.Text.Trim
            .ShowDialog()
            .Dispose()
        End With
        ' Reloads the worker's contract-requirement data into mTRABAJADOR before recoloring, so
        ' the colors reflect any file just saved in the dialog.
        mTRABAJADOR.GetTrabajadorRequisitosContratacion(Me.txtCompania.Text.Trim)
        ValidaBotonesExiste()
    End Sub
    ''' <summary>
    ''' One handler for all 18 document checkboxes; any toggle recomputes the enabled state of every
    ''' document button.
    ''' </summary>
    Private Sub cbActa_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbActa.CheckedChanged, _
    cbComprobante.CheckedChanged, _
    cbConstancia.CheckedChanged, _
    cbImss.CheckedChanged, _
    cbCurp.CheckedChanged, _
    cbRfc.CheckedChanged, _
    cbFotos.CheckedChanged, _
    cbTarjeta.CheckedChanged, _
    cbCroc.CheckedChanged, _
    cbAntecedentes.CheckedChanged, _
    cbCartilla.CheckedChanged, _
    cbLicencia.CheckedChanged, _
    cbCredencial.CheckedChanged, _
    cbRetencion.CheckedChanged, _
    cbLaborales.CheckedChanged, _
    cbNogravidez.CheckedChanged, _
    cbInduccion.CheckedChanged, _
    cbPoliza.CheckedChanged
        ValidaBotonesHabiles()
    End Sub
    ''' <summary>
    ''' Enables each file button and its matching print button only while that document's checkbox
    ''' is checked. The pairing follows the numbering in btnFile1_Click, for example button 9 with
    ''' cbRetencion.
    ''' </summary>
    Private Sub ValidaBotonesHabiles()

        btnFile1.Enabled = cbActa.Checked
        btnFile2.Enabled = cbComprobante.Checked
        btnFile3.Enabled = cbCredencial.Checked
        btnFile4.Enabled = cbConstancia.Checked
        btnFile5.Enabled = cbImss.Checked
        btnFile6.Enabled = cbCurp.Checked
        btnFile7.Enabled = cbRfc.Checked
        btnFile8.Enabled = cbFotos.Checked
        btnFile9.Enabled = cbRetencion.Checked
        btnFile10.Enabled = cbLaborales.Checked
        btnFile11.Enabled = cbInduccion.Checked
        btnFile12.Enabled = cbPoliza.Checked
        btnFile13.Enabled = cbTarjeta.Checked
        btnFile14.Enabled = cbCroc.Checked
        btnFile15.Enabled = cbAntecedentes.Checked
        btnFile16.Enabled = cbCartilla.Checked
        btnFile17.Enabled = cbLicencia.Checked
        btnFile18.Enabled = cbNogravidez.Checked

        ' Print buttons use the same checkbox-to-number mapping as the file buttons, so each pair
        ' always shares one enabled state.
        btnImp1.Enabled = cbActa.Checked
        btnImp2.Enabled = cbComprobante.Checked
        btnImp3.Enabled = cbCredencial.Checked
        btnImp4.Enabled = cbConstancia.Checked
        btnImp5.Enabled = cbImss.Checked
        btnImp6.Enabled = cbCurp.Checked
        btnImp7.Enabled = cbRfc.Checked
        btnImp8.Enabled = cbFotos.Checked
        btnImp9.Enabled = cbRetencion.Checked
        btnImp10.Enabled = cbLaborales.Checked
        btnImp11.Enabled = cbInduccion.Checked
        btnImp12.Enabled = cbPoliza.Checked
        btnImp13.Enabled = cbTarjeta.Checked
        btnImp14.Enabled = cbCroc.Checked
        btnImp15.Enabled = cbAntecedentes.Checked
        btnImp16.Enabled = cbCartilla.Checked
        btnImp17.Enabled = cbLicencia.Checked
        btnImp18.Enabled = cbNogravidez.Checked

    End Sub

    ''' <summary>
    ''' Colors each file/print pair lime when the matching img_ value on mTRABAJADOR is nonzero, and
    ''' the default control color otherwise. Color and Enabled are set separately, so a button can
    ''' be lime while disabled.
    ''' </summary>
    Private Sub ValidaBotonesExiste()
        btnFile1.BackColor = IIf(mTRABAJADOR.img_Acta <> 0, Color.Lime, SystemColors.Control)
        btnFile2.BackColor = IIf(mTRABAJADOR.img_Comprobante_dom <> 0, Color.Lime, SystemColors.Control)
        btnFile3.BackColor = IIf(mTRABAJADOR.img_Cred_elector <> 0, Color.Lime, SystemColors.Control)
        btnFile4.BackColor = IIf(mTRABAJADOR.img_Cons_estudios <> 0, Color.Lime, SystemColors.Control)
        btnFile5.BackColor = IIf(mTRABAJADOR.img_Imss <> 0, Color.Lime, SystemColors.Control)
        btnFile6.BackColor = IIf(mTRABAJADOR.img_Curp <> 0, Color.Lime, SystemColors.Control)
        btnFile7.BackColor = IIf(mTRABAJADOR.img_Rfc <> 0, Color.Lime, SystemColors.Control)
        btnFile8.BackColor = IIf(mTRABAJADOR.img_fotos <> 0, Color.Lime, SystemColors.Control)
        btnFile9.BackColor = IIf(mTRABAJADOR.img_Retencion <> 0, Color.Lime, SystemColors.Control)
        btnFile10.BackColor = IIf(mTRABAJADOR.img_Laborales <> 0, Color.Lime, SystemColors.Control)
        btnFile11.BackColor = IIf(mTRABAJADOR.img_Induccion <> 0, Color.Lime, SystemColors.Control)
        btnFile12.BackColor = IIf(mTRABAJADOR.img_Poliza <> 0, Color.Lime, SystemColors.Control)
        btnFile13.BackColor = IIf(mTRABAJADOR.img_Tarjeta_salud <> 0, Color.Lime, SystemColors.Control)
        btnFile14.BackColor = IIf(mTRABAJADOR.img_Croc <> 0, Color.Lime, SystemColors.Control)
        btnFile15.BackColor = IIf(mTRABAJADOR.img_Antecedentes <> 0, Color.Lime, SystemColors.Control)
        btnFile16.BackColor = IIf(mTRABAJADOR.img_Cartilla <> 0, Color.Lime, SystemColors.Control)
        btnFile17.BackColor = IIf(mTRABAJADOR.img_Licencia_manejo <> 0, Color.Lime, SystemColors.Control)
        btnFile18.BackColor = IIf(mTRABAJADOR.img_Nogravidez <> 0, Color.Lime, SystemColors.Control)
        ' The print buttons repeat the same counters in the same order, so a pair is always
        ' colored alike.
        btnImp1.BackColor = IIf(mTRABAJADOR.img_Acta <> 0, Color.Lime, SystemColors.Control)
        btnImp2.BackColor = IIf(mTRABAJADOR.img_Comprobante_dom <> 0, Color.Lime, SystemColors.Control)
        btnImp3.BackColor = IIf(mTRABAJADOR.img_Cred_elector <> 0, Color.Lime, SystemColors.Control)
        btnImp4.BackColor = IIf(mTRABAJADOR.img_Cons_estudios <> 0, Color.Lime, SystemColors.Control)
        btnImp5.BackColor = IIf(mTRABAJADOR.img_Imss <> 0, Color.Lime, SystemColors.Control)
        btnImp6.BackColor = IIf(mTRABAJADOR.img_Curp <> 0, Color.Lime, SystemColors.Control)
        btnImp7.BackColor = IIf(mTRABAJADOR.img_Rfc <> 0, Color.Lime, SystemColors.Control)
        btnImp8.BackColor = IIf(mTRABAJADOR.img_fotos <> 0, Color.Lime, SystemColors.Control)
        btnImp9.BackColor = IIf(mTRABAJADOR.img_Retencion <> 0, Color.Lime, SystemColors.Control)
        btnImp10.BackColor = IIf(mTRABAJADOR.img_Laborales <> 0, Color.Lime, SystemColors.Control)
        btnImp11.BackColor = IIf(mTRABAJADOR.img_Induccion <> 0, Color.Lime, SystemColors.Control)
        btnImp12.BackColor = IIf(mTRABAJADOR.img_Poliza <> 0, Color.Lime, SystemColors.Control)
        btnImp13.BackColor = IIf(mTRABAJADOR.img_Tarjeta_salud <> 0, Color.Lime, SystemColors.Control)
        btnImp14.BackColor = IIf(mTRABAJADOR.img_Croc <> 0, Color.Lime, SystemColors.Control)
        btnImp15.BackColor = IIf(mTRABAJADOR.img_Antecedentes <> 0, Color.Lime, SystemColors.Control)
        btnImp16.BackColor = IIf(mTRABAJADOR.img_Cartilla <> 0, Color.Lime, SystemColors.Control)
        btnImp17.BackColor = IIf(mTRABAJADOR.img_Licencia_manejo <> 0, Color.Lime, SystemColors.Control)
        btnImp18.BackColor = IIf(mTRABAJADOR.img_Nogravidez <> 0, Color.Lime, SystemColors.Control)

    End Sub


End Class
End Namespace
