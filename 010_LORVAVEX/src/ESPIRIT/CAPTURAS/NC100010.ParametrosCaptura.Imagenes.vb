' Worker capture form logic: it loads system parameters, fills state and municipality from a
' postal code, computes a seniority factor, opens a report for one of 18 stored document images,
' checks shift codes and bank account numbers when fields lose focus, and enforces each company's
' capture schedule. Two form flags are shared by the handlers. lContinua is cleared while code
' changes controls or opens help, so dependent handlers skip their work. lValidando blocks a
' LostFocus check from re-entering itself while its message box is showing. When the selected
' company changes, TomaPropiedadesEmpresa runs, then ValidaParametrosCaptura, which can lock the
' form or set the application date for the current mode.
Imports LORVAVEX.ESPIRIT.CLASES
Imports LORVAVEX.DATOS

Imports System.Data

Imports CrystalDecisions.CrystalReports.Engine

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC100010
    Inherits System.Windows.Forms.Form

#Region "CLASES"
#End Region



    ''' <summary>
    ''' The company and branch keys must be assigned before LoadParametrosSistema2 is called,
    ''' because the load uses them. The operation mode is checked only after that load.
    ''' </summary>
    Private Sub CargaParametrosSistema()
        '---
        mPARAMETROS.ClaveCompania = txtCompania.Text.Trim
        mPARAMETROS.ClaveSucursal = txtSucursal.Text.Trim
        mPARAMETROS.LoadParametrosSistema2()
        ValidaModoOperacion()
    End Sub



    Private Sub ValidaModoOperacion()
        ' Only the first character of the operation mode is compared here. Any mode starting with
        ' "B" turns the label dark red.
        If Mid(mPARAMETROS.Modo_Operacion, 1, 1) = "B" Then
            Label104.ForeColor = Color.DarkRed
        End If
    End Sub

    Private Sub TomaCodigoPostal()
        Dim dt1 As DataTable
        Dim cp As Integer
        ' Empty or non-numeric text skips the lookup entirely and leaves the state and
        ' municipality as they were. For example, "06700" parses to 6700.
        If (txtCP.Text.Trim <> String.Empty) AndAlso Integer.TryParse(txtCP.Text.Trim, cp) Then
            dt1 = mTRABAJADOR.GetCodigosPostales(cp)
            ' When the lookup returns several rows, only the first one is used. When it returns no
            ' rows, the current state and municipality are kept.
            If ((Not dt1 Is Nothing) AndAlso (dt1.Rows.Count > 0)) Then
                Me.cmbEstado.SelectedValue = dt1.Rows(0).Item("abreviacion")
                Me.txtMunicipio.Text = dt1.Rows(0).Item("desmun").trim
            End If
        End If
    End Sub

    Private Sub txtCP_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCP.LostFocus
        TomaCodigoPostal()
    End Sub


    Private Sub cmbCambioPuesto_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCambioPuesto.SelectedIndexChanged
        '-
        If (Me.cmbCambioPuesto.Visible) Then
            ' Only the value "AA" shows the seniority date field. Choosing any other value does
            ' not hide it again.
            If (CStr(Me.cmbCambioPuesto.SelectedValue).Trim = "AA") Then
                Me.mskFechaAntiguedad.Visible = True
                Me.lblFecAntiguedad.Visible = True
            End If
        End If
    End Sub

    Private Sub mskFechaAntiguedad_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles mskFechaAntiguedad.LostFocus
        Dim dias As Double
        ' Text that is not a valid date leaves the previous factor on the label.
        If Not IsDate(mskFechaAntiguedad.Text.Trim) Then Exit Sub
        dias = DateDiff(DateInterval.Day, CDate(mskFechaAntiguedad.Text.Trim), Date.Now())
        ' Integer division of whole days by 365 truncates toward zero, and then one is added. For
        ' example, 800 days gives 800\365 = 2, plus 1 = 3. A date 10 days in the future gives
        ' -10\365 = 0, plus 1 = 1. A date 400 days ahead gives -1 + 1 = 0.
        dias = CLng(dias) \ 365 + 1
        ' Clamps the factor so the label never shows a negative value.
        dias = IIf(dias >= 0, dias, 0)
        lblAntFactor.Text = dias.ToString
        Exit Sub
    End Sub


    Private Sub cmbCalcularNomina_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbCalcularNomina.SelectedIndexChanged
        ' The prompt appears only when the user changes the selection in modify mode, not when
        ' code fills the combo, and only when index 0 is chosen. The removal call runs only after
        ' the user answers Yes.
        If (lContinua) Then
            If (Me.ModoOperacion = "M") Then
                If (Me.cmbCalcularNomina.SelectedIndex = 0) Then
                    If MessageBox.Show("Desea Borrar al Empleado del Periodo Actual ?", "ABC-Trabajadores", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        CLS_TRABAJADOR.BorraTrabajadorKardexNomina(Me.txtCompania.Text.Trim, Me.cmbTipoNomina.SelectedValue, Me.txtClaveTrabajador.Text.Trim)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' The company properties are applied first, because they may lock the form. A new worker
        ' key is generated afterwards.
        If (lContinua) Then
            TomaPropiedadesEmpresa()
            '-
            ClaveNuevaAlta()
        End If
    End Sub

    Private Sub ClaveNuevaAlta()
        Dim companiaByEmpresa As String
        ' A new key is requested only in add mode "A". It is based on the company value currently
        ' selected in the company combo.
        If (_modo_operacion = "A") Then
            companiaByEmpresa = CType(Me.cmbEmpresa.SelectedValue, String)
            Me.txtClaveTrabajador.Text = IIf(_modo_operacion = "A", CLS_TRABAJADOR.GetNextClaveTrabajadorByEmpresa(companiaByEmpresa.Trim), "")
        End If
    End Sub

#Region "IMAGENES"

    ''' <summary>
    ''' One handler serves all 18 print buttons. The sender chooses the image field name and its
    ''' title, and both are passed to the report with the worker key.
    ''' </summary>
    Private Sub btnImp1_Click(sender As Object, e As EventArgs) Handles btnImp1.Click, btnImp18.Click, btnImp17.Click, btnImp16.Click, btnImp15.Click, btnImp14.Click, btnImp13.Click, btnImp12.Click, btnImp11.Click, btnImp10.Click, btnImp9.Click, btnImp8.Click, btnImp7.Click, btnImp6.Click, btnImp5.Click, btnImp4.Click, btnImp3.Click, btnImp2.Click
        Dim descripcion As String
        Dim campo As String
        Dim Rpt As RPT_IMAGEN_DOCUMENTOS
        If (sender Is btnImp1) Then
            descripcion = "ACTA DE NACIMIENTO"
            campo = "img_acta"
        ElseIf (sender Is btnImp2) Then
            descripcion = "COMPROBANTE DE DOMICILIO"
            campo = "img_comprobante_dom"
        ElseIf (sender Is btnImp3) Then
            descripcion = "CREDENCIAL DE ELECTOR"
            campo = "img_cred_elector"
        ElseIf (sender Is btnImp4) Then
            descripcion = "CONSTANCIA DE ESTUDIOS"
            campo = "img_cons_estudios"
        ElseIf (sender Is btnImp5) Then
            descripcion = "HOJA DE IMSS"
            campo = "img_imss"
        ElseIf (sender Is btnImp6) Then
            descripcion = "CEDULA C.U.R.P."
            campo = "img_curp"
        ElseIf (sender Is btnImp7) Then
            descripcion = "CEDULA R.F.C."
            campo = "img_rfc"
        ElseIf (sender Is btnImp8) Then
            descripcion = "FOTOS"
            campo = "img_fotos"
        ElseIf (sender Is btnImp9) Then
            descripcion = "HOJA RETENSION INFONAVIT"
            campo = "img_retencion"
        ElseIf (sender Is btnImp10) Then
            descripcion = "CONSTANCIAS LABORALES"
            campo = "img_laborales"
        ElseIf (sender Is btnImp11) Then
            descripcion = "INDUCCION AL PUESTO"
            campo = "img_induccion"
        ElseIf (sender Is btnImp12) Then
            descripcion = "POLIZA DE SEGURO DE VIDA"
            campo = "img_poliza"
        ElseIf (sender Is btnImp13) Then
            descripcion = "TARJETA DE SALUD"
            campo = "img_tarjeta_salud"
        ElseIf (sender Is btnImp14) Then
            descripcion = "ORDEN DE LA CROC"
            campo = "img_croc"
        ElseIf (sender Is btnImp15) Then
            descripcion = "ANTECEDENTES NO PENALES"
            campo = "img_antecedentes"
        ElseIf (sender Is btnImp16) Then
            descripcion = "CARTILLA MILITAR"
            campo = "img_cartilla"
        ElseIf (sender Is btnImp17) Then
            descripcion = "LICENCIA DE MANEJO"
            campo = "img_licencia_manejo"
        ElseIf (sender Is btnImp18) Then
            descripcion = "PRUEBA DE NO GRAVIDEZ"
            campo = "img_nogravidez"
        End If
        '------------------------------------------------------------------------------------------------------
        Cursor.Current = Cursors.WaitCursor
        '------------------------------------------------------------------------------------------------------
        '-
        Rpt = New RPT_IMAGEN_DOCUMENTOS
        ' Logon is applied to the report before its parameters are set and before it is attached
        ' to the viewer.
        Dim frm = New CR_VISOR
        frm.ReporteLogon(Rpt)
        '----------------------------------------------------------------------------------------------------
        Rpt.SetParameterValue("@CLAVE_TRABAJADOR", Me.txtClaveTrabajador.Text.Trim)
        Rpt.SetParameterValue("@CAMPO", campo.Trim)
        Rpt.SetParameterValue("@DESCRIPCION", descripcion.Trim)
        frm.crvVisor.ReportSource = Rpt
        ' The viewer is shown modally. Because of that, the form and the report are released only
        ' after the user closes it.
        frm.ShowDialog()
        frm.Dispose()
        Rpt.Close()
        Rpt.Dispose()

    End Sub

#End Region

#Region "AYUDA TURNOS ACTUAL LAPSO"

    Private Sub txtTurnoActual_DoubleClick(sender As Object, e As EventArgs) Handles txtTurnoActual.DoubleClick
        ' lContinua is cleared while the help runs, so handlers that check it skip validation
        ' triggered by the help's own changes. It is restored afterwards.
        lContinua = False
        ayudaTurnosActual()
        lContinua = True
    End Sub

    Private Sub txtTurnoActual_KeyDown(sender As Object, e As KeyEventArgs) Handles txtTurnoActual.KeyDown
        ' F4 opens the same shift help as a double-click.
        If (e.KeyCode = Keys.F4) Then
            lContinua = False
            ayudaTurnosActual()
            lContinua = True
        End If
    End Sub

    Private Sub txtTurnoActual_LostFocus(sender As Object, e As EventArgs) Handles txtTurnoActual.LostFocus
        ' This guard stops a second LostFocus from starting while the error box or the focus
        ' change below is still in progress.
        If lValidando Then Exit Sub
        lValidando = True
        Try
            If (lContinua) Then
                If (txtTurnoActual.Text.Trim <> String.Empty) Then
                    ' Single quotes are doubled for the DataTable.Select filter syntax. For
                    ' example, O'A becomes 'O''A'. An empty result means the shift key is not in
                    ' dtTURNOS.
                    If Me.dtTURNOS.Select("CLAVE_HORARIO='" + Me.txtTurnoActual.Text.Trim.Replace("'", "''") + "'").Length <= 0 Then
                        MessageBox.Show("Clave de Turno no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Me.txtTurnoActual.Text = ""
                        DevuelveFoco(Me.txtTurnoActual)
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtTurnoActual_LostFocus : " + ex.Message)
        End Try
        ' The flag is reset through BeginInvoke, so it clears only after the focus messages
        ' already queued have been processed.
        BeginInvoke(New MethodInvoker(Sub() lValidando = False))
    End Sub
#End Region

    Private Sub TomaPropiedadesEmpresa()
        Dim compania_aux As String
        '-
        Try
            ' The company key comes from the combo and is copied into the company box. That box is
            ' disabled, so the key can only change through the combo.
            compania_aux = Me.cmbEmpresa.SelectedValue
            '-
            Me.txtCompania.Enabled = False
            Me.txtCompania.Text = compania_aux.Trim
            Me.CompaniaLostFocus()
            Call mCATALOGOS.GetPropiedadesCatalogoCompanias(compania_aux.Trim())
            ' The schedule rules are checked only when the company's catalog properties have
            ' CC_APLICA set.
            If (mCATALOGOS.CC_APLICA) Then
                ValidaParametrosCaptura()
            End If
            Me.txtClaveTrabajador.Enabled = True
            ' Whether the worker key can be edited depends on the company's RESPETA_CVETRAB
            ' setting.
            Me.txtClaveTrabajador.Enabled = Not mCATALOGOS.RESPETA_CVETRAB
            '-
        Catch ex As Exception
            MessageBox.Show("TomaPropiedadesEmpresa : " + ex.Message)
        End Try
    End Sub

    Private Sub ValidaParametrosCaptura()
        Dim dia As String
        Dim diaSemana As String
        Dim ActualDT As DateTime
        Dim LimInf As DateTime
        Dim LimSup As DateTime
        Try
            ActualDT = Now
            ' Takes up to 20 characters from position 11 of the stored start and end values and
            ' appends them to today's date. Only that trailing part matters, so the window always
            ' falls on today.
            LimInf = CDate(Date.Now.Date & Mid(mCATALOGOS.CC_HORAINI.Trim, 11, 20))
            LimSup = CDate(Date.Now.Date & Mid(mCATALOGOS.CC_HORAFIN.Trim, 11, 20))
            '------------------------------------------------------------------------------
            dia = Date.Today.ToString("ddddd")
            dia = Mid(dia, 1, 3).ToUpper
            '------------------------------------------------------------
            If dia = "LUN" Or dia = "MON" Then
                diaSemana = "LUNES"
                _ProcedeDia = mCATALOGOS.CC_LUN
            End If
            If dia = "MAR" Or dia = "TUE" Then
                diaSemana = "MARTES"
                _ProcedeDia = mCATALOGOS.CC_MAR
            End If
            If dia = "MIÉ" Or dia = "WED" Then
                diaSemana = "MIERCOLES"
                _ProcedeDia = mCATALOGOS.CC_MIE
            End If
            If dia = "JUE" Or dia = "THU" Then
                diaSemana = "JUEVES"
                _ProcedeDia = mCATALOGOS.CC_JUE
            End If
            If dia = "VIE" Or dia = "FRI" Then
                diaSemana = "VIERNES"
                _ProcedeDia = mCATALOGOS.CC_VIE
            End If
            If dia = "SÁB" Or dia = "SAT" Then
                diaSemana = "SABADO"
                _ProcedeDia = mCATALOGOS.CC_SAB
            End If
            If dia = "DOM" Or dia = "SUN" Then
                diaSemana = "DOMINGO"
                _ProcedeDia = mCATALOGOS.CC_DOM
            End If
            '---------------------------------------------------------
            If (_ProcedeDia = False) Then
                desabilitaCapturas()
                MessageBox.Show("No se permiten capturas en dia " + diaSemana.Trim.ToUpper, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            '---------------------------------------------------------------
            If (mCATALOGOS.CC_APLICADIASIG = False) Then
                _ProcedeHora = IIf(ActualDT >= LimInf And ActualDT <= LimSup, True, False)
                If (_ProcedeHora = False) Then
                    desabilitaCapturas()
                    MessageBox.Show("Capturas fuera de Horario", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If
            '-------------------------------------------------------------------
            '----  Obtiene Fecha de Aplicación
            '-----------------------------------------------------------------------------
            Dim continuar_ As Boolean
            Dim fecha_aplicar As Date
            Dim es_festivo As Boolean
            ' When next-day application is on, the time decides the date. A time at or before the
            ' start is rejected. A time inside the window applies today. A time at or after the
            ' end applies the next day. At exactly the end time the last branch wins, so the next
            ' day is used.
            If (mCATALOGOS.CC_APLICADIASIG) Then
                If (ActualDT <= LimInf) Then
                    desabilitaCapturas()
                    MessageBox.Show("Capturas Antes de las " + Mid(mCATALOGOS.CC_HORAINI.Trim, 11, 20) + " no Proceden.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                    '----------------------------------
                End If
                If (ActualDT >= LimInf And ActualDT <= LimSup) Then
                    fecha_aplicar = ActualDT
                End If
                If (ActualDT >= LimSup) Then
                    fecha_aplicar = ActualDT.AddDays(1)
                    ' Unless weekend application is allowed, the date keeps moving forward past
                    ' Saturdays, Sundays and holidays. For example, Friday after closing gives
                    ' Saturday, then Sunday, then Monday, and if Monday is a holiday, Tuesday.
                    If (mCATALOGOS.CC_APLICAFINSEM = False) Then
                        continuar_ = True
                        Do While (continuar_)
                            es_festivo = mCATALOGOS.GetEsFestivoByFecha(fecha_aplicar.Date)
                            dia = fecha_aplicar.Date.ToString("ddddd")
                            dia = Mid(dia, 1, 3).ToUpper
                            If dia = "SÁB" Or dia = "SAT" Or dia = "DOM" Or dia = "SUN" Or es_festivo Then
                                fecha_aplicar = fecha_aplicar.AddDays(1)
                            Else
                                continuar_ = False
                            End If
                        Loop
                    End If
                End If
                ' The chosen date is written to a different field per mode: "A" uses the hire
                ' date, "R" the entry date, and "M" the modification date.
                _cc_fecha_aplicar = fecha_aplicar
                If (_modo_operacion = "A") Then
                    mskFechaAlta.Text = _cc_fecha_aplicar.ToShortDateString()
                End If
                If (_modo_operacion = "R") Then
                    mskFechaIngreso.Text = _cc_fecha_aplicar.ToShortDateString()
                End If
                If (_modo_operacion = "M") Then
                    mskFechaModificacion.Text = _cc_fecha_aplicar.ToShortDateString()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("ValidaParametrosCaptura : " + ex.Message)
        End Try
    End Sub

    Private Sub desabilitaCapturas()
        ' Besides the general field lockout, the worker key and the save, history and inventory
        ' buttons are also disabled.
        DeshabilitaCampos()
        Me.txtClaveTrabajador.Enabled = False
        Me.btnGrabar.Enabled = False
        Me.btnHistorial.Enabled = False
        Me.btnInventarioRh.Enabled = False
    End Sub

    Private Sub ValidaRegistroGrabado()
        If (_modo_operacion.Trim = "A") Then
            If (_RegistroGuardado = False) Then
            End If
        End If
    End Sub

    ''' <summary>
    ''' The emptiness check is made on txtTurno, but the lookup uses valor. When lContinua is off or
    ''' the box is empty, the result is True. If an exception occurs, control reaches End Function
    ''' and the default False is returned.
    ''' </summary>
    Private Function ValidaTurno(ByVal valor As String) As Boolean
        Dim resul As Boolean = True
        Try
            If (lContinua) Then
                If (txtTurno.Text.Trim <> String.Empty) Then
                    ' Quotes are doubled here for the same Select filter syntax as the
                    ' current-shift check.
                    If Me.dtTURNOS.Select("CLAVE_HORARIO='" + valor.Trim.Replace("'", "''") + "'").Length > 0 Then
                        resul = True
                    Else
                        MessageBox.Show("Clave de Turno no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        resul = False
                    End If
                End If
            End If
            Return resul
        Catch ex As Exception
            MessageBox.Show("ValidaTurno : " + ex.Message)
        End Try
    End Function

    Private Sub chkResAnt_CheckedChanged(sender As Object, e As EventArgs) Handles chkResAnt.CheckedChanged
        If (lContinua) Then
            ' The integrated daily wage is recalculated only when the user changes the box, not
            ' when code sets it.
            Call CalculaSalarioDiarioIntegrado()
        End If
    End Sub

    Private Sub txtCuentaBanco_LostFocus(sender As Object, e As EventArgs) Handles txtCuentaBanco.LostFocus
        If lValidando Then Exit Sub
        lValidando = True
        If (Me.txtCuentaBanco.Text.Trim <> String.Empty) Then
            ' A True result from ValidaCuentas_ is treated as a duplicate. The three account
            ' checks share this pattern and differ only in the type code: "CTA" here, "CLA" for
            ' CLABE and "TAR" for card.
            If mTRABAJADOR.ValidaCuentas_(Me.txtClaveTrabajador.Text.Trim, Me.txtCuentaBanco.Text.Trim, "CTA") Then
                MessageBox.Show("El numero de Cuenta Banco ya existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                DevuelveFoco(Me.txtCuentaBanco)
            End If
        End If
        ' As with the shift check, the guard is released only after the pending focus events have
        ' run.
        BeginInvoke(New MethodInvoker(Sub() lValidando = False))
    End Sub

    Private Sub txtCLABE_LostFocus(sender As Object, e As EventArgs) Handles txtCLABE.LostFocus
        If lValidando Then Exit Sub
        lValidando = True
        If (Me.txtCLABE.Text.Trim <> String.Empty) Then
            ' A blank CLABE box is not checked.
            If mTRABAJADOR.ValidaCuentas_(Me.txtClaveTrabajador.Text.Trim, Me.txtCLABE.Text.Trim, "CLA") Then
                MessageBox.Show("El numero de CLABE ya existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                DevuelveFoco(Me.txtCLABE)
            End If
        End If
        BeginInvoke(New MethodInvoker(Sub() lValidando = False))
    End Sub

    Private Sub txtNumTarjeta_LostFocus(sender As Object, e As EventArgs) Handles txtNumTarjeta.LostFocus
        If lValidando Then Exit Sub
        lValidando = True
        If (Me.txtNumTarjeta.Text.Trim <> String.Empty) Then
            ' A blank card number box is not checked.
            If mTRABAJADOR.ValidaCuentas_(Me.txtClaveTrabajador.Text.Trim, Me.txtNumTarjeta.Text.Trim, "TAR") Then
                MessageBox.Show("El numero de Tarjeta ya existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                DevuelveFoco(Me.txtNumTarjeta)
            End If
        End If
        BeginInvoke(New MethodInvoker(Sub() lValidando = False))
    End Sub

End Class
End Namespace
