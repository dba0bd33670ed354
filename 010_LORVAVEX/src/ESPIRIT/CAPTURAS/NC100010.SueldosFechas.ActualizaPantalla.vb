' Event handlers and screen-refresh routines for a worker capture form: they check salaries,
' dates, the affiliation number and the RFC as the user leaves each field, and they fill
' description labels from the catalog DataTables (dtPUESTOS, dtDEPTOS, dtSUCURSALES, dtCENTROS)
' using filters built from the typed keys. The handlers share the lValidando flag to avoid
' re-entering while a message box or a focus change raises more focus and validation events. They
' clear that flag through BeginInvoke, so it drops only after the current event chain has
' finished. Textbox Tag values hold the last accepted value, and the handlers use them to restore
' fields or to detect edits. _modo_operacion ("A", "M", "R") decides when
' CalculaSalarioDiarioIntegrado runs.
Imports Procnasa.v5._2._5._2
Imports minetrapresent.v5._2._5._2

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC100010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills the center name whenever the center key label changes;
    ''' actualizapantallaABCnowDepartamento sets that key from the department row. When no row
    ''' matches, lblText stays Nothing, so the label ends up empty.
    ''' </summary>
    Private Sub lblClaveCentro_TextChanged(sender As Object, e As EventArgs) Handles lblClaveCentro.TextChanged
        Dim dr() As DataRow
        Dim lblText As String
        Try
            dr = dtCENTROS.Select("CLAVE_CENTRO='" & Me.lblClaveCentro.Text.Trim & "'")
            If dr.Length > 0 Then
                ' IIf evaluates both branches; a DBNull name gives an empty string.
                lblText = IIf(Not IsDBNull(dr(0)("nombre_centro")), dr(0)("nombre_centro"), "")
            End If
            Me.lblDescCentro.Text = lblText
        Catch ex As Exception
            MessageBox.Show("lblClaveCentro_TextChanged : " & ex.Message)
        End Try
    End Sub

    Private Sub lblFactor_TextChanged(sender As Object, e As EventArgs) Handles lblFactor.TextChanged
        Exit Sub
    End Sub

    ''' <summary>
    ''' Rejects a daily salary above the base salary of the worker's position. It does nothing if
    ''' the position is empty, the position/department pair is not in the catalog, or the text is
    ''' not a number.
    ''' </summary>
    Private Sub txtSueldoDiario_LostFocus(sender As Object, e As System.EventArgs) Handles txtSueldoDiario.LostFocus
        Dim dt() As DataRow
        If Me.txtPuesto.Text.Trim = String.Empty Then
            Exit Sub
        End If
        If lValidando Then Exit Sub
        lValidando = True
        ' A position is keyed by the pair of position and department, so the same position key can
        ' carry a different base salary in another department.
        dt = dtPUESTOS.Select("CLAVE_PUESTO='" & Me.txtPuesto.Text.Trim & "' AND clave_depto = '" & Me.txtDepto.Text.Trim & "'")
        If dt.Length = 0 Then
            lValidando = False
            Exit Sub
        End If
        ' A DBNull base salary becomes 0, so any positive daily salary is then rejected. For
        ' example, with base 350 and a typed 400 the message shows and the fields roll back.
        _SueldoBase = Double.Parse(IIf(Not IsDBNull(dt(0)("sueldo_base")), dt(0)("sueldo_base"), 0))
        Dim sueldoDiario As Double
        If Not Double.TryParse(Me.txtSueldoDiario.Text.Trim, sueldoDiario) Then
            lValidando = False
            Exit Sub
        End If
        If sueldoDiario > _SueldoBase Then
            MessageBox.Show("Sueldo diario no puede ser mayor a sueldo base" + ControlChars.CrLf + " " + ControlChars.CrLf + "Revice el catalogo de puestos.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' All three salary fields go back to their Tag values together, so the daily,
            ' integrated and housing-fund salaries stay consistent with each other.
            Me.txtSueldoDiario.Text = Me.txtSueldoDiario.Tag
            Me.txtSueldoIntegrado.Text = Me.txtSueldoIntegrado.Tag
            Me.txtSueldoInfonavit.Text = Me.txtSueldoInfonavit.Tag
            DevuelveFoco(Me.txtSueldoDiario)
        End If
        ' Resetting later, instead of right away, lets the focus events raised by the message box
        ' and DevuelveFoco see the flag still set and exit.
        BeginInvoke(New MethodInvoker(Sub() lValidando = False))
    End Sub

    ''' <summary>
    ''' Recomputes the integrated salary when the user leaves the daily or variable salary field. In
    ''' "M" or "R" mode with a position entered, it also reveals the position-change combo and moves
    ''' focus there.
    ''' </summary>
    Private Sub txtSueldos_Leave(sender As Object, e As EventArgs) Handles txtSueldoDiario.Leave, txtSueldoVariable.Leave
        Dim _texbox As TextBox

        _texbox = CType(sender, TextBox)

        If Me.txtPuesto.Text.Trim <> String.Empty And (_modo_operacion.Trim = "M" Or _modo_operacion.Trim = "R") Then
            CalculaSalarioDiarioIntegrado()

            ' The combo is shown and focused only the first time; after that, leaving the field
            ' just recalculates without moving focus.
            If Me.cmbCambioPuesto.Visible = False Then
                Me.lblCambioPuesto.Visible = True
                Me.cmbCambioPuesto.Visible = True
                Me.cmbCambioPuesto.Focus()
            End If
        End If

        If _modo_operacion.Trim = "A" Then
            CalculaSalarioDiarioIntegrado()
        End If
    End Sub

    ''' <summary>
    ''' Checks that the affiliation number has exactly 11 characters, that its last digit matches
    ''' the computed check digit, and that it is not already registered. On re-entry it sets Cancel,
    ''' which keeps focus in the field, instead of only exiting.
    ''' </summary>
    Private Sub txtAfiliacion_Validating(sender As Object, e As ComponentModel.CancelEventArgs) Handles txtAfiliacion.Validating
        If lValidando Then e.Cancel = True : Exit Sub
        lValidando = True
        Dim charArray() As Char = New Char(10) {}
        Dim intArray() As Integer = New Integer(10) {}
        Dim intMultiplicador As Integer = 1
        Dim intAcumulador As Integer = 0
        Dim intConDig As Integer
        Dim intAfDig As Integer
        Dim ind As Integer
        Dim Digito() As Char = New Char(2) {}
        Dim txtAbuscar As String
        Try
            If Me.txtAfiliacion.Text.Trim <> String.Empty Then
                If Me.txtAfiliacion.Text.Length = 11 Then
                    ' Takes the first 10 characters and leaves out the last one, which is the
                    ' check digit compared below.
                    charArray = Me.txtAfiliacion.Text.ToCharArray(0, Me.txtAfiliacion.Text.Length - 1)
                    For ind = 0 To charArray.Length - 1
                        ' Weights alternate 1, 2, 1, 2… starting with the first digit. A non-digit
                        ' character makes Integer.Parse throw, and the Catch reports it as an
                        ' incorrect format.
                        intArray(ind) = intMultiplicador * Integer.Parse(charArray(ind))
                        If intArray(ind) >= 10 Then
                            ' A weighted product is at most 9×2=18, so it always has two digits,
                            ' which are added together; for example, 7×2=14 becomes 1+4=5.
                            Digito = intArray(ind).ToString.ToCharArray(0, 2)
                            intArray(ind) = Integer.Parse(Digito(0)) + Integer.Parse(Digito(1))
                        End If
                        intAcumulador = intAcumulador + intArray(ind)
                        intMultiplicador = IIf(intMultiplicador = 1, 2, 1)
                    Next
                    ' The check digit is 10 minus the last digit of the sum. For the digits
                    ' 1234567890 the weighted values 1,4,3,8,5,3,7,7,9,0 add to 47, which gives
                    ' 10−7=3, so 12345678903 passes.
                    Digito = intAcumulador.ToString.ToCharArray(intAcumulador.ToString.Length - 1, 1)
                    intConDig = 10 - Integer.Parse(Digito(0))
                    Digito = Me.txtAfiliacion.Text.ToCharArray(Me.txtAfiliacion.Text.Length - 1, 1)
                    intAfDig = Integer.Parse(Digito(0))
                    ' When the sum ends in 0, intConDig is 10 and this comparison is skipped, so
                    ' the number passes whatever its last digit.
                    If intConDig <> intAfDig And intConDig <> 10 Then
                        MessageBox.Show("Dígito verificador del IMMS es incorrecto debe ser " + intConDig.ToString, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ' A wrong check digit cancels the move, but the code still runs the
                        ' registration lookup below.
                        e.Cancel = True
                    End If
                    If Me.txtAfiliacion.Text.Trim <> String.Empty Then
                        ' A True result leads to fetching a reference string. The number is
                        ' reported as taken and cleared only when that reference is non-empty; the
                        ' move itself is not cancelled.
                        If CLS_TRABAJADOR.ValidaAfiliacionTrabajador(Me.txtClaveTrabajador.Text.Trim, Me.txtAfiliacion.Text.Trim, Me.txtCompania.Text.Trim) = True Then
                            txtAbuscar = CLS_TRABAJADOR.ValidaAfiliacionTrabajadorRef(Me.txtClaveTrabajador.Text.Trim, Me.txtAfiliacion.Text.Trim, Me.txtCompania.Text.Trim)
                            If txtAbuscar.Trim <> String.Empty Then
                                MessageBox.Show("El numero de afiliacion indicado ya ha sido registrado." + ControlChars.CrLf + " " + ControlChars.CrLf + "Trabajador de Referencia: " + txtAbuscar.Trim, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Me.txtAfiliacion.Text = ""
                                Me.txtAfiliacion.Focus()
                            End If
                        End If
                    End If
                Else
                    ' The length is measured on the untrimmed text, so leading or trailing spaces
                    ' count toward the 11 characters.
                    MessageBox.Show("Número de afiliación : Longitud debe ser 11", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    e.Cancel = True
                End If
            Else
                MessageBox.Show("Número de afiliación : Debe tener valor", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                e.Cancel = True
            End If
        Catch ex As Exception
            MessageBox.Show("Número de afiliación no valido: Formato incorrecto", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            e.Cancel = True
        End Try
        BeginInvoke(New MethodInvoker(Sub() lValidando = False))
    End Sub

    ''' <summary>
    ''' Warns about an RFC that is already registered and clears it, but only while lContinua is
    ''' True and the field has text.
    ''' </summary>
    Private Sub txtRFC_Validating(sender As Object, e As ComponentModel.CancelEventArgs) Handles txtRFC.Validating
        If lValidando Then e.Cancel = True : Exit Sub
        lValidando = True
        Try
            If lContinua = True Then
                If Me.txtRFC.Text.Trim <> String.Empty Then
                    If CLS_TRABAJADOR.ValidaRFCTrabajador(Me.txtClaveTrabajador.Text.Trim, Me.txtRFC.Text.Trim, Me.txtCompania.Text.Trim) = True Then
                        MessageBox.Show("El RFC indicado ya ha sido registrado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Me.txtRFC.Text = ""
                        Me.txtRFC.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtRFC_Validating : " & ex.Message)
        End Try
        BeginInvoke(New MethodInvoker(Sub() lValidando = False))
    End Sub

    ''' <summary>
    ''' When CC_APLICA is on, a hire date earlier than _cc_fecha_aplicar is replaced with that date.
    ''' After that an invalid date is rejected, and outside "A" mode the integrated salary is
    ''' recomputed. Each exit path schedules its own flag reset.
    ''' </summary>
    Private Sub mskFechaAlta_LostFocus(sender As Object, e As System.EventArgs) Handles mskFechaAlta.LostFocus
        If lValidando Then Exit Sub
        lValidando = True
        If mCATALOGOS.CC_APLICA = True Then
            If IsDate(Me.mskFechaAlta.Text) = True Then
                ' The comparison uses only the date part of _cc_fecha_aplicar. If the applying
                ' date is the 15th and the user types the 10th, the field is overwritten with the
                ' 15th.
                If CDate(Me.mskFechaAlta.Text.Trim) < (_cc_fecha_aplicar.Date) Then
                    MessageBox.Show("La Fecha de Alta no puede ser menor a " & _cc_fecha_aplicar.ToShortDateString.Trim, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Me.mskFechaAlta.Text = _cc_fecha_aplicar.ToShortDateString
                    DevuelveFoco(Me.mskFechaAlta)
                    BeginInvoke(New MethodInvoker(Sub() lValidando = False))
                    Exit Sub
                End If
            End If
        End If
        ' A missing or invalid date is reported only while lContinua is True; otherwise the
        ' handler goes on to the recalculation.
        If lContinua = True And IsDate(Me.mskFechaAlta.Text) = False Then
            MessageBox.Show("Indique fecha de Alta", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            DevuelveFoco(Me.mskFechaAlta)
            BeginInvoke(New MethodInvoker(Sub() lValidando = False))
            Exit Sub
        End If
        If _modo_operacion <> "A" Then
            CalculaSalarioDiarioIntegrado()
        End If
        BeginInvoke(New MethodInvoker(Sub() lValidando = False))
    End Sub

    ''' <summary>
    ''' Works like the hire-date handler, but for the re-entry date. It also zeroes the variable
    ''' salary when VariableEnBimestre returns False, and it always recomputes the integrated salary
    ''' whatever the mode.
    ''' </summary>
    Private Sub mskFechaIngreso_LostFocus(sender As Object, e As System.EventArgs) Handles mskFechaIngreso.LostFocus
        If lValidando Then Exit Sub
        lValidando = True
        If mCATALOGOS.CC_APLICA = True Then
            If IsDate(Me.mskFechaIngreso.Text) = True Then
                If CDate(Me.mskFechaIngreso.Text.Trim) < (_cc_fecha_aplicar.Date) Then
                    MessageBox.Show("La Fecha de Reingreso no puede ser menor a " & _cc_fecha_aplicar.ToShortDateString.Trim, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Me.mskFechaIngreso.Text = _cc_fecha_aplicar.ToShortDateString
                    DevuelveFoco(Me.mskFechaIngreso)
                    BeginInvoke(New MethodInvoker(Sub() lValidando = False))
                    Exit Sub
                End If
            End If
        End If

        If lContinua = True And IsDate(Me.mskFechaIngreso.Text) = False Then
            MessageBox.Show("Indique fecha de Reingreso", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            DevuelveFoco(Me.mskFechaIngreso)
            BeginInvoke(New MethodInvoker(Sub() lValidando = False))
            Exit Sub
        End If
        'Si es bimestre en el combo  de variable 0
        If Not MOD_FUNCIONES.VariableEnBimestre(CDate(mskFechaIngreso.Text), Me.mTRABAJADOR) Then
            ' The worker object, the field and its Tag are all zeroed, so a later rollback to the
            ' Tag value also restores zero.
            Me.mTRABAJADOR.SueldoVariable = 0.0
            Me.txtSueldoVariable.Text = "0.00"
            Me.txtSueldoVariable.Tag = "0.00"
        End If
        CalculaSalarioDiarioIntegrado()
        BeginInvoke(New MethodInvoker(Sub() lValidando = False))

    End Sub

    ''' <summary>
    ''' Works like the other date handlers, but it asks for a modification date only when the daily
    ''' or integrated salary differs from its Tag value, meaning it was edited.
    ''' </summary>
    Private Sub mskFechaModificacion_LostFocus(sender As Object, e As System.EventArgs) Handles mskFechaModificacion.LostFocus
        If lValidando Then Exit Sub
        lValidando = True
        If mCATALOGOS.CC_APLICA = True Then
            If IsDate(Me.mskFechaModificacion.Text) = True Then
                If CDate(Me.mskFechaModificacion.Text.Trim) < (_cc_fecha_aplicar.Date) Then
                    MessageBox.Show("La Fecha de Modificacion no puede ser menor a " & _cc_fecha_aplicar.ToShortDateString.Trim, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Me.mskFechaModificacion.Text = _cc_fecha_aplicar.ToShortDateString
                    DevuelveFoco(Me.mskFechaModificacion)
                    BeginInvoke(New MethodInvoker(Sub() lValidando = False))
                    Exit Sub
                End If
            End If
        End If

        ' band is set to 1 after the first prompt, so later visits skip the prompt and fall to the
        ' ElseIf. If the date is invalid but the salaries are unchanged, neither branch
        ' recomputes.
        If lContinua = True And IsDate(Me.mskFechaModificacion.Text) = False And band = 0 Then
            If (Me.txtSueldoDiario.Text.Trim <> Me.txtSueldoDiario.Tag) Or (Me.txtSueldoIntegrado.Text.Trim <> Me.txtSueldoIntegrado.Tag) Then
                MessageBox.Show("Indique fecha de Modificacion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                DevuelveFoco(Me.mskFechaModificacion)
                band = 1
                BeginInvoke(New MethodInvoker(Sub() lValidando = False))
                Exit Sub
            End If
        ElseIf _modo_operacion <> "M" Then
            CalculaSalarioDiarioIntegrado()
        End If
        BeginInvoke(New MethodInvoker(Sub() lValidando = False))
    End Sub

    ''' <summary>
    ''' Opens the history window for the current worker as a modal dialog, then reloads the worker
    ''' data and refreshes the position, department and branch displays.
    ''' </summary>
    Private Sub btnHistorial_Click(sender As Object, e As System.EventArgs) Handles btnHistorial.Click
        Dim ventana As NC360011
        Try
            Cursor.Current = Cursors.WaitCursor
            ventana = New NC360011
            ventana.ClaveTrabajador = Me.mTRABAJADOR.Clave
            ventana.FiltroEmpresa = Me._FiltroEmpresa.Trim
            ventana.FiltroDepto = Me.txtDepto.Text.Trim
            ventana.ShowDialog()
            ' _aplica_validacion is "N" only while the two loads and the description refresh run,
            ' and it is back to "S" before the screen-refresh routines below.
            _aplica_validacion = "N"
            LoadKardexTrabajador(_CLAVE_TRABAJADOR)
            SetDescripcionesFromCatalgoos()
            LoadKardexTrabajadorRelojABC(_CLAVE_TRABAJADOR)
            _aplica_validacion = "S"
            ' The refreshes run after the reload so they read the key fields as they were just
            ' reloaded.
            actualizapantallaABCnowpuesto()
            actualizapantallaABCnowDepartamento()
            actualizapantallaABCnowSucursal()
        Catch ex As Exception
            MessageBox.Show("btnHistorial_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            ' ventana is still Nothing if the constructor threw, so the check stops Dispose from
            ' being called on nothing.
            If Not ventana Is Nothing Then
                ventana.Dispose()
                ventana = Nothing
            End If
        End Try
    End Sub

    Private Sub cmbEscolaridad_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEscolaridad.SelectedIndexChanged

        Try
            ' FiltraNiveles runs only while lContinua is True, so index changes made while that
            ' flag is off do not refilter.
            If lContinua = True Then
                FiltraNiveles()
            End If
        Catch ex As Exception
            MessageBox.Show("cmbEscolaridad_SelectedIndexChanged : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Validates the typed position against the department, normalizes the key and shows the
    ''' position name. When the key differs from the Tag, it offers to load the base salary and
    ''' shows the position-change combo. It also sets the factor key. An unknown key is cleared and
    ''' refocused.
    ''' </summary>
    Public Sub actualizapantallaABCnowpuesto()
        Dim dr() As DataRow
        Try
            If lContinua = True Then
                If Me.txtPuesto.Text.Trim <> String.Empty Then
                    dr = dtPUESTOS.Select("CLAVE_PUESTO='" & Me.txtPuesto.Text.Trim & "' AND clave_depto = '" & Me.txtDepto.Text.Trim & "'")
                    If dr.Length > 0 Then
                        Me.txtPuesto.Text = Trim(dr(0)("CLAVE_PUESTO"))
                        Me.lblPuesto.Text = Trim(dr(0)("nombre_puesto"))
                        If Me.txtPuesto.Text.Trim <> Me.txtPuesto.Tag Then
                            If MessageBox.Show("¿Desea modificar Salario Base del Trabajador? ", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                                ' A DBNull base salary loads "0.00" into the daily salary field.
                                Me.txtSueldoDiario.Text = IIf(Not (IsDBNull(dr(0)("sueldo_base"))), dr(0)("sueldo_base"), "0.00")
                            End If
                            Me.lblCambioPuesto.Visible = True
                            Me.cmbCambioPuesto.Visible = True
                            Me.cmbCambioPuesto.Focus()
                        Else
                            Me.lblCambioPuesto.Visible = False
                            Me.cmbCambioPuesto.Visible = False
                        End If
                        Me.lblClaveFactor.Text = Trim(dr(0)("CLAVE_FACTOR"))
                        ' The Tag is updated only after the comparison, so the question about the
                        ' base salary is asked once per new position.
                        Me.txtPuesto.Tag = Me.txtPuesto.Text.Trim
                    Else
                        MessageBox.Show("Clave del puesto no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Me.txtPuesto.Text = ""
                        Me.lblPuesto.Text = ""
                        Me.txtPuesto.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("actualizanow : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Validates the department key and shows its name. Setting lblClaveCentro raises
    ''' lblClaveCentro_TextChanged, which fills the center name.
    ''' </summary>
    Public Sub actualizapantallaABCnowDepartamento()
        Dim dr() As DataRow
        Try
            If lContinua = True Then
                If Me.txtDepto.Text.Trim <> String.Empty Then
                    dr = dtDEPTOS.Select("CLAVE_DEPTO='" & Me.txtDepto.Text.Trim & "'")
                    If dr.Length > 0 Then
                        Me.txtDepto.Text = Trim(dr(0)("CLAVE_DEPTO"))
                        Me.lblDepto.Text = Trim(dr(0)("nombre_depto"))
                        Me.lblClaveCentro.Text = Trim(dr(0)("CLAVE_CENTRO"))

                    Else
                        MessageBox.Show("Clave de departamento no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Me.txtDepto.Text = ""
                        Me.lblDepto.Text = ""
                        Me.txtDepto.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("actualizapantallaABCnowDepartamento : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Validates the branch key against dtSUCURSALES and shows its name. An unknown key clears both
    ''' fields and puts focus back.
    ''' </summary>
    Public Sub actualizapantallaABCnowSucursal()
        Dim dr() As DataRow
        Try
            If lContinua = True Then
                If Me.txtSucursal.Text.Trim <> String.Empty Then
                    dr = dtSUCURSALES.Select("CLAVE_SUCURSAL='" & Me.txtSucursal.Text.Trim & "'")
                    If dr.Length > 0 Then
                        Me.txtSucursal.Text = Trim(dr(0)("CLAVE_SUCURSAL"))
                        Me.lblSucursal.Text = Trim(dr(0)("nombre_sucursal"))
                    Else
                        MessageBox.Show("Clave de sucursal no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Me.txtSucursal.Text = ""
                        Me.lblSucursal.Text = ""
                        Me.txtSucursal.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("actualizapantallaABCnowSucursal : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Disables the six requirement checkboxes; cmbs_SelectedIndexChanged enables each one again
    ''' when its combo is at index 0.
    ''' </summary>
    Public Sub DeshabilitaRequeridos()
        cbTarjeta.Enabled = False
        cbCroc.Enabled = False
        cbAntecedentes.Enabled = False
        cbCartilla.Enabled = False
        cbLicencia.Enabled = False
        cbNogravidez.Enabled = False
    End Sub

    ''' <summary>
    ''' Each requirement combo controls one checkbox, pairing 1 to 6 with Tarjeta, Croc,
    ''' Antecedentes, Cartilla, Licencia and Nogravidez. Only index 0 enables the checkbox; any
    ''' other index, including −1 for no selection, disables it.
    ''' </summary>
    Private Sub cmbs_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbrequerido1.SelectedIndexChanged, cmbrequerido2.SelectedIndexChanged, cmbrequerido3.SelectedIndexChanged, cmbrequerido4.SelectedIndexChanged, cmbrequerido5.SelectedIndexChanged, cmbrequerido6.SelectedIndexChanged

        If sender Is cmbrequerido1 Then
            If cmbrequerido1.SelectedIndex = 0 Then
                cbTarjeta.Enabled = True
            Else
                cbTarjeta.Enabled = False
            End If
        ElseIf sender Is cmbrequerido2 Then
            If cmbrequerido2.SelectedIndex = 0 Then
                cbCroc.Enabled = True
            Else
                cbCroc.Enabled = False
            End If
        ElseIf sender Is cmbrequerido3 Then
            If cmbrequerido3.SelectedIndex = 0 Then
                cbAntecedentes.Enabled = True
            Else
                cbAntecedentes.Enabled = False
            End If
        ElseIf sender Is cmbrequerido4 Then
            If cmbrequerido4.SelectedIndex = 0 Then
                cbCartilla.Enabled = True
            Else
                cbCartilla.Enabled = False
            End If
        ElseIf sender Is cmbrequerido5 Then
            If cmbrequerido5.SelectedIndex = 0 Then
                cbLicencia.Enabled = True
            Else
                cbLicencia.Enabled = False
            End If
        ElseIf sender Is cmbrequerido6 Then
            If cmbrequerido6.SelectedIndex = 0 Then
                cbNogravidez.Enabled = True
            Else
                cbNogravidez.Enabled = False
            End If
        End If

    End Sub

End Class
End Namespace
