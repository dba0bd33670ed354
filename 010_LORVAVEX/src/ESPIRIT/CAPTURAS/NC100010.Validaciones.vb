' Validation helpers for the worker capture form. ValidaCampos walks an ordered chain of field
' checks and stops at the first failure: it shows a warning, switches tabDatos to the page holding
' the field and focuses it. The date helpers look up the worker's last recorded movement through
' mTRABAJADOR.GetUltimoMovimiento to keep alta, baja, modificación and reingreso dates in
' sequence. lblClaveFactor_TextChanged looks up the integration factor in dtFACTORES by factor key
' and years of service. Behaviour depends on _modo_operacion ("A", "M", "R") and, in several
' checks, on control Tag values compared against the current Text.
Imports Microsoft.VisualBasic

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC100010 : Inherits System.Windows.Forms.Form

#Region "Funciones Validacion de Datos"

    ''' <summary>
    ''' Sets the result to True up front, so True comes back only when no branch hits a Return
    ''' False. Because the checks form one ElseIf chain, only the first failing rule is reported.
    ''' The last branch can also fall through: if the modification date is visible and invalid but
    ''' none of the nested differences apply, the function still returns True.
    ''' </summary>
    Private Function ValidaCampos() As Boolean
        '------------------------------------------------------------------------
        ValidaCampos = True
        '------------------------------------------------------------------------
        If _modo_operacion = "R" Then
            If txtSucursal.Text <> txtSucursal.Tag Then
                If Not mskFechaModificacion.Visible Then
                    lblModificacion.Visible = True
                    mskFechaModificacion.Visible = True
                    mskFechaModificacion.Text = mskFechaIngreso.Text
                End If
            End If
            If txtDepto.Text <> txtDepto.Tag Then
                If Not mskFechaModificacion.Visible Then
                    lblModificacion.Visible = True
                    mskFechaModificacion.Visible = True
                    mskFechaModificacion.Text = mskFechaIngreso.Text
                End If
            End If
            If txtPuesto.Text <> txtPuesto.Tag Then
                If Not mskFechaModificacion.Visible Then
                    lblModificacion.Visible = True
                    mskFechaModificacion.Visible = True
                    mskFechaModificacion.Text = mskFechaIngreso.Text
                End If
            End If
        End If

        ' Comparing against String.Empty and "" is the same test twice; after Trim, a field
        ' holding only spaces counts as empty.
        If txtClaveTrabajador.Text.Trim = String.Empty Or txtClaveTrabajador.Text.Trim = "" Then
            MessageBox.Show("Indique Clave de Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtClaveTrabajador.Focus()
            Return False
        ElseIf txtPaterno.Text.Trim.Trim = String.Empty Or txtPaterno.Text.Trim.Trim = "" Then
            MessageBox.Show("Indique apellido Paterno del Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtPaterno.Focus()
            Return False
        ElseIf txtNombre.Text.Trim = String.Empty Or txtNombre.Text.Trim = "" Then
            MessageBox.Show("Indique Nombre(s) del Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtNombre.Focus()
            Return False
        ElseIf txtCompania.Text.Trim = String.Empty Or txtCompania.Text.Trim = "" Then
            MessageBox.Show("Indique clave de la Compañia", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtCompania.Focus()
            Return False
        ElseIf txtSucursal.Text.Trim = String.Empty Or txtSucursal.Text.Trim = "" Then
            MessageBox.Show("Indique clave de la Sucursal", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtSucursal.Focus()
            Return False
        ElseIf txtDepto.Text.Trim = String.Empty Or txtDepto.Text.Trim = "" Then
            MessageBox.Show("Indique clave del Departamento", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtDepto.Focus()
            Return False
        ElseIf txtPuesto.Text.Trim = String.Empty Or txtPuesto.Text.Trim = "" Then
            MessageBox.Show("Indique clave del Puesto", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtPuesto.Focus()
            Return False
        ElseIf _modo_operacion.Trim = "A" And txtCorreoElectronico.Text.Trim = String.Empty Then
            MessageBox.Show("Indique Correo Electronico", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtCorreoElectronico.Focus()
            Return False
        ElseIf txtSueldoDiario.Text.Trim = String.Empty Or txtSueldoDiario.Text.Trim = "" Then
            MessageBox.Show("Indique salario diario", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtSueldoDiario.Focus()
            Return False
        ElseIf (txtRFC.Text.Trim = String.Empty Or txtRFC.Text.Trim = "") And (Mid(mPARAMETROS.Modo_Operacion, 1, 1) = "A") Then
            MessageBox.Show("Indique RFC del Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            tabDatos.SelectedTab = tpNomina
            txtRFC.Focus()
            Return False
        ElseIf (txtAfiliacion.Text.Trim = String.Empty Or txtAfiliacion.Text.Trim = "") And (Mid(mPARAMETROS.Modo_Operacion, 1, 1) = "A") Then
            MessageBox.Show("Indique No. Afiliación del Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            tabDatos.SelectedTab = tpImssInfonavit
            txtAfiliacion.Focus()
            Return False
        ElseIf (txtCurp.Text.Trim = String.Empty Or txtCurp.Text.Trim = "") And (Mid(mPARAMETROS.Modo_Operacion, 1, 1) = "A") Then
            MessageBox.Show("Indique la clave CURP del Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            tabDatos.SelectedTab = tpImssInfonavit
            txtCurp.Focus()
            Return False
        ElseIf Len(txtRFC.Text.Trim) < 13 Then
            MessageBox.Show("Longitud RFC debe ser 13", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            tabDatos.SelectedTab = tpNomina
            txtRFC.Focus()
            Return False
        ElseIf Len(txtAfiliacion.Text.Trim) < 11 Then
            MessageBox.Show("Longitud No. Afiliación debe ser 11", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            tabDatos.SelectedTab = tpImssInfonavit
            txtAfiliacion.Focus()
            Return False
        ElseIf Len(txtCurp.Text.Trim) < 18 Then
            MessageBox.Show("Ind ique la clave CURP del Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            tabDatos.SelectedTab = tpImssInfonavit
            txtCurp.Focus()
            Return False
        ElseIf Not IsDate(mskFechaAlta.Text) Then
            MessageBox.Show("Indique fecha de Alta", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            mskFechaAlta.Focus()
            Return False
        ElseIf _modo_operacion = "R" And Not IsDate(mskFechaIngreso.Text) Then
            MessageBox.Show("Indique fecha de Ingreso", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            mskFechaIngreso.Focus()
            Return False
        ElseIf txtTurno.Text.Trim = String.Empty Or txtTurno.Text.Trim = "" Then
            MessageBox.Show("Indique Turno de Nomina", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            tabDatos.SelectedTab = tpReloj
            txtTurno.Focus()
            Return False
        ElseIf txtTurnoActual.Text.Trim = String.Empty Or txtTurnoActual.Text.Trim = "" Then
            MessageBox.Show("Indique Turno Actual", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            tabDatos.SelectedTab = tpReloj
            txtTurnoActual.Focus()
            Return False
        ElseIf Not ValidaTurno(txtTurno.Text.Trim) Then
            tabDatos.SelectedTab = tpReloj
            txtTurno.Focus()
            Return False
        ElseIf Not ValidaTurno(txtTurnoActual.Text.Trim) Then
            tabDatos.SelectedTab = tpReloj
            txtTurnoActual.Focus()
            Return False
        ElseIf txtMunicipio.Text.Trim = "NO ESPECIFICADO" Then
            MessageBox.Show("Indique Codigo Postal Correcto", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            tabDatos.SelectedTab = tpRh
            txtCP.Focus()
            Return False
        ElseIf cmbTipoPago.Text.Trim = "TARJETA" And cmbBanco.SelectedValue = "00" Then
            MessageBox.Show("Indique Banco", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            tabDatos.SelectedTab = tpNomina
            cmbBanco.Focus()
            Return False
        ElseIf cmbBanco.SelectedValue <> "00" And txtCuentaBanco.Text.Trim = String.Empty And txtNumTarjeta.Text.Trim = String.Empty And txtCLABE.Text.Trim = String.Empty Then
            MessageBox.Show("Indique Cuenta de Banco ó Numero de Tarjeta ó Cuenta CLABE", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            tabDatos.SelectedTab = tpNomina
            txtCuentaBanco.Focus()
            Return False
        ElseIf mskFechaModificacion.Visible And Not IsDate(mskFechaModificacion.Text) AndAlso (_modo_operacion = "M" Or _modo_operacion = "R") Then
            If txtSueldoDiario.Text.Trim <> txtSueldoDiario.Tag Or txtSueldoIntegrado.Text.Trim <> txtSueldoIntegrado.Tag Then
                MessageBox.Show("Indique fecha de Modificación", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                mskFechaModificacion.Focus()
                Return False
            ElseIf txtSucursal.Text.Trim <> txtSucursal.Tag Then
                MessageBox.Show("Indique fecha de Modificación por cambio de Sucursal", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                mskFechaModificacion.Focus()
                Return False
            ElseIf txtDepto.Text.Trim <> txtDepto.Tag Then
                MessageBox.Show("Indique fecha de Modificación por cambio de Departamento", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                mskFechaModificacion.Focus()
                Return False
            ElseIf txtPuesto.Text.Trim <> txtPuesto.Tag Then
                MessageBox.Show("Indique fecha de Modificación por cambio de Puesto", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                mskFechaModificacion.Focus()
                Return False
            End If
        End If

    End Function

    ''' <summary>
    ''' Each of the four percentage boxes goes through CDbl, so an empty or non-numeric box throws
    ''' out of this method instead of showing a warning. The sum must be exactly 100: 50+30+20+0
    ''' passes, 50+30+10+0 reports under 100, and 60+30+20+0 reports over 100.
    ''' </summary>
    Public Function valida_porcentaje_beneficiarios() As Boolean
        Dim porcentaje As Double


        porcentaje = CDbl(txtporcentaje1.Text) + CDbl(txtporcentaje2.Text) + CDbl(txtporcentaje3.Text) + CDbl(txtporcentaje4.Text)

        If porcentaje < 100 Then
            MessageBox.Show("Los porcentajes para los beneficiarios no suman el 100%", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtporcentaje1.Focus()
            Return False


        ElseIf porcentaje > 100 Then
            MessageBox.Show("Los porcentajes para los beneficiarios suman mas del 100%", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtporcentaje1.Focus()
            Return False


        Else
            Return True

        End If

    End Function

    Private Function ValidaFechaMovimientoReingreso(ByVal FechaReingreso As Date) As Boolean
        Try
            ' Passing a far-future date asks for the latest movement on record regardless of date.
            ' The reingreso must fall strictly after that movement's date; the same day is
            ' rejected.
            Dim rgTrabajador As DataRow = mTRABAJADOR.GetUltimoMovimiento(Date.Parse("01/01/2999"), "")
            If rgTrabajador IsNot Nothing Then
                Dim FechaUltimoMovimiento As Date = rgTrabajador.Item("fecha_movimiento")
                If FechaReingreso.Date > FechaUltimoMovimiento.Date Then
                    Return True
                Else
                    MessageBox.Show("La fecha de REINGRESO no puede ser anterior/igual a la fecha de BAJA (" & Format(FechaUltimoMovimiento, "dd/MM/yyyy") & ")", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
            Else
                ' No movement at all means the worker has no alta on record, so the reingreso is
                ' refused.
                MessageBox.Show("La fecha de REINGRESO no puede ser anterior a la fecha de ALTA", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
        Catch ex As Exception
            ' After the error message the function falls off its end, which returns False for a
            ' Boolean function, so any lookup failure blocks the operation.
            MessageBox.Show("ValidaContraUltimoMovimiento : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reloads mPARAMETROS for this worker at the date in mskFechaModificacion. This determines
    ''' which SalarioMinimoDf applies before the daily salary is compared with it.
    ''' </summary>
    Private Function ValidaSueldoMinimo(ByVal FechaModificacion As Date) As Boolean
        Try
            mPARAMETROS.LoadParametrosByTrabajadorByFecha(txtClaveTrabajador.Text.Trim, CDate(mskFechaModificacion.Text))
            ' A salary equal to the minimum passes; only a strictly smaller one is rejected.
            ' Non-numeric salary text or an invalid modification date throws, shows the catch
            ' message and returns False.
            If CDbl(txtSueldoDiario.Text.Trim) < mPARAMETROS.SalarioMinimoDf Then
                MessageBox.Show("Sueldo Diario no Puede Ser Menor a Salario Minimo", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            MessageBox.Show("ValidaSueldoMinimo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the movement in effect at the requested modification date. If it is a baja ("B"),
    ''' the worker is out of service then and the modification is refused; any other type allows it.
    ''' </summary>
    Private Function ValidaFechaMovimientoModificacion(ByVal FechaModificacion As Date) As Boolean
        Try
            'rgTrabajador :{id_trabajador,tipo_movimiento,fecha_movimiento}
            Dim rgTrabajador As DataRow = mTRABAJADOR.GetUltimoMovimiento(FechaModificacion, "")
            If rgTrabajador IsNot Nothing Then
                'devolvio un ultimo movimiento
                Dim TipoMovimiento As String = rgTrabajador.Item("tipo_movimiento")
                Dim FechaUltimoMovimiento As Date = rgTrabajador.Item("fecha_movimiento")

                If TipoMovimiento.Trim = "B" Then
                    MessageBox.Show("Fecha de MODIFICACIÓN no puede ser posterior/igual a fecha de BAJA (" & Format(FechaUltimoMovimiento, "dd/MM/yyyy") & ")", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                Else
                    Return True
                End If
            Else
                'no devolvio ningun movimiento
                'como el lr_movimiento devuelto es nullo entonces no existe registro anterior a esa fecha , no hay movimiento anterior
                MessageBox.Show("La fecha de MODIFICACIÓN no puede ser anterior a la fecha de ALTA", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show("ValidaContraUltimoMovimiento : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Used to detect a movement already recorded on the same day. It translates the movement code
    ''' into a word for the prompt; an unlisted code is shown as stored.
    ''' </summary>
    Private Function ValidaExisteMovimientoEnFecha(ByVal FechaMovimiento As Date) As Boolean
        Try
            'rgTrabajador :{id_trabajador,tipo_movimiento,fecha_movimiento}
            Dim rgTrabajador As DataRow = mTRABAJADOR.GetUltimoMovimiento(FechaMovimiento, "")
            Dim TipoMovimiento As String
            Dim FechaUltimoMovimiento As Date
            If rgTrabajador IsNot Nothing Then
                'devolvio un Movimiento
                TipoMovimiento = rgTrabajador.Item("tipo_movimiento")
                FechaUltimoMovimiento = rgTrabajador.Item("fecha_movimiento")
                Select Case TipoMovimiento.Trim
                    Case Is = "A"
                        TipoMovimiento = "ALTA"
                    Case Is = "B"
                        TipoMovimiento = "BAJA"
                    Case Is = "M"
                        TipoMovimiento = "MODIFICACIÓN"
                    Case Is = "R"
                        TipoMovimiento = "REINGRESO"
                End Select
                ' A movement on the same day needs confirmation to be replaced. The default button
                ' is No (Button2), so pressing Enter keeps the existing record and returns False.
                ' An earlier movement date returns True with no prompt.
                If FechaMovimiento.Date = FechaUltimoMovimiento.Date Then
                    If MessageBox.Show("Existe movimiento de " & TipoMovimiento.Trim & " con fecha " & Format(FechaUltimoMovimiento, "dd/MM/yyyy") & " . ¿Desea remplazar el registro?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                        Return False
                    Else
                        Return True
                    End If
                Else
                    Return True
                End If
            Else
                'no devolvio ningun movimiento
                'como el lr_movimiento devuelto es nullo entonces no existen registros anteriores a esa fecha , no hay movimiento anterior
                MessageBox.Show("La fecha de MOVIMIENTO no puede ser anterior a la fecha de ALTA", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
        Catch ex As Exception
            ' Like the other lookups, an exception shows a message and the method ends with False.
            MessageBox.Show("ValidaContraUltimoMovimiento : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs whenever the factor key label changes. It picks a reference date by mode: alta mode
    ''' uses fecha de alta and ingreso mode uses fecha de ingreso, each filled with today's date
    ''' when not a valid date. Other modes prefer ingreso and fall back to alta, where an invalid
    ''' alta makes CDate throw into the Catch.
    ''' </summary>
    Private Sub lblClaveFactor_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblClaveFactor.TextChanged
        Try
            Dim Renglon() As DataRow
            Dim NombreFactor As String
            Dim TipoTrabajador As String
            Dim Factor As Double
            Dim Antiguedad As Long
            Dim FechaComparacion As Date
            If _modo_operacion = "A" Then
                If IsDate(mskFechaAlta.Text) Then FechaComparacion = CDate(mskFechaAlta.Text) Else mskFechaAlta.Text = Date.Now.ToShortDateString : FechaComparacion = CDate(mskFechaAlta.Text)
            ElseIf _modo_operacion = "R" Then
                If IsDate(mskFechaIngreso.Text) Then FechaComparacion = CDate(mskFechaIngreso.Text) Else mskFechaIngreso.Text = Date.Now.ToShortDateString : FechaComparacion = CDate(mskFechaIngreso.Text)
            Else

                If IsDate(mskFechaIngreso.Text) Then
                    FechaComparacion = CDate(mskFechaIngreso.Text)
                Else
                    FechaComparacion = CDate(mskFechaAlta.Text)
                End If
            End If
            ' DateDiff by year counts calendar-year boundaries, not full years, and one is added.
            ' A reference date in December with today in January of the next year gives 1 + 1 = 2.
            ' A reference two years in the future gives -2 + 1 = -1, which the next line clamps to
            ' 0.
            Antiguedad = DateDiff(DateInterval.Year, FechaComparacion, Date.Now) + 1
            Antiguedad = IIf(Antiguedad >= 0, Antiguedad, 0)
            ' Seniority is matched as a quoted string in the DataTable filter. Only the first
            ' matching row is used; with no match the labels end up empty and the factor shows as
            ' "0.0000".
            Renglon = dtFACTORES.Select("CLAVE_FACTOR='" & Me.lblClaveFactor.Text.Trim & "' AND antiguedad='" & Antiguedad.ToString & "'")
            If Renglon.Length > 0 Then
                NombreFactor = IIf(Not IsDBNull(Renglon(0).Item("nombre_factor")), Renglon(0).Item("nombre_factor"), "")
                TipoTrabajador = IIf(Not IsDBNull(Renglon(0).Item("tipo_trabajador")), Renglon(0).Item("tipo_trabajador"), "")
                Factor = IIf(Not IsDBNull(Renglon(0).Item("factor_integracion")), Renglon(0).Item("factor_integracion"), 0)
            End If
            Me.lblDescTipoFactor.Text = NombreFactor
            Me.lblDescTipoTrabajador.Text = TipoTrabajador
            Me.lblFactor.Text = Format(Factor, "##0.0000")
            ' Cuota sindical gets index 1 when the trimmed factor key appears anywhere inside
            ' mPARAMETROS.SINDICALIZADOS, since InStr does a substring search, and index 0
            ' otherwise.
            Me.cmbCuotaSindical.SelectedIndex = IIf(InStr(mPARAMETROS.SINDICALIZADOS, Me.lblClaveFactor.Text.Trim) > 0, 1, 0)

            ' AndAlso short-circuits, so CDbl on the salary text runs only when lContinua is True
            ' and a position is set. Empty or non-numeric salary text then throws and ends up in
            ' the Catch below, skipping the recalculation.
            If lContinua AndAlso Me.txtPuesto.Text.Trim <> String.Empty AndAlso CDbl(txtSueldoDiario.Text) > 0 Then CalculaSalarioDiarioIntegrado()

        Catch ex As Exception
            ' Any failure above, such as an invalid date or a bad salary value, lands here. Labels
            ' already set keep their new values and the rest keep their previous ones.
            MessageBox.Show("lblClaveFactor_TextChanged : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
End Namespace
