' Fills the worker kardex form with one worker's stored record. It loads the worker and the most
' recent contract, then copies each field onto the personal, address, perceptions, Infonavit,
' pension and document tabs. Default dates become empty mask patterns, amounts become formatted
' text, and stored codes select combo entries. Company and department filters and the catalog
' reloads run in between, in the order the later fields need. _Paso records the last step reached,
' so an error message shows where loading stopped.
Imports Microsoft.VisualBasic

Imports LORVAVEX.ESPIRIT.CAPTURAS.MOD_GLOBAL
Imports Procnasa
Imports MinetraPresentation

Imports System.IO.File
Imports System.Data.SqlClient

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC100010
    Inherits Form

    ''' <summary>
    ''' Reads the worker by key and fills every control. It expects the form's combos and lists to
    ''' be built already, because it only selects entries by value, index or exact text. Any
    ''' exception is caught at the end and shown with the current _Paso, so the controls may be left
    ''' partly filled.
    ''' </summary>
    Private Sub LoadKardexTrabajador(ByVal ClaveTrabajador As String)
        Try
            ' _Paso is updated before each block so the catch handler can report how far loading
            ' got, for example "LoadKardexTrabajador (22.3 - AVoluntaria) : ...".
            _Paso = "1"
            mTRABAJADOR = CLS_TRABAJADOR.GetTrabajadorKardexTotal(ClaveTrabajador.Trim) 'datatable con los datos del trabajador
            Dim drContrato As DataRow
            ' May return Nothing. The contract labels further down are filled only when a row
            ' comes back.
            drContrato = CLS_TRABAJADOR.GetContratoActivo(ClaveTrabajador.Trim) 'datarow con el contrato mas reciente de ese trabajador
            _Paso = "2"
            With mTRABAJADOR
                'DATOS DE LA PESTAÑA "PERSONAL"
                'AREA DE "IDENTIFICACION"
                txtClaveTrabajador.Text = .Clave.Trim
                txtNombre.Text = .Nombre.Trim
                txtPaterno.Text = .Paterno.Trim
                txtMaterno.Text = .Materno.Trim
                ' A time-only date literal carries the date 1/1/0001, so this compares against an
                ' unset date. When the alta date is unset, the ingreso date is shown in its place.
                mskFechaAlta.Text = IIf(.FechaAlta = #12:00:00 AM#, .FechaIngreso.ToShortDateString, .FechaAlta.ToShortDateString)

                _Paso = "3"
                ' The ingreso mask is left at its empty pattern when FechaIngreso is the default
                ' (year 1).
                If .FechaIngreso = #12:00:00 AM# Or .FechaIngreso.Year = 1 Then
                    mskFechaIngreso.Text = "__/__/____"
                Else
                    mskFechaIngreso.Text = .FechaIngreso.ToShortDateString
                End If
                mskFechaBaja.Text = IIf(.FechaBaja = #12:00:00 AM#, .FechaBaja.ToShortDateString, .FechaBaja.ToShortDateString)
                ' This block replaces the text set just above. An unset baja date leaves the mask
                ' at its empty pattern.
                If .FechaBaja = #12:00:00 AM# Or .FechaBaja.Year = 1 Then
                    mskFechaBaja.Text = "__/__/____"
                Else
                    mskFechaBaja.Text = .FechaBaja.ToShortDateString
                End If

                _Paso = "4"
                txtCompania.Text = .ClaveCompania.Trim

                ' The company filter is set from the loaded company before FiltraPorEmpresa runs.
                ' The puestos catalog query below also passes it.
                _FiltroEmpresa = txtCompania.Text.Trim
                FiltraPorEmpresa()

                txtSucursal.Text = .ClaveSucursal.Trim
                txtSucursal.Tag = .ClaveSucursal.Trim

                _Paso = "5"
                ' Runs after the company filter is set and before the department and position keys
                ' are written.
                CargaParametrosSistema()
                txtDepto.Text = .ClaveDepartamento.Trim

                txtPuesto.Text = .ClavePuesto.Trim


                ' Operation mode "A" loads positions through the ABC variant of the catalog query.
                ' Every other mode uses the plain profile query. Both are filtered by user login,
                ' company and the department just written.
                If _modo_operacion.Trim = "A" Then
                    dtPUESTOS = CLS_CATALOGOS.GetCatalogoPuestosDeptoABCPfl(gUSUARIO.Login.Trim, _FiltroEmpresa.Trim, txtDepto.Text.Trim)
                Else
                    dtPUESTOS = CLS_CATALOGOS.GetCatalogoPuestosDeptoPfl(gUSUARIO.Login.Trim, _FiltroEmpresa.Trim, txtDepto.Text.Trim)
                End If

                _Paso = "6"
                ' The mask shows thousands separators and two decimals. For example, 1234.5
                ' becomes "1,234.50" and 0 becomes "0.00".
                txtSueldoDiario.Text = Format(.SueldoDiario, "##,##0.00")
                txtSueldoIntegrado.Text = Format(.SueldoIntegrado, "##,##0.00")
                txtSueldoVariable.Text = Format(.SueldoVariable, "##,##0.00")
                txtSueldoInfonavit.Text = Format(.SueldoInfonavit, "##,##0.00")
                txtSueldoMensual.Text = Format(.SueldoMensual, "##,##0.00")

                lblClaveFactor.Text = .TipoFactor.Trim
                ' Four decimals, so 1.0452 shows as "1.0452". AntFactor on the next line is
                ' rounded to a whole number.
                lblFactor.Text = Format(.FactorIntegracion, "##0.0000")
                lblAntFactor.Text = Format(.AntFactor, "##0")
                lblDescTipoTrabajador.Text = ""
                lblClaveCentro.Text = .ClaveCentroDeCosto.Trim

                _Paso = "7"
                ' The Tags get the same formatted salary strings as the Text, so each box keeps a
                ' copy of the value as loaded.
                txtSueldoDiario.Tag = Format(.SueldoDiario, "##,##0.00")
                txtSueldoVariable.Tag = Format(.SueldoVariable, "##,##0.00")
                txtSueldoIntegrado.Tag = Format(.SueldoIntegrado, "##,##0.00")
                txtSueldoInfonavit.Tag = Format(.SueldoInfonavit, "##,##0.00")

                _Paso = "8"

                ' The key Tags are written again here with the loaded keys, keeping a copy of the
                ' original branch, department and position.
                txtSucursal.Tag = .ClaveSucursal.Trim
                txtDepto.Tag = .ClaveDepartamento.Trim
                txtPuesto.Tag = .ClavePuesto.Trim
                _Paso = "9"
                ' Only the exact trimmed value "SI" checks the box. Anything else, including
                ' lowercase "si", leaves it unchecked.
                chkReqPersonal.Checked = IIf(.Req_Personal.Trim = "SI", True, False)
                picEstatusActivo.Visible = .Activo
                picEstatusInactivo.Visible = Not .Activo
                _Paso = "10"
                If Not drContrato Is Nothing Then
                    _Paso = "11"
                    ' The start date prefers FechaIngreso and falls back to FechaAlta, which is
                    ' the reverse of the alta mask above. The later day counts parse this label
                    ' back with CDate.
                    lblContratoInicio.Text = IIf(.FechaIngreso = #12:00:00 AM#, .FechaAlta.ToShortDateString, .FechaIngreso.ToShortDateString)
                    _Paso = "12"
                    If .TipoContratacion.Trim = "PERMANENTE" Then
                        _Paso = "13"
                        lblContratoFin.Text = ""
                        lblConratoDuracion.Text = ""
                        ' Permanent contracts have no end. The days shown count both ends, so a
                        ' start of 1 March viewed on 10 March gives 9 + 1 = 10.
                        lblContratoDias.Text = DateDiff(DateInterval.Day, CDate(lblContratoInicio.Text), Date.Now) + 1
                    Else
                        _Paso = "14"
                        ' A null or empty end date leaves the end and duration labels blank and
                        ' shows the elapsed days.
                        If IsDBNull(drContrato("fecha_final")) OrElse drContrato("fecha_final").ToString.Trim = "" Then
                            lblContratoFin.Text = ""
                            lblConratoDuracion.Text = ""
                            lblContratoDias.Text = DateDiff(DateInterval.Day, CDate(lblContratoInicio.Text), Date.Now) + 1
                        Else
                            ' The end label shows fecha_final converted to text. The duration and
                            ' expiry checks below read it back as a date.
                            lblContratoFin.Text = IIf(drContrato("fecha_final") = Nothing, "", drContrato("fecha_final"))
                            ' Inclusive length: a start of 1 January and an end of 31 January give
                            ' 30 + 1 = 31 days.
                            lblConratoDuracion.Text = DateDiff(DateInterval.Day, CDate(lblContratoInicio.Text), CDate(lblContratoFin.Text)) + 1
                            ' An end date still today or later shows the elapsed days. An end date
                            ' already past blanks the days and shows picContrato, which this
                            ' method never hides again.
                            If drContrato("fecha_final") >= Date.Now Then
                                lblContratoDias.Text = DateDiff(DateInterval.Day, CDate(lblContratoInicio.Text), Date.Now) + 1
                            Else
                                lblContratoDias.Text = ""
                                picContrato.Visible = True
                            End If
                        End If
                        _Paso = "15"
                    End If
                End If
                _Paso = "16"
                'DATOS DE LA PESTAÑA "PERSONAL"
                'AREA DE "DIRECCION"
                txtCalle.Text = .Calle.Trim
                txtColonia.Text = .Colonia.Trim
                txtTelefono.Text = .Telefono1.Trim
                txtCelular.Text = .Telefono2.Trim
                txtOtroTel.Text = .Telefono3.Trim
                txtNumero.Text = .Numero.Trim
                ' A positive postal code is padded to five digits, so 6700 becomes "06700". Zero
                ' or a negative value shows "0".
                txtCP.Text = IIf(.CP > 0, .CP.ToString("00000"), "0")

                _Paso = "17"
                cmbEstado.SelectedValue = .Estado.Trim
                ' Runs after txtCP is filled, so it sees this worker's postal code; one the table
                ' knows sets its own state over the one kept.
                TomaCodigoPostal()

                'PESTAÑA DE PERSONAL, AREA DE DATOS PERSONALES
                dtpFechaNacimiento.Value = .FechaNacimiento
                cmbLugarNacimiento.SelectedValue = .LugarNacimiento.Trim
                txtPadre.Text = .Padre.Trim
                txtMadre.Text = .Madre.Trim
                ' FindStringExact returns -1 when no item matches, which clears the selection.
                ' Sexo is upper-cased first, so the combo items must be upper case to match.
                cmbSexo.SelectedIndex = cmbSexo.FindStringExact(.Sexo.Trim.ToUpper)
                cmbEstadoCivil.SelectedIndex = cmbEstadoCivil.FindStringExact(.EstadoCivil.Trim.ToUpper)
                txtNacionalidad.Text = .Nacionalidad.Trim

                cmbEscolaridad.SelectedValue = .Escolaridad.Trim

                _Paso = "18"
                ' Called after the schooling level is selected and before the career, institution
                ' and level-state fields are set.
                FiltraNiveles()

                cmbCarrera.SelectedValue = .Carrera.Trim
                txtLocalidad.Text = .Localidad
                ' EstadoNivel is used directly as the list position, not looked up by text.
                cmbEstadoNivel.SelectedIndex = .EstadoNivel

                cmbInstitutos.SelectedValue = .Cveinstituto.Trim


                _Paso = "19"
                'PESTAÑA DE PERSONAL, AREA DE OTROS DATOS
                txtRFC.Text = .RFC.Trim
                ' The validation flag is "N" only while the payroll type is selected. Anything
                ' that reads _aplica_validacion during that assignment sees "N", and it is back to
                ' "S" right after.
                _aplica_validacion = "N"
                cmbTipoNomina.SelectedValue = .ClaveTipoNomina.Trim
                cmbTipoNomina.Tag = .ClaveTipoNomina.Trim
                _aplica_validacion = "S"
                ' Keeps the loaded payroll type separately from the combo, as does _tpago_actual
                ' for the payment type below.
                _TipoNominaActual = .ClaveTipoNomina.Trim
                txtTurno.Text = .ClaveTurno.Trim
                txtTurnoActual.Text = .TurnoActual.Trim

                _Paso = "20"
                'PESTAÑA DE PERCEPCIONES
                cmbTipoPago.SelectedIndex = cmbTipoPago.FindStringExact(.TipoPago.Trim)
                ' Taken from the combo after selection, so an unmatched TipoPago leaves
                ' _tpago_actual empty.
                _tpago_actual = cmbTipoPago.Text.Trim
                txtComisiones.Text = .Comisiones.Trim
                txtCuentaBanco.Text = .CuentaBancaria.Trim
                cmbDerechoPTU.SelectedIndex = cmbDerechoPTU.FindStringExact(.PTU.Trim)
                ' A true quota selects the second item and false selects the first.
                ' cmbCalcularNomina uses the same mapping further down.
                cmbCuotaSindical.SelectedIndex = IIf(.CuotaSindical, 1, 0)


                _Paso = "21"
                cmbDescanso1.SelectedIndex = cmbDescanso1.FindStringExact(.Descanso1.Trim)
                cmbDescanso2.SelectedIndex = cmbDescanso2.FindStringExact(.Descanso2.Trim)
                txtControlInterno.Text = .ControlInterno.Trim
                'pestaña percepciones, pagos electrionicos
                cmbBanco.SelectedValue = .Clave_Banco.Trim
                txtNumTarjeta.Text = .Numero_Tarjeta.Trim
                txtCLABE.Text = .CLABE.Trim
                ' The regime is converted to text so it can match the combo's value member.
                cmbRegimen.SelectedValue = CStr(.Regimen)
                _Paso = "22 - Afiliacion"
                txtAfiliacion.Text = .Afiliacion.Trim

                _Paso = "22.1 - curp"
                txtCurp.Text = .Curp.Trim
                _Paso = "22.2 - afore"
                txtAfore.Text = .Afore.Trim
                _Paso = "22.3 - AVoluntaria"
                ' The voluntary contribution uses the same two-decimal mask as the salaries.
                txtAportacionAdicional.Text = Format(.AportacionVoluntaria, "##,##0.00")
                _Paso = "22.4 - TContratacion"
                cmbTipoContrato.SelectedIndex = cmbTipoContrato.FindStringExact(.TipoContratacion.Trim)
                _Paso = "22.5 - SReducida"
                cmbSemanaReducida.SelectedIndex = cmbSemanaReducida.FindStringExact(.SemanaReducida.Trim)

                _Paso = "23"
                'INFonavit
                txtUnidadMedica.Text = .UnidadMedica.Trim
                txtCredito.Text = .FolioCredito.Trim
                mskFechaInicioCredito.Text = IIf(.FechaIniciaCredito = #12:00:00 AM#, "__/__/____", .FechaIniciaCredito.ToShortDateString)
                ' Credit values keep four decimals, so 1234.5 shows as "1,234.5000".
                txtValorCredito.Text = Format(.ValorCredito, "###,##0.0000")
                txtValorBimestre.Text = Format(.ValorBimestral, "###,##0.0000")
                mskFechaOtorgaCredito.Text = IIf(.FechaOtorgamiento = #12:00:00 AM#, "__/__/____", .FechaOtorgamiento.ToShortDateString)
                ' Val reads the leading digits of the credit type, so "2" selects the third item,
                ' and a non-numeric code gives 0, the first item.
                cmbTipoCredito.SelectedIndex = Val(.TipoCredito)
                cmbJornada.SelectedIndex = cmbJornada.FindStringExact(.TipoJornada.Trim)

                _Paso = "24"
                'OTROS Datos
                cmbCalcularNomina.SelectedIndex = IIf(.CalcularNomina, 1, 0)
                ' Health card, FM3, FM2 and pension dates follow the same rule: an unset date
                ' shows the empty mask pattern.
                mskTarjetaSalud.Text = IIf(.TarjetaSalud = #12:00:00 AM#, "__/__/____", .TarjetaSalud.ToShortDateString)
                txtVig_tarjeta.Text = .vig_tarjeta.Trim
                cmbInduccion.SelectedIndex = cmbInduccion.FindStringExact(.Induccion.Trim)
                txtLocker.Text = .Locker.Trim
                txtReferencia.Text = .Referencia.Trim
                mskFM3.Text = IIf(.VencimientoFM3 = #12:00:00 AM#, "__/__/____", .VencimientoFM3.ToShortDateString)
                txtNombreAccidente.Text = .LlamarAccidente.Trim

                _Paso = "25"
                txtTelefonoAccidente.Text = .TelefonoAccidente.Trim
                cmbtiposan.SelectedIndex = cmbtiposan.FindStringExact(.TipoSangre.Trim)
                txtPuntuacion.Text = .Puntuacion
                txtbeneficiario1.Text = .Beneficiario1.Trim
                txtporcentaje1.Text = .Porcentaje1
                txtbeneficiario2.Text = .Beneficiario2.Trim
                txtporcentaje2.Text = .Porcentaje2
                txtbeneficiario3.Text = .Beneficiario3.Trim
                txtporcentaje3.Text = .Porcentaje3
                txtbeneficiario4.Text = .Beneficiario4.Trim
                txtporcentaje4.Text = .Porcentaje4

                _Paso = "26"
                mskFM2.Text = IIf(.VencimientoFM2 = #12:00:00 AM#, "__/__/____", .VencimientoFM2.ToShortDateString)
                ' The mapping is inverted: a stored 1 selects the first item, and any other value
                ' selects the second.
                If .Desplazado = 1 Then
                    cmbdesplazado.SelectedIndex = 0
                Else
                    cmbdesplazado.SelectedIndex = 1
                End If
                ' OmiteCalculo, TipoPension and TratamientoPension are used directly as list
                ' positions.
                cmbOmiteCalculo.SelectedIndex = .OmiteCalculo
                txtCorreoElectronico.Text = .CorreoElectronico.Trim

                _Paso = "27"
                'pantalla pension
                txtOficioPension.Text = .OficioPension.ToString
                mskInicioPension.Text = IIf(.FechaInicioPension = #12:00:00 AM#, "__/__/____", .FechaInicioPension.ToShortDateString)
                txtValorPension.Text = Format(.ValorPension, "##,##0.00")
                mskOtorgaPension.Text = IIf(.FechaOtorgaPension = #12:00:00 AM#, "__/__/____", .FechaOtorgaPension.ToShortDateString)
                cmbTipoPension.SelectedIndex = .TipoPension
                cmbTratamientoPension.SelectedIndex = .TratamientoPension

                _Paso = "28"
                'pantalla carga expediente
                If .DocActa = 1 Then
                    cbActa.Checked = True
                Else
                    cbActa.Checked = False
                End If
                If .DocComprobante = 1 Then
                    cbComprobante.Checked = True
                Else
                    cbComprobante.Checked = False
                End If
                If .DocCredencial = 1 Then
                    cbCredencial.Checked = True
                Else
                    cbCredencial.Checked = False
                End If

                _Paso = "29"
                If .DocConstancia = 1 Then
                    cbConstancia.Checked = True
                Else
                    cbConstancia.Checked = False
                End If
                If .DocImss = 1 Then
                    cbImss.Checked = True
                Else
                    cbImss.Checked = False
                End If
                If .DocFotos = 1 Then
                    cbFotos.Checked = True
                Else
                    cbFotos.Checked = False
                End If

                _Paso = "30"
                If .DocCurp = 1 Then
                    cbCurp.Checked = True
                Else
                    cbCurp.Checked = False
                End If
                If .DocRfc = 1 Then
                    cbRfc.Checked = True
                Else
                    cbRfc.Checked = False
                End If
                If .DocTarjeta = 1 Then
                    cbTarjeta.Checked = True
                Else
                    cbTarjeta.Checked = False
                End If


                _Paso = "31"
                ' A required flag of 1 selects the first item of its cmbrequerido combo and
                ' enables the matching document box. Otherwise the second item is selected and the
                ' box's Enabled state is left as it was.
                If .SINODocTarjeta = 1 Then
                    cmbrequerido1.SelectedIndex = 0
                    cbTarjeta.Enabled = True
                Else
                    cmbrequerido1.SelectedIndex = 1
                End If
                If .DocCroc = 1 Then
                    cbCroc.Checked = True
                Else
                    cbCroc.Checked = False
                End If
                If .SINODocCroc = 1 Then
                    cmbrequerido2.SelectedIndex = 0
                    cbCroc.Enabled = True
                Else
                    cmbrequerido2.SelectedIndex = 1
                End If

                If .DocAntecedentes = 1 Then
                    cbAntecedentes.Checked = True
                Else
                    cbAntecedentes.Checked = False
                End If

                _Paso = "32"
                If .SINODocAntecedentes = 1 Then
                    cmbrequerido3.SelectedIndex = 0
                    cbAntecedentes.Enabled = True
                Else
                    cmbrequerido3.SelectedIndex = 1
                End If
                If .DocCartilla = 1 Then
                    cbCartilla.Checked = True
                Else
                    cbCartilla.Checked = False
                End If
                If .SINODocCartilla = 1 Then
                    cmbrequerido4.SelectedIndex = 0
                    cbCartilla.Enabled = True
                Else
                    cmbrequerido4.SelectedIndex = 1
                End If
                If .DocLicencia = 1 Then
                    cbLicencia.Checked = True
                Else
                    cbLicencia.Checked = False
                End If

                _Paso = "33"
                If .SINODocLicencia = 1 Then
                    cmbrequerido5.SelectedIndex = 0
                    cbLicencia.Enabled = True
                Else
                    cmbrequerido5.SelectedIndex = 1
                End If
                If .DocRetencion = 1 Then
                    cbRetencion.Checked = True
                Else
                    cbRetencion.Checked = False
                End If
                If .DocLaborales = 1 Then
                    cbLaborales.Checked = True
                Else
                    cbLaborales.Checked = False
                End If
                If .DocNogravidez = 1 Then
                    cbNogravidez.Checked = True
                Else
                    cbNogravidez.Checked = False
                End If

                _Paso = "34"
                If .SINONogravidez = 1 Then
                    cmbrequerido6.SelectedIndex = 0
                    cbNogravidez.Enabled = True
                Else
                    cmbrequerido6.SelectedIndex = 1
                End If
                If .DocInduccion = 1 Then
                    cbInduccion.Checked = True
                Else
                    cbInduccion.Checked = False
                End If
                If .DocPoliza = 1 Then
                    cbPoliza.Checked = True
                Else
                    cbPoliza.Checked = False
                End If

                _Paso = "35"

                ' Runs only after every field and document box has been filled.
                ValidaBotonesExiste()

                _Paso = "36"
                ' The photo is taken from the loaded worker object, which also supplies
                ' Tiene_Notas for the notes label below.
                picFoto.Image = .GetFotografia

                ' Only mode "R" touches the notes label. Other modes leave its visibility
                ' unchanged.
                If _modo_operacion = "R" Then
                    Label108.Visible = .Tiene_Notas
                End If

                _Paso = "37"
            End With

        Catch ex As Exception
            ' The message names the method and the last _Paso reached, followed by the exception
            ' text.
            MessageBox.Show("LoadKardexTrabajador (" & _Paso & ") : " & ex.Message)
        End Try
    End Sub
End Class
End Namespace
