' Resets every tab of the worker capture form to blank or default values, and loads and saves the
' worker's time-clock kardex settings. InicializaCampos clears each tab inside its own Try block,
' so an error in one tab shows a message naming that tab and the later tabs are still reset.
' LoadKardexTrabajadorRelojABC copies the supervisor and six check-in flags from the kardex row
' into the controls. ActualizaKardexTrabajadorRelojABC reads those same controls back, together
' with turn, rest day, company and department fields, and saves them. The field
' _CveSupervisorAntes keeps the supervisor value as it stood after loading.
Imports System.Drawing.Bitmap
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.TimeSpan
Imports System.DateTime

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC100010
    Inherits System.Windows.Forms.Form

    'Observación: Aquí se esta tomando en cuenta que un usuario por defecto existe una compañía, sucursal y departamento donde se pueda cambiar personal
    'Para casos futuros en que un usuario tenga permitido cambiar de personal a otro sucursal, compañía, departamento o que otro usuario pueda capturar
    'se requiere de revisión de validación del combo de compañía



    Private Sub InicializaCampos()
        Try
            ' The company label and combo are hidden only when the mode is not "A". In mode "A"
            ' this method leaves their visibility as it is.
            If _modo_operacion <> "A" Then
                Label109.Visible = False
                cmbEmpresa.Visible = False
            End If

            'Tab General---------------------------------------------------------------------------------------------
            txtClaveTrabajador.Text = ""
            txtPaterno.Text = ""
            txtMaterno.Text = ""
            txtNombre.Text = ""
            ' IIf evaluates both arms and returns an Object. Only mode "A" gets today's short
            ' date; every other mode gets the empty mask pattern.
            mskFechaAlta.Text = IIf(_modo_operacion = "A", DateTime.Now.ToShortDateString, "__/__/____")
            ' The same pattern applies here, but only mode "R" prefills the ingreso date.
            mskFechaIngreso.Text = IIf(_modo_operacion = "R", DateTime.Now.ToShortDateString, "__/__/____")
            mskFechaAntiguedad.Text = "__/__/____"
            ' The antigüedad date is hidden together with its label, so neither shows after a
            ' reset.
            mskFechaAntiguedad.Visible = False
            lblFecAntiguedad.Visible = False
            picFoto.Image = Nothing
            txtSucursal.Text = ""
            lblSucursal.Text = ""
            txtDepto.Text = ""
            lblDepto.Text = ""
            txtPuesto.Text = ""
            lblPuesto.Text = ""
            ' Salary boxes restart at "0" rather than empty, unlike the other text fields.
            txtSueldoDiario.Text = "0"
            txtSueldoVariable.Text = "0"
            txtSueldoIntegrado.Text = "0"
            txtSueldoInfonavit.Text = "0"
            txtSueldoMensual.Text = "0"
            lblClaveFactor.Text = ""
            lblDescTipoFactor.Text = ""
            lblTipoTrabajador.Text = ""
            lblDescTipoTrabajador.Text = ""
            lblClaveCentro.Text = ""
            lblDescCentro.Text = ""
            lblFactor.Text = ""

            ' Tags are reset together with the Text values. Salary tags go back to "0" to match
            ' their text, and the lookup tags go back to empty.
            txtSueldoDiario.Tag = "0"
            txtSueldoVariable.Tag = "0"
            txtSueldoIntegrado.Tag = "0"
            txtSueldoInfonavit.Tag = "0"
            txtSueldoMensual.Tag = "0"
            txtPuesto.Tag = ""
            txtSucursal.Tag = ""
            txtDepto.Tag = ""
            lblFactor.Tag = ""
        Catch ex As Exception
            MessageBox.Show("InicializaCampos - Generales : " + ex.Message)
        End Try

        'Tab Contrato--------------------------------------------------------------------------------------------
        Try
            lblContratoInicio.Text = ""
            lblContratoFin.Text = ""
            lblConratoDuracion.Text = ""
            lblContratoDias.Text = ""
            picContrato.Visible = False
        Catch ex As Exception
            MessageBox.Show("InicializaCampos - Contrato : " + ex.Message)
        End Try

        'TAB RH   ------------------------------------------------------------------------------------------------
        Try
            txtCalle.Text = ""
            txtColonia.Text = ""
            txtNumero.Text = ""
            txtTelefono.Text = ""
            txtMunicipio.Text = ""
            txtCP.Text = ""
            ' Setting SelectedIndex to 0 throws if a combo has no items. The catch then skips the
            ' rest of this block, including FiltraNiveles.
            cmbEstado.SelectedIndex = 0

            dtpFechaNacimiento.Value = DateTime.Now
            cmbLugarNacimiento.SelectedIndex = 0
            txtPadre.Text = ""
            txtMadre.Text = ""
            cmbSexo.SelectedIndex = 0
            cmbEstadoCivil.SelectedIndex = 0
            txtNacionalidad.Text = ""
            cmbInstitutos.SelectedIndex = 0
            cmbEstadoNivel.SelectedIndex = 0
            cmbEscolaridad.SelectedIndex = 0
            ' FiltraNiveles runs last, so it sees cmbInstitutos, cmbEstadoNivel and cmbEscolaridad
            ' already set to their first item.
            FiltraNiveles()
        Catch ex As Exception
            MessageBox.Show("InicializaCampos - RH : " + ex.Message)
        End Try


        'Tab Datos Nomina----------------------------------------------------------------------------------------------
        Try
            txtRFC.Text = ""
            txtTurno.Text = ""
            txtTurnoActual.Text = ""
            cmbTipoPago.SelectedIndex = 0
            txtComisiones.Text = ""
            txtCuentaBanco.Text = ""
            ' PTU defaults to the second item, so this combo needs at least two items. With fewer,
            ' the throw skips the remaining Nomina lines, such as txtControlInterno and
            ' cmbRegimen.
            cmbDerechoPTU.SelectedIndex = 1
            cmbCuotaSindical.SelectedIndex = 0
            cmbDescanso1.SelectedIndex = 0
            cmbDescanso2.SelectedIndex = 0
            txtControlInterno.Text = ""
            cmbRegimen.SelectedIndex = 1
        Catch ex As Exception
            MessageBox.Show("InicializaCampos - Nomina : " + ex.Message)
        End Try

        'Tab IMSS/Infonavit--------------------------------------------------------------------------------------------
        Try
            txtAfiliacion.Text = ""
            txtCurp.Text = ""
            txtAfore.Text = ""
            txtAportacionAdicional.Text = ""
            ' The contract type defaults to index 1, so it also needs two or more items. A throw
            ' here leaves the later IMSS/Infonavit fields uncleared.
            cmbTipoContrato.SelectedIndex = 1
            cmbSemanaReducida.SelectedIndex = 0
            txtUnidadMedica.Text = "0"
            txtCredito.Text = ""
            mskFechaInicioCredito.Text = "__/__/____"
            txtValorCredito.Text = ""
            txtValorBimestre.Text = ""
            mskFechaOtorgaCredito.Text = "__/__/____"
            cmbTipoCredito.SelectedIndex = 0
        Catch ex As Exception
            MessageBox.Show("InicializaCampos - IMSS / Infonavit : " + ex.Message)
        End Try

        ' This block resets the fields its error message calls Datos Extras. Each of the four
        ' beneficiary name and percentage pairs starts empty.
        Try
            cmbCalcularNomina.SelectedIndex = 1
            mskTarjetaSalud.Text = "__/__/____"
            cmbInduccion.SelectedIndex = 0
            txtLocker.Text = ""
            txtReferencia.Text = ""
            mskFM3.Text = "__/__/____"
            txtNombreAccidente.Text = ""
            txtTelefonoAccidente.Text = ""
            cmbtiposan.SelectedIndex = 0
            txtPuntuacion.Text = ""
            txtbeneficiario1.Text = ""
            txtporcentaje1.Text = ""
            txtbeneficiario2.Text = ""
            txtporcentaje2.Text = ""
            txtbeneficiario3.Text = ""
            txtporcentaje3.Text = ""
            txtbeneficiario4.Text = ""
            txtporcentaje4.Text = ""
            mskFM2.Text = "__/__/____"
            ' Like cmbCalcularNomina above, this combo defaults to its second item.
            cmbdesplazado.SelectedIndex = 1
        Catch ex As Exception
            MessageBox.Show("InicializaCampos - Datos Extras : " + ex.Message)
        End Try

        ' These are the pension alimenticia fields. Both dates go back to the empty mask and both
        ' combos go back to their first item.
        Try
            txtOficioPension.Text = ""
            mskInicioPension.Text = "__/__/____"
            txtValorPension.Text = ""
            mskOtorgaPension.Text = "__/__/____"
            cmbTipoPension.SelectedIndex = 0
            cmbTratamientoPension.SelectedIndex = 0
        Catch ex As Exception
            MessageBox.Show("InicializaCampos - Pension Alimenticia : " + ex.Message)
        End Try


        Try
            'Requisitos Contrataciòn---------------------------------------------------------------------------
            cmbrequerido1.SelectedIndex = 1
            cmbrequerido2.SelectedIndex = 1
            cmbrequerido3.SelectedIndex = 1
            cmbrequerido4.SelectedIndex = 1
            cmbrequerido5.SelectedIndex = 1
            cmbrequerido6.SelectedIndex = 1
            cbActa.Checked = False
            cbComprobante.Checked = False
            cbCredencial.Checked = False
            cbConstancia.Checked = False
            cbImss.Checked = False
            cbFotos.Checked = False
            cbCurp.Checked = False
            cbRfc.Checked = False
            cbTarjeta.Checked = False
            cbCroc.Checked = False
            cbAntecedentes.Checked = False
            cbCartilla.Checked = False
            cbLicencia.Checked = False
            cbRetencion.Checked = False
            cbLaborales.Checked = False
            cbInduccion.Checked = False
            cbPoliza.Checked = False
        Catch ex As Exception
            MessageBox.Show("InicializaCampos - Requisitos de Contratacion : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the worker's time-clock settings into the supervisor combo and the six check-in
    ''' checkboxes. Only the first row whose key matches the trimmed ClaveTrabajador is used.
    ''' </summary>
    Private Sub LoadKardexTrabajadorRelojABC(ByVal ClaveTrabajador As String)
        Dim rowsKardex As DataRow()
        Dim CveJefe As String

        Try
            ' The result is kept in the dtKARDEXRELOJ field. It is fetched by the trimmed worker
            ' key and the trimmed _FiltroEmpresa.
            dtKARDEXRELOJ = CLS_CATALOGOS.GetRelojKardexByTrabajadorABC_(ClaveTrabajador.Trim, _FiltroEmpresa.Trim)
            ' Single quotes are doubled for the filter expression. For example, a key O'R becomes
            ' CLAVE_TRABAJADOR='O''R'.
            rowsKardex = dtKARDEXRELOJ.Select("CLAVE_TRABAJADOR='" & ClaveTrabajador.Trim.Replace("'", "''") & "'")

            If rowsKardex.Length > 0 Then

                ' When the combo is disabled, its current selection is kept as it is.
                If cmbSupervisores.Enabled = True Then
                    ' A DBNull CLAVE_JEFE becomes "", which the next test treats as no supervisor.
                    CveJefe = IIf(Not IsDBNull(rowsKardex(0).Item("CLAVE_JEFE")), rowsKardex(0).Item("CLAVE_JEFE"), "")
                    If CveJefe.Trim <> "" Then
                        cmbSupervisores.SelectedValue = CveJefe
                    Else
                        cmbSupervisores.SelectedValue = "9" ' ventas por defecto
                    End If
                End If
                ' In this branch the "before" value is captured even when the combo is disabled,
                ' so it holds whatever the combo already showed.
                _CveSupervisorAntes = cmbSupervisores.SelectedValue
                ' Each flag falls back to False when its column is DBNull. Otherwise the column
                ' value is assigned to Checked.
                ckbPermitirChecar.Checked = IIf(Not IsDBNull(rowsKardex(0).Item("permitir_checar")), rowsKardex(0).Item("permitir_checar"), False)
                ckbRequiereChecar.Checked = IIf(Not IsDBNull(rowsKardex(0).Item("requiere_checar")), rowsKardex(0).Item("requiere_checar"), False)
                ckbPagarHorasExtras.Checked = IIf(Not IsDBNull(rowsKardex(0).Item("horas_extras")), rowsKardex(0).Item("horas_extras"), False)
                ckbHorarioFlexible.Checked = IIf(Not IsDBNull(rowsKardex(0).Item("horario_flexible")), rowsKardex(0).Item("horario_flexible"), False)
                ckbPagarPrimaDominical.Checked = IIf(Not IsDBNull(rowsKardex(0).Item("prima_dominical")), rowsKardex(0).Item("prima_dominical"), False)
                ckbPagarFestivosTrabajados.Checked = IIf(Not IsDBNull(rowsKardex(0).Item("festivos_trabajados")), rowsKardex(0).Item("festivos_trabajados"), False)
            Else
                ' With no matching row, _CveSupervisorAntes is updated only when the combo is
                ' enabled.
                If cmbSupervisores.Enabled = True Then
                    cmbSupervisores.SelectedValue = 9 ' Ventas
                    _CveSupervisorAntes = cmbSupervisores.SelectedValue
                End If
                ' Without a kardex row, all six flags are unchecked.
                ckbPermitirChecar.Checked = False
                ckbRequiereChecar.Checked = False
                ckbPagarHorasExtras.Checked = False
                ckbHorarioFlexible.Checked = False
                ckbPagarPrimaDominical.Checked = False
                ckbPagarFestivosTrabajados.Checked = False
            End If

        Catch ex As Exception
            MessageBox.Show("LoadKardexTrabajadorRelojABC : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the form's current clock settings into a CLS_GENERAL object and saves them for the
    ''' given worker key. It mirrors the controls that LoadKardexTrabajadorRelojABC fills.
    ''' </summary>
    Private Sub ActualizaKardexTrabajadorRelojABC(ByVal clave_trabajador As String)
        Dim objGeneral As New CLS_GENERAL
        Try

            objGeneral.CveTrabajador = clave_trabajador.Trim
            objGeneral.ClaveTurno = txtTurno.Text.Trim
            ' SelectedValue is Nothing when the combo has no selection, and that value is passed
            ' through as is.
            objGeneral.ClaveJefe = cmbSupervisores.SelectedValue
            ' Rest days are taken from the displayed combo text, not from SelectedValue.
            objGeneral.Descanso1 = cmbDescanso1.Text.Trim
            objGeneral.Descanso2 = cmbDescanso2.Text.Trim
            objGeneral.PermitirChecar = ckbPermitirChecar.Checked
            objGeneral.RequiereChecar = ckbRequiereChecar.Checked
            objGeneral.HorasExtras = ckbPagarHorasExtras.Checked
            objGeneral.HorarioFlexible = ckbHorarioFlexible.Checked
            objGeneral.PrimaDominical = ckbPagarPrimaDominical.Checked
            objGeneral.FestivosTrabajados = ckbPagarFestivosTrabajados.Checked
            ' The company comes from txtCompania and the department from txtDepto. Both are
            ' trimmed.
            objGeneral.CveEmpresa = txtCompania.Text.Trim
            objGeneral.CveDepartamento = txtDepto.Text.Trim
            objGeneral.TurnoActual = txtTurnoActual.Text.Trim

            ' The save happens only here. Any exception is shown and not rethrown, so the Sub
            ' returns normally even when the update fails.
            objGeneral.UpdateRelojKardexTrabajadorABC()
        Catch ex As Exception
            MessageBox.Show("ActualizaKardexTrabajadorRelojABC : " & ex.Message)
        End Try
    End Sub
End Class
End Namespace
