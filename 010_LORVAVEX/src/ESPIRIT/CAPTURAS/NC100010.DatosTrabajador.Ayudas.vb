' Copies the worker capture form's controls into the mTRABAJADOR object and provides lookup
' helpers that fill key text boxes from catalog tables. SetDatosTrabajador goes through the form
' section by section, and tracks the current section in pasa and the current step in paso so that
' an error message can name where it failed. Date boxes are stored only when they hold a valid
' date and become Nothing otherwise, blank numbers become 0 (or 1 for Antiguedad), and check boxes
' and combos become 0/1 flags. The lookup routines pass a catalog DataTable and the box's current
' text to Funciones.ayudaF4x_, then write the chosen key back into the text box that
' SetDatosTrabajador later reads. ayudaFotografia loads a picture into picFoto and keeps its path
' in the Tag.
Imports CrystalDecisions.ReportSource
Imports LORVAVEX.PROCNASA
Namespace ESPIRIT.CAPTURAS
Partial Public Class NC100010
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Any exception jumps to the single Catch at the end, so the copy stops there. Fields assigned
    ''' before the failure keep their new values, later ones keep whatever mTRABAJADOR already held,
    ''' and the only sign of the failure is the message box.
    ''' </summary>
    Private Function SetDatosTrabajador()
        ' paso is set only in the first section and is cleared when the second starts, so later
        ' sections report only pasa.
        Dim pasa As String, paso As String
        Try
            pasa = "Datos Generales"

            With mTRABAJADOR
                paso = "Paso 1"
                .Clave = txtClaveTrabajador.Text.Trim
                .Nombre = txtNombre.Text.Trim
                .Paterno = txtPaterno.Text.Trim
                .Materno = txtMaterno.Text.Trim
                .RespetaAntiguedad = chkResAnt.Checked

                paso = "Paso 2"
                ' IsDate tests the masked text as it is, so an incomplete mask or a date that
                ' doesn't exist stores Nothing instead of throwing.
                If IsDate(mskFechaAlta.Text) Then
                    .FechaAlta = CDate(mskFechaAlta.Text.Trim)
                Else
                    .FechaAlta = Nothing
                End If


                If IsDate(mskFechaIngreso.Text) Then
                    .FechaIngreso = CDate(mskFechaIngreso.Text.Trim)
                Else
                    .FechaIngreso = Nothing
                End If

                If IsDate(mskFechaModificacion.Text) Then
                    .FechaImss = CDate(mskFechaModificacion.Text.Trim)
                Else
                    .FechaImss = Nothing
                End If
                If IsDate(mskFechaAntiguedad.Text) Then
                    .FechaAntiguedad = CDate(mskFechaAntiguedad.Text.Trim)
                Else
                    .FechaAntiguedad = Nothing
                End If
                paso = "Paso 3"
                .ClaveCompania = txtCompania.Text.Trim
                ' The cost-centre key and the factor type come from labels, which the user can't
                ' type into, not from text boxes.
                .ClaveCentroDeCosto = lblClaveCentro.Text.Trim
                .ClaveSucursal = txtSucursal.Text.Trim
                .ClaveDepartamento = txtDepto.Text.Trim
                .ClavePuesto = txtPuesto.Text.Trim

                .TipoFactor = lblClaveFactor.Text.Trim

                'Los valores vacios se toman como 0: "If(Propiedad <> String.Empty, CDbl(Propiedad), 0)"
                .SueldoDiario = If(txtSueldoDiario.Text.Trim <> String.Empty, CDbl(txtSueldoDiario.Text.Trim), 0)
                ' If() short-circuits, so CDbl runs only on non-blank text. Text that isn't a
                ' number, such as "12x", throws to the outer Catch and is reported as "Paso 3".
                .SueldoVariable = If(txtSueldoVariable.Text.Trim <> String.Empty, CDbl(txtSueldoVariable.Text.Trim), 0)
                .SueldoIntegrado = If(txtSueldoIntegrado.Text.Trim <> String.Empty, CDbl(txtSueldoIntegrado.Text.Trim), 0)
                .SueldoInfonavit = If(txtSueldoInfonavit.Text.Trim <> String.Empty, CDbl(txtSueldoInfonavit.Text.Trim), 0)
                .SueldoMensual = If(txtSueldoMensual.Text.Trim <> String.Empty, CDbl(txtSueldoMensual.Text.Trim), 0)
                .FactorIntegracion = If(lblFactor.Text.Trim <> String.Empty, CDbl(lblFactor.Text.Trim), 0)

                paso = "Paso 4"
                .TipoTrabajador = lblTipoTrabajador.Text.Trim
                .CausaCambioPuesto = cmbCambioPuesto.Text.Trim
                ' SelectedValue is an Object and is Nothing when nothing is selected. The mode "R"
                ' check further down may empty this value again.
                .cve_cambio_puesto = cmbCambioPuesto.SelectedValue
                .Activo = mTRABAJADOR.Activo

                Try
                    ' IIf evaluates both arms before choosing, so CDbl runs even on a blank label.
                    ' CDbl("") throws and the inner Catch stores 1, so "" gives 1, any unparsable
                    ' text gives 1, and "1.25" gives 1.25.
                    .Antiguedad = IIf(lblAntFactor.Text.Trim <> String.Empty, CDbl(lblAntFactor.Text.Trim), 1)
                Catch ex As Exception
                    .Antiguedad = 1
                End Try

                ' Stored as the text "SI" or "NO", not as a Boolean.
                .Req_Personal = IIf(chkReqPersonal.Checked = True, "SI", "NO")

            End With
            ' These four flags come from form fields, not controls, and are copied once the first
            ' With block has finished.
            mTRABAJADOR.ReemplazaSUC = _ReemSUC
            mTRABAJADOR.ReemplazaDEP = _ReemDEP
            mTRABAJADOR.ReemplazaPUE = _ReemPUE
            mTRABAJADOR.ConservaSaldo = _ConservaSaldo
            ' Only in operation mode "R" with the cause-of-change combo hidden is the key emptied,
            ' overriding the SelectedValue copied above. And evaluates both sides, which is
            ' harmless here.
            If _modo_operacion.Trim = "R" And cmbCambioPuesto.Visible = False Then
                mTRABAJADOR.cve_cambio_puesto = ""

            End If

            pasa = "Datos Recursos Humanos"
            ' Clearing paso keeps the first section's step label out of messages raised by later
            ' sections.
            paso = ""
            With mTRABAJADOR
                .Calle = txtCalle.Text.Trim
                .Numero = txtNumero.Text.Trim
                .Colonia = txtColonia.Text.Trim
                ' Val reads leading digits and ignores the rest without throwing. "" gives 0,
                ' "12A" gives 12 and "06000" gives 6000, shown again with its five digits.
                .CP = Val(txtCP.Text.Trim)
                .Telefono1 = txtTelefono.Text.Trim
                .Telefono2 = txtCelular.Text.Trim
                .Telefono3 = txtOtroTel.Text.Trim
                .Poblacion = txtMunicipio.Text.Trim
                .Padre = txtPadre.Text.Trim
                .Madre = txtMadre.Text.Trim
                .Sexo = cmbSexo.GetItemText(cmbSexo.SelectedItem)
                .EstadoCivil = cmbEstadoCivil.GetItemText(cmbEstadoCivil.SelectedItem)
                ' DateTimePicker.Value always holds a date, so unlike the masked dates
                ' FechaNacimiento is never Nothing here.
                .FechaNacimiento = dtpFechaNacimiento.Value
                .Nacionalidad = txtNacionalidad.Text.Trim
                .Escolaridad = cmbEscolaridad.SelectedValue
                .Carrera = cmbCarrera.SelectedValue
                .Estado = cmbEstado.SelectedValue
                .LugarNacimiento = cmbLugarNacimiento.SelectedValue
                .Localidad = txtLocalidad.Text.Trim
                ' SelectedIndex is -1 when nothing is chosen, so EstadoNivel, TipoCredito,
                ' OmiteCalculo, TipoPension and TratamientoPension can all store -1.
                .EstadoNivel = cmbEstadoNivel.SelectedIndex
                .Cveinstituto = cmbInstitutos.SelectedValue
            End With

            pasa = "Datos Nomina"
            With mTRABAJADOR
                .RFC = txtRFC.Text.Trim
                .Comisiones = txtComisiones.Text.Trim
                .CuentaBancaria = txtCuentaBanco.Text.Trim
                .ClaveTurno = txtTurno.Text.Trim
                .TurnoActual = txtTurnoActual.Text.Trim
                .ControlInterno = txtControlInterno.Text.Trim
                .Descanso1 = cmbDescanso1.GetItemText(cmbDescanso1.SelectedItem)
                .Descanso2 = cmbDescanso2.GetItemText(cmbDescanso2.SelectedItem)
                .ClaveTipoNomina = cmbTipoNomina.SelectedValue
                .TipoPago = cmbTipoPago.GetItemText(cmbTipoPago.SelectedItem)
                .PTU = cmbDerechoPTU.GetItemText(cmbDerechoPTU.SelectedItem)
                Dim ind As Integer = cmbCuotaSindical.SelectedIndex
                ' ind.ToString gives "0", "1", "-1" and so on. CBool of numeric text is False only
                ' for "0", so the first item gives False and any other index, including -1 for no
                ' selection, gives True.
                .CuotaSindical = CBool(ind.ToString)
                .Clave_Banco = cmbBanco.SelectedValue
                .Numero_Tarjeta = txtNumTarjeta.Text.Trim
                .CLABE = txtCLABE.Text.Trim
                'OPCION REGIMEN.
                .Regimen = cmbRegimen.SelectedValue

            End With

            pasa = "Datos Imss Infonavit"
            'Valores vacios de la aportacion adicional, del credito y bimestral se toman como cero
            With mTRABAJADOR
                .Afiliacion = txtAfiliacion.Text.Trim
                .Curp = txtCurp.Text.Trim
                .Afore = txtAfore.Text.Trim
                ' A blank box is rewritten in place to "0.00", so the user sees the default
                ' afterwards. Double.Parse then reads the box using the current culture, and
                ' non-numeric text throws to the outer Catch as "Datos Imss Infonavit".
                txtAportacionAdicional.Text = IIf(txtAportacionAdicional.Text.Trim <> String.Empty, txtAportacionAdicional.Text, "0.00")
                .AportacionVoluntaria = Double.Parse(txtAportacionAdicional.Text)
                .TipoContratacion = cmbTipoContrato.GetItemText(cmbTipoContrato.SelectedItem)
                .SemanaReducida = cmbSemanaReducida.Text
                .FolioCredito = txtCredito.Text.Trim
                ' Same write-back default as the contribution box, with four decimals, and the
                ' same pattern follows for the bimonthly value.
                txtValorCredito.Text = IIf(txtValorCredito.Text <> String.Empty, txtValorCredito.Text, "0.0000")
                .ValorCredito = Double.Parse(txtValorCredito.Text)
                txtValorBimestre.Text = IIf(txtValorBimestre.Text <> String.Empty, txtValorBimestre.Text, "0.0000")
                .ValorBimestral = Double.Parse(txtValorBimestre.Text)
                If IsDate(mskFechaInicioCredito.Text) Then
                    .FechaIniciaCredito = (CDate(mskFechaInicioCredito.Text))
                Else
                    .FechaIniciaCredito = Nothing
                End If

                If IsDate(mskFechaOtorgaCredito.Text) Then
                    .FechaOtorgamiento = CDate(mskFechaOtorgaCredito.Text)
                Else
                    .FechaOtorgamiento = Nothing
                End If

                .UnidadMedica = txtUnidadMedica.Text.Trim
                .TipoCredito = cmbTipoCredito.SelectedIndex
                .TipoJornada = cmbJornada.Text.Trim

            End With

            pasa = "Datos Extras"
            With mTRABAJADOR
                .CorreoElectronico = txtCorreoElectronico.Text.Trim
                ' The IIf yields 0 for the first item and 1 for any other index. CBool turns these
                ' into False and True, so no selection (-1) also gives True.
                .CalcularNomina = CBool(IIf(cmbCalcularNomina.SelectedIndex = 0, 0, 1))
                If IsDate(mskTarjetaSalud.Text) Then
                    .TarjetaSalud = CDate(mskTarjetaSalud.Text)
                Else
                    .TarjetaSalud = Nothing
                End If
                .vig_tarjeta = txtVig_tarjeta.Text.Trim
                .Induccion = cmbInduccion.Text.Trim
                .Locker = txtLocker.Text.Trim
                .Referencia = txtReferencia.Text.Trim

                If IsDate(mskFM3.Text) Then
                    .VencimientoFM3 = CDate(mskFM3.Text)
                Else
                    .VencimientoFM3 = Nothing
                End If
                .LlamarAccidente = txtNombreAccidente.Text.Trim
                .TelefonoAccidente = txtTelefonoAccidente.Text.Trim
                .TipoSangre = cmbtiposan.Text
                'Valores vacios de los beneficiarios se toman como cero
                If txtPuntuacion.Text = "" Then .Puntuacion = 0 Else .Puntuacion = CDbl(txtPuntuacion.Text)
                .Beneficiario1 = txtbeneficiario1.Text
                ' An empty percentage is stored as 0. Any other text goes through CDbl, which
                ' throws on non-numbers and stops the copy in "Datos Extras".
                If txtporcentaje1.Text = "" Then .Porcentaje1 = 0 Else .Porcentaje1 = CDbl(txtporcentaje1.Text)
                .Beneficiario2 = txtbeneficiario2.Text
                If txtporcentaje2.Text = "" Then .Porcentaje2 = 0 Else .Porcentaje2 = CDbl(txtporcentaje2.Text)
                .Beneficiario3 = txtbeneficiario3.Text
                If txtporcentaje3.Text = "" Then .Porcentaje3 = 0 Else .Porcentaje3 = CDbl(txtporcentaje3.Text)
                .Beneficiario4 = txtbeneficiario4.Text
                If txtporcentaje4.Text = "" Then .Porcentaje4 = 0 Else .Porcentaje4 = CDbl(txtporcentaje4.Text)
                .OmiteCalculo = cmbOmiteCalculo.SelectedIndex
            End With

            pasa = "Datos Extras II"
            With mTRABAJADOR
                ' Val keeps only the leading numeric part and never throws: "" gives 0 and "45-B"
                ' gives 45.
                .OficioPension = Val(txtOficioPension.Text)

                If IsDate(mskInicioPension.Text) Then
                    .FechaInicioPension = CDate(mskInicioPension.Text)
                Else
                    .FechaInicioPension = Nothing
                End If
                ' Same write-back default as the contribution box: a blank box shows "0.00"
                ' afterwards and is then parsed.
                txtValorPension.Text = IIf(txtValorPension.Text.Trim <> String.Empty, txtValorPension.Text, "0.00")
                .ValorPension = Double.Parse(txtValorPension.Text)
                If IsDate(mskOtorgaPension.Text) Then
                    .FechaOtorgaPension = CDate(mskOtorgaPension.Text)
                Else
                    .FechaOtorgaPension = Nothing
                End If
                .TipoPension = cmbTipoPension.SelectedIndex
                .TratamientoPension = cmbTratamientoPension.SelectedIndex


                ' The first item maps to 1, and every other index, including no selection, maps to
                ' 0. This is the reverse of the calculate-payroll combo, where the first item
                ' gives False.
                If cmbdesplazado.SelectedIndex = 0 Then
                    .Desplazado = 1
                Else
                    .Desplazado = 0
                End If

                If IsDate(mskFM2.Text) Then
                    .VencimientoFM2 = CDate(mskFM2.Text)
                Else
                    .VencimientoFM2 = Nothing
                End If

            End With
            'Se agregan los requisitos de contratacion a los datos del trabajador, asi como una tabla relacionada
            pasa = "Requisitos de Contratacion"
            With mTRABAJADOR
                ' Each requirement check box becomes 1 when checked and 0 otherwise.
                If cbActa.Checked Then .DocActa = 1 Else .DocActa = 0
                If cbComprobante.Checked Then .DocComprobante = 1 Else .DocComprobante = 0
                If cbCredencial.Checked Then .DocCredencial = 1 Else .DocCredencial = 0
                If cbConstancia.Checked Then .DocConstancia = 1 Else .DocConstancia = 0
                If cbImss.Checked Then .DocImss = 1 Else .DocImss = 0
                If cbFotos.Checked Then .DocFotos = 1 Else .DocFotos = 0
                If cbCurp.Checked Then .DocCurp = 1 Else .DocCurp = 0
                If cbRfc.Checked Then .DocRfc = 1 Else .DocRfc = 0
                If cbTarjeta.Checked Then .DocTarjeta = 1 Else .DocTarjeta = 0
                ' The cmbrequerido1 to cmbrequerido6 combos use the same first-item-means-1 rule
                ' as cmbdesplazado. They pair with Tarjeta, Croc, Antecedentes, Cartilla, Licencia
                ' and Nogravidez.
                If cmbrequerido1.SelectedIndex = 0 Then .SINODocTarjeta = 1 Else .SINODocTarjeta = 0
                If cbCroc.Checked Then .DocCroc = 1 Else .DocCroc = 0
                If cmbrequerido2.SelectedIndex = 0 Then .SINODocCroc = 1 Else .SINODocCroc = 0
                If cbAntecedentes.Checked Then .DocAntecedentes = 1 Else .DocAntecedentes = 0
                If cmbrequerido3.SelectedIndex = 0 Then .SINODocAntecedentes = 1 Else .SINODocAntecedentes = 0
                If cbCartilla.Checked Then .DocCartilla = 1 Else .DocCartilla = 0
                If cmbrequerido4.SelectedIndex = 0 Then .SINODocCartilla = 1 Else .SINODocCartilla = 0
                If cbLicencia.Checked Then .DocLicencia = 1 Else .DocLicencia = 0
                If cmbrequerido5.SelectedIndex = 0 Then .SINODocLicencia = 1 Else .SINODocLicencia = 0
                If cbRetencion.Checked Then .DocRetencion = 1 Else .DocRetencion = 0
                If cbLaborales.Checked Then .DocLaborales = 1 Else .DocLaborales = 0
                If cbNogravidez.Checked Then .DocNogravidez = 1 Else .DocNogravidez = 0
                If cmbrequerido6.SelectedIndex = 0 Then .SINONogravidez = 1 Else .SINONogravidez = 0
                If cbInduccion.Checked Then .DocInduccion = 1 Else .DocInduccion = 0
                If cbPoliza.Checked Then .DocPoliza = 1 Else .DocPoliza = 0

            End With

        Catch ex As Exception
            ' Example messages: "SetDatosTrabajador (Datos Generales Paso 3) : ..." in the first
            ' section, and "(Datos Nomina ) : ..." later, where paso is empty.
            MessageBox.Show(("SetDatosTrabajador (" + pasa.Trim + " " + paso.Trim + ") : ") & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Passes dtCOMPANIAS, the current text and column/caption pairs to Funciones.ayudaF4x_. A
    ''' non-Nothing result puts the key in txtCompania and the name in lblCompania, while Nothing
    ''' leaves both unchanged. This call passes the name column before the key, whereas the other
    ''' lookups pass the key first.
    ''' </summary>
    Private Sub ayudaCompania()
        Try

            Dim ResDLL
            ResDLL = Funciones.ayudaF4x_(dtCOMPANIAS, txtCompania.Text, "Catálogo de Compañias", "nombre_compania", "Compañia", "CLAVE_COMPANIA", "Clave", "", "", "", "")
            If Not ResDLL Is Nothing Then
                ' ResDLL is untyped, so indexing it by column name is resolved at run time. A
                ' column that isn't there raises here and is shown by the Catch.
                txtCompania.Text = ResDLL("CLAVE_COMPANIA")
                lblCompania.Text = ResDLL("nombre_compania")
            End If

        Catch ex As Exception
            MessageBox.Show("ayudaCompania : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same lookup pattern as ayudaCompania over dtSUCURSALES, filling txtSucursal and lblSucursal.
    ''' </summary>
    Private Sub ayudaSucursal()
        Try
            Dim ResDLL
            ResDLL = Funciones.ayudaF4x_(dtSUCURSALES, txtSucursal.Text, "Catálogo de Sucursales", "CLAVE_SUCURSAL", "Clave", "nombre_sucursal", "Sucursal", "", "", "", "")
            If Not ResDLL Is Nothing Then
                txtSucursal.Text = ResDLL("CLAVE_SUCURSAL")
                lblSucursal.Text = ResDLL("nombre_sucursal")
            End If

        Catch ex As Exception
            MessageBox.Show("ayudaSucursal : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same lookup pattern over dtDEPTOS, filling txtDepto and lblDepto.
    ''' </summary>
    Private Sub ayudaDepartamento()
        Try
            Dim ResDLL
            ResDLL = Funciones.ayudaF4x_(dtDEPTOS, txtDepto.Text, "Catálogo de Departamentos", "CLAVE_DEPTO", "Clave", "nombre_depto", "Departamento", "", "", "", "")
            If Not ResDLL Is Nothing Then
                txtDepto.Text = ResDLL("CLAVE_DEPTO")
                lblDepto.Text = ResDLL("nombre_depto")
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaDepartamento : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same lookup pattern over dtPUESTOS, filling txtPuesto and lblPuesto.
    ''' </summary>
    Private Sub ayudaPuesto()
        Try
            Dim ResDLL
            ResDLL = Funciones.ayudaF4x_(dtPUESTOS, txtPuesto.Text, "Catálogo de Puestos", "CLAVE_PUESTO", "Clave", "nombre_puesto", "Puesto", "", "", "", "")
            If Not ResDLL Is Nothing Then
                txtPuesto.Text = ResDLL("CLAVE_PUESTO")
                lblPuesto.Text = ResDLL("nombre_puesto")
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaPuesto : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the dialog options on every call, then on OK loads the file, stretches it to the box
    ''' and keeps its path. A file that can't be read as an image throws before picFoto changes, so
    ''' the previous picture stays.
    ''' </summary>
    Private Sub ayudaFotografia()
        Try
            ofdFotografia.AddExtension = True
            ofdFotografia.DefaultExt = "jpg"
            ofdFotografia.Filter = "Archivo de Imagen (*.jpg,*.bmp,*.gif)|*.jpg;*.bmp;*.gif"
            If ofdFotografia.ShowDialog(Me) = DialogResult.OK Then
                ' Image.FromFile keeps the file open for as long as the image exists.
                picFoto.Image = System.Drawing.Image.FromFile(ofdFotografia.FileName)
                picFoto.SizeMode = PictureBoxSizeMode.StretchImage
                ' The Tag holds the source path, the only record of the picture's origin kept
                ' here.
                picFoto.Tag = ofdFotografia.FileName
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaFotografia_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only the key is written back; the description column appears in the list but fills no label.
    ''' </summary>
    Private Sub ayudaTurnos()
        Try
            Dim ResDLL
            ResDLL = Funciones.ayudaF4x_(dtTURNOS, txtTurno.Text, "Catálogo de Turnos", "CLAVE_HORARIO", "Clave", "descripcion", "Descripción", "", "", "", "")
            If Not ResDLL Is Nothing Then
                txtTurno.Text = ResDLL("CLAVE_HORARIO")
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTurnos : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same dtTURNOS catalog as ayudaTurnos but writes to txtTurnoActual, so the two turn
    ''' fields are chosen independently.
    ''' </summary>
    Private Sub ayudaTurnosActual()
        Try
            Dim ResDLL
            ResDLL = Funciones.ayudaF4x_(dtTURNOS, txtTurnoActual.Text, "Catálogo de Turnos", "CLAVE_HORARIO", "Clave", "descripcion", "Descripción", "", "", "", "")
            If Not ResDLL Is Nothing Then
                txtTurnoActual.Text = ResDLL("CLAVE_HORARIO")
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTurnosActual : " & ex.Message)
        End Try
    End Sub


End Class
End Namespace
