' Edits the company record on this form and audits each save. Pressing Aceptar runs
' ValidaCapturas, copies every control into the shared mEMPRESA object, saves it with
' ActualizaEmpresas, then builds a long text summary in _descripcionBITA that CreaBitacora writes
' as one audit entry. Leaving the key box checks the key against the full company catalog, so a
' duplicate key is cleared before any save. The check-box handlers only enable, disable or tick
' related controls, and the key-press filter limits the commission box to digits, dots and
' backspace. Once a save succeeds, the logo button opens NC440011 in edit mode for the same
' company.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.MODCIERREMES
Imports LORVAVEX.ESPIRIT.CONTROLES.container
Imports ESPIRIT.CONTROLES.container
Imports ESPIRIT.DATOS.CLS_NOMINA
Imports ESPIRIT.LogicaNegocios
Namespace ESPIRIT.CAPTURAS
Partial Public Class NC560011
    Inherits System.Windows.Forms.Form

#Region "Botones"

    ''' <summary>
    ''' Saves the company and then logs it, in that order. Nothing happens unless ValidaCapturas
    ''' passes. Any exception in the Try block is shown with this method's name as the message
    ''' prefix.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        ' A fresh object is built on each click, so no value from an earlier save carries over
        ' into this one.
        mEMPRESA = New CLS_GENERAL

        If ValidaCapturas() Then
            Try
                With mEMPRESA
                    .CveEmpresa = Me.txtCveEmpresa.Text.Trim
                    .Descripcion = Me.txtDescripcion.Text.Trim
                    .Rfc = Me.txtRfc.Text.Trim
                    .Calle = Me.txtCalle.Text.Trim
                    .Colonia = Me.txtColonia.Text.Trim
                    .Poblacion = Me.txtPoblacion.Text.Trim
                    .Municipio = Me.txtMunicipio.Text.Trim
                    .Estado = Me.txtEstado.Text.Trim
                    .Cp = Me.txtCp.Text.Trim
                    .Telefono1 = Me.txtTelefono1.Text.Trim
                    .Telefono2 = Me.txtTelefono2.Text.Trim
                    .Telefono3 = Me.txtTelefono3.Text.Trim
                    .Representante = Me.txtRepresentante.Text.Trim
                    .Ocupacion = Me.txtOcupacion.Text.Trim
                    .RegFonacot = Me.txtRegFonacot.Text.Trim
                    .RegInfonavit = Me.txtRegInfonavit.Text.Trim
                    .RegSiem = Me.txtRegSiem.Text.Trim
                    .RegEstatal = Me.txtRegEstatal.Text.Trim
                    ' The user comes from _usuario, while CreaBitacora logs gUSUARIO.Login, so the
                    ' saved record and the audit entry can carry different user values.
                    .Usuario = _usuario.Trim
                    .CvePerfil = Me.cmbPerfiles.SelectedValue
                    .CveBanco = Me.cmbBanco.SelectedValue
                    .CveGrupo = Me.cmbGrupos.SelectedValue
                    .CveBancoBanco = Me.txtClaveBanco.Text.Trim
                    .CveSucursal = Me.txtClaveSucursal.Text.Trim
                    .CveOficinaGestora = Me.txtOficinaGestora.Text.Trim
                    .CveProdVales = Me.txtProdVales.Text.Trim
                    .SucursalKit = Me.txtSucursalKit.Text.Trim
                    .NumContratoBanco = Me.txtNumContrato.Text.Trim
                    .NumClienteBanco = Me.txtNumCliente.Text.Trim
                    .NumCuentaBanco = Me.txtCuentaCargo.Text.Trim
                    .CveProdNomina = Me.txtProdNomina.Text.Trim
                    .DarPreferencia = IIf(Me.chkPreferencia.Checked = True, "SI", "NO")

                    .CtaConcentradora = Me.txtCtaConcentradora.Text.Trim

                    .CtaIva = Me.txtCtaIva.Text.Trim
                    ' ValidaCapturas does not check this box. An empty or non-numeric value makes
                    ' CDbl throw here, before ActualizaEmpresas, so the catch reports it and
                    ' nothing is saved.
                    .Iva = CDbl(Me.txtiva.Text.Trim)

                    .CveBancoFA = Me.cmbBancoFA.SelectedValue
                    .ContratoFA = Me.txtContratoFA.Text.Trim
                    .SubContratoFA = Me.txtsubcontratoFA.Text.Trim
                    .NombreCorto = Me.txtNombreCorto.Text.Trim
                    .Prefijo = Me.txtPrefijo.Text.Trim
                    .ReplicaCat = Me.cmbReplica.Text.Trim

                    ' The schedule values are saved even when HabilitaABC has disabled their
                    ' controls, because a disabled check box or picker keeps its last value.
                    .AplicaCC = chkAplicarCC.Checked
                    .AplicaDiaSig = chkAplicaDiaSig.Checked
                    .AplicaFinSem = chkAplicaFinSem.Checked
                    .LunCC = chkLunCC.Checked
                    .MarCC = chkMarCC.Checked
                    .MieCC = chkMieCC.Checked
                    .JueCC = chkJueCC.Checked
                    .VieCC = chkVieCC.Checked
                    .SabCC = chkSabCC.Checked
                    .DomCC = chkDomCC.Checked
                    ' Times are stored as 24-hour "HH:mm" text. For example, 2:05 PM is stored as
                    ' "14:05".
                    .HoraInicio = dtpHoraInicio.Value.ToString("HH:mm")
                    .HoraFinal = dtpHoraFinal.Value.ToString("HH:mm")
                    .ClaveAutomatica = chkClaveAuto.Checked

                    .Actividad = txtActividad.Text.Trim
                    .OrigenRecurso = Me.cmbOrigenRecursos.SelectedValue
                    .RegimenFiscal = Me.cmbRegimenFiscal.SelectedValue
                    .Aplica_CRP = IIf(Me.chkAplicaCRP.Checked = True, "SI", "NO")
                    .Aplica_PsFiscal = IIf(Me.chkPrevisionFiscal.Checked = True, "SI", "NO")
                    .Aplica_Uma = IIf(Me.chkAplicaUma.Checked = True, "SI", "NO")

                    .Segmento = IIf(Me.chkSegmento.Checked = True, "SI", "NO")
                    .AplicaEmpleados = IIf(Me.chkAplicaEmpleados.Checked = True, "SI", "NO")
                    .AplicaDevISR = IIf(Me.chkAplicaDevISR.Checked = True, "SI", "NO")
                    .AplicaCobroSUBS = IIf(Me.chkAplicaCobroSUBS.Checked = True, "SI", "NO")


                    ' The value is converted to a 32-bit integer before it is assigned.
                    .NumDigitos = Convert.ToInt32(Me.NumDigitos.Value)

                    .RespetaAsig = IIf(Me.chkRespetarCve.Checked = True, "SI", "NO")
                    .CerosIzq = IIf(Me.chkRellenar.Checked = True, "SI", "NO")
                    ' Like Iva, an empty or non-numeric commission throws here, before the save.
                    ' The key filter below admits several dots, for example "1.2.3", and that
                    ' input also fails here.
                    .ComMan = CDbl(Me.txtComMan.Text.Trim)
                    .BloqBaja = cmbBloqBaja.Text.Trim

                    ' From this point the record is already saved. An exception while building the
                    ' log text, or from the message box below, is still reported by the catch, but
                    ' the save is not undone.
                    mEMPRESA.ActualizaEmpresas()

                    ' An Operacion of "A" is logged as ALTA. Any other value is logged as EDITAR.
                    _descripcionBITA = "CATALOGO EMPRESAS, GRABAR Operacion: " & _
                        IIf(Me.Operacion.Trim = "A", "ALTA", "EDITAR")
                    ' The key logged here comes from the CveEmpresa member, not from
                    ' txtCveEmpresa.
                    _descripcionBITA += ", Empresa: " & Me.CveEmpresa.Trim

                    _descripcionBITA += ", Descripcion: " & Me.txtDescripcion.Text.Trim & _
                                        ", RFC : " + Me.txtRfc.Text.Trim

                    _descripcionBITA += ", Representante : " & Me.txtRepresentante.Text.Trim & _
                                        ", Ocupacion : " + Me.txtOcupacion.Text.Trim

                    ' SelectedValue is read through Convert.ToString, so a combo with no
                    ' selection is logged with an empty key.
                    _descripcionBITA += ", Perfil : " & Convert.ToString(Me.cmbPerfiles.SelectedValue).Trim & _
                                        "-" & Me.cmbPerfiles.Text.Trim

                    _descripcionBITA += ", Banco : " & Convert.ToString(Me.cmbBanco.SelectedValue).Trim & _
                                        "-" & Me.cmbBanco.Text.Trim

                    _descripcionBITA += ", Grupo Empresa : " & Convert.ToString(Me.cmbGrupos.SelectedValue).Trim & _
                                        "-" & Me.cmbGrupos.Text.Trim

                    _descripcionBITA += ", Clave Banco : " & Me.txtClaveBanco.Text.Trim & _
                                        ", Sucursal : " + Me.txtClaveSucursal.Text.Trim

                    _descripcionBITA += ", Oficina Gestora : " & Me.txtOficinaGestora.Text.Trim & _
                                        ", Prod. Vales : " + Me.txtProdVales.Text.Trim

                    _descripcionBITA += ", Sucursal Kit : " & Me.txtSucursalKit.Text.Trim & _
                                        ", Num. Contrato : " + Me.txtNumContrato.Text.Trim

                    _descripcionBITA += ", Num. Cliente : " & Me.txtNumCliente.Text.Trim & _
                                        ", Cuenta Cargo : " + Me.txtCuentaCargo.Text.Trim

                    _descripcionBITA += ", Prod. Nomina : " & Me.txtProdNomina.Text.Trim & _
                                        ", Preferencia : " & IIf(Me.chkPreferencia.Checked = True, "SI", "NO")

                    _descripcionBITA += ", CtaConcentradora: " & Me.txtCtaConcentradora.Text.Trim

                    _descripcionBITA += ", Digitos: " + (Me.NumDigitos.Value).ToString

                    _descripcionBITA += ", Respetar Asignada: " & IIf(Me.chkRespetarCve.Checked = True, "SI", "NO")

                    _descripcionBITA += ", Ceros Izquierda: " & IIf(Me.chkRellenar.Checked = True, "SI", "NO")

                    _descripcionBITA += ", CtaIva: " & Me.txtCtaIva.Text.Trim & _
                                        ",   Iva: " & txtiva.Text.Trim


                    ' Unlike the combos above, this SelectedValue is trimmed directly rather than
                    ' through Convert.ToString.
                    _descripcionBITA += ", Banco FA : " & Me.cmbBancoFA.SelectedValue.Trim & _
                                      "-" & Me.cmbBancoFA.Text.Trim

                    _descripcionBITA += ", Contrato FA : " & Me.txtContratoFA.Text.Trim
                    _descripcionBITA += ", Sub-Contrato FA : " & Me.txtsubcontratoFA.Text.Trim
                    _descripcionBITA += ", Nombre Corto : " & Me.txtNombreCorto.Text.Trim
                    _descripcionBITA += ", Prefijo : " & Me.txtPrefijo.Text.Trim
                    _descripcionBITA += ", Replica Cat. : " & Me.cmbReplica.Text.Trim

                    _descripcionBITA += ", Aplicar Horario : " & IIf(Me.chkAplicarCC.Checked = True, "SI", "NO")
                    _descripcionBITA += ", Dia Sig. : " & IIf(Me.chkAplicaDiaSig.Checked = True, "SI", "NO")
                    _descripcionBITA += ", Fin Sem. : " & IIf(Me.chkAplicaFinSem.Checked = True, "SI", "NO")
                    _descripcionBITA += ", Lun : " & IIf(Me.chkLunCC.Checked = True, "SI", "NO")
                    _descripcionBITA += ", Mar : " & IIf(Me.chkMarCC.Checked = True, "SI", "NO")
                    _descripcionBITA += ", Mie : " & IIf(Me.chkMieCC.Checked = True, "SI", "NO")
                    _descripcionBITA += ", Jue : " & IIf(Me.chkJueCC.Checked = True, "SI", "NO")
                    _descripcionBITA += ", Vie : " & IIf(Me.chkVieCC.Checked = True, "SI", "NO")
                    _descripcionBITA += ", Sab : " & IIf(Me.chkSabCC.Checked = True, "SI", "NO")
                    _descripcionBITA += ", Dom : " & IIf(Me.chkDomCC.Checked = True, "SI", "NO")
                    ' The log uses ToShortTimeString, whose format follows the machine's culture,
                    ' so the logged time can differ in form from the "HH:mm" value that is saved.
                    _descripcionBITA += ", Hr. Ini : " & Me.dtpHoraInicio.Value.ToShortTimeString
                    _descripcionBITA += ", Hr. Fin : " & Me.dtpHoraFinal.Value.ToShortTimeString

                    _descripcionBITA += ", Clave Automatica : " & IIf(Me.chkClaveAuto.Checked = True, "SI", "NO")

                    _descripcionBITA += ", Actividad : " & Me.txtActividad.Text.Trim
                    _descripcionBITA += ", Origen Recurso : " & Me.cmbOrigenRecursos.Text.Trim
                    ' The tax regime is logged by its key, while the resource origin on the line
                    ' above is logged by its display text.
                    _descripcionBITA += ", Regimen Fiscal : " & Me.cmbRegimenFiscal.SelectedValue
                    _descripcionBITA += ", Aplica CRP : " & IIf(Me.chkAplicaCRP.Checked = True, "SI", "NO")
                    _descripcionBITA += ", Prev. Fiscal : " & IIf(Me.chkPrevisionFiscal.Checked = True, "SI", "NO")
                    _descripcionBITA += ", Aplica UMA : " & IIf(Me.chkAplicaUma.Checked = True, "SI", "NO")
                    _descripcionBITA += ", Aplica Segmento : " & IIf(Me.chkSegmento.Checked = True, "SI", "NO")
                    _descripcionBITA += ", Aplica Empleados : " & IIf(Me.chkAplicaEmpleados.Checked = True, "SI", "NO")
                    _descripcionBITA += ", Aplica Dev. ISR : " & IIf(Me.chkAplicaDevISR.Checked = True, "SI", "NO")
                    _descripcionBITA += ", Aplica Cobro SUBS : " & IIf(Me.chkAplicaCobroSUBS.Checked = True, "SI", "NO")

                    _descripcionBITA += ", Comision Manifiesto : " & Me.txtComMan.Text.Trim

                    _descripcionBITA += ", Bloquea Baja : " & Me.cmbBloqBaja.Text.Trim

                    ' CreaBitacora catches its own errors, so a failed audit insert still lets the
                    ' confirmation below appear.
                    CreaBitacora()

                    MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' The logo button appears only after a successful save, so NC440011 is opened
                    ' for a company that already exists.
                    Me.btnLogo.Visible = True
                End With
            Catch ex As Exception
                MessageBox.Show("btnAceptar_Click : " & ex.Message)
            End Try
        End If
    End Sub
#End Region


    ''' <summary>
    ''' Reloads the whole catalog on every call. If the typed key already exists, it warns, clears
    ''' the box and puts focus back there.
    ''' </summary>
    Private Sub ValidaExiste()

        Dim EMPRESA As String = Me.txtCveEmpresa.Text.Trim

        ' GetCatEmpresas is called with an empty argument, and its result is filtered locally on
        ' column cve153.
        dtEMPRESAS2 = CLS_GENERAL.GetCatEmpresas("")

        ' Single quotes are doubled so the key stays a valid literal in the DataTable.Select
        ' filter. For example, O'K becomes cve153='O''K'.
        If dtEMPRESAS2.Select("cve153='" + Me.txtCveEmpresa.Text.Trim.Replace("'", "''") + "'").Length > 0 Then

            MessageBox.Show("Clave de empresa ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Me.txtCveEmpresa.Text = ""
            Me.txtCveEmpresa.Focus()

        End If
    End Sub


    ''' <summary>
    ''' Checks the required fields in the order key, description, RFC. It stops at the first empty
    ''' one, shows a message, focuses that field and returns False. Values that are only spaces
    ''' count as empty because of Trim.
    ''' </summary>
    Private Function ValidaCapturas() As Boolean
        ValidaCapturas = True

        If Me.txtCveEmpresa.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Clave", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtCveEmpresa.Focus()
            Exit Function
        End If
        If Me.txtDescripcion.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtDescripcion.Focus()
            Exit Function
        End If

        If Me.txtRfc.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : RFC", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtRfc.Focus()
            Exit Function
        End If

    End Function

#Region "Eventos Lost_foucus"
    ''' <summary>
    ''' Runs the duplicate check every time the key box loses focus, including on edits where the
    ''' key is unchanged.
    ''' </summary>
    Private Sub txtCveEmpresa_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCveEmpresa.LostFocus
        ValidaExiste()
    End Sub
#End Region

    ''' <summary>
    ''' Opens the second form modally for this company, with an empty branch and operation "E".
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogo.Click
        Dim forma As New NC440011

        forma.CveEmpresa = Me.txtCveEmpresa.Text.Trim
        forma.CveSucursal = ""
        forma.Operacion = "E"

        forma.ShowDialog()
        ' The form is shown with ShowDialog, and closing a modal form does not dispose it, so it
        ' is disposed here explicitly.
        forma.Dispose()
    End Sub

#Region "Bitacora"

    ''' <summary>
    ''' Writes one audit row from the text that btnAceptar_Click built. Its own catch keeps a
    ''' logging failure from reaching the caller.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim _Empresa As New CLS_PARAMETROS
            ' Mid keeps at most the first 2000 characters. A shorter text passes through
            ' unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            ' The date and the time are stored apart: the date without a time part, and the time
            ' as "HH:mm:ss" text.
            _Empresa.Bita_Fecha = Now.Date
            _Empresa.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            _Empresa.Bita_Usuario = gUSUARIO.Login.Trim
            ' The row records the running executable path plus this form's Name, so each entry
            ' shows which screen it came from.
            _Empresa.Bita_Ejecuta = System.Windows.Forms.Application.ExecutablePath & "   forma : " & Me.Name
            _Empresa.Bita_Descripcion = _descripcionBITA
            _Empresa.Bita_NombrePc = Environ("COMPUTERNAME")
            _Empresa.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try

    End Sub
#End Region

    Private Sub chkAplicarCC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAplicarCC.CheckedChanged
        HabilitaABC()
    End Sub

    ''' <summary>
    ''' The master check box drives all schedule controls and their three labels together. Every
    ''' control follows chkAplicarCC.Checked, so unchecking it disables them all at once.
    ''' </summary>
    Private Sub HabilitaABC()

        Me.dtpHoraInicio.Enabled = chkAplicarCC.Checked
        Me.dtpHoraFinal.Enabled = chkAplicarCC.Checked
        Me.chkAplicaDiaSig.Enabled = chkAplicarCC.Checked
        Me.chkAplicaFinSem.Enabled = chkAplicarCC.Checked
        Me.chkLunCC.Enabled = chkAplicarCC.Checked
        Me.chkMarCC.Enabled = chkAplicarCC.Checked
        Me.chkMieCC.Enabled = chkAplicarCC.Checked
        Me.chkJueCC.Enabled = chkAplicarCC.Checked
        Me.chkVieCC.Enabled = chkAplicarCC.Checked
        Me.chkSabCC.Enabled = chkAplicarCC.Checked
        Me.chkDomCC.Enabled = chkAplicarCC.Checked

        Me.Label41.Enabled = chkAplicarCC.Checked
        Me.Label42.Enabled = chkAplicarCC.Checked
        Me.Label43.Enabled = chkAplicarCC.Checked

    End Sub

    ''' <summary>
    ''' Enabling and ticking follow the auto-key box. Turning auto-key on ticks both options, and
    ''' turning it off unticks and disables them, so the save then stores "NO" for both.
    ''' </summary>
    Private Sub chkClaveAuto_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkClaveAuto.CheckedChanged

        Me.chkRellenar.Enabled = Me.chkClaveAuto.Checked
        Me.chkRespetarCve.Enabled = Me.chkClaveAuto.Checked

        Me.chkRellenar.Checked = Me.chkClaveAuto.Checked
        Me.chkRespetarCve.Checked = Me.chkClaveAuto.Checked
    End Sub

    ''' <summary>
    ''' Rejects a key by marking it Handled when SoloNumeros returns 0. For example, "a" (code 97)
    ''' returns 0 and is dropped, while "5" (code 53) is returned unchanged and typed.
    ''' </summary>
    Private Sub txtComMan_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtComMan.KeyPress
        Dim KAsc As Short = Asc(e.KeyChar)
        KAsc = SoloNumeros(KAsc, CType(sender, TextBox).Text)
        If KAsc = 0 Then
            e.Handled = True
            Exit Sub
        Else
            e.Handled = False
        End If
    End Sub

    ''' <summary>
    ''' Returns the key code unchanged for backspace (8), for digits 0 through 9 and for ".". Any
    ''' other key returns 0. The texto argument takes no part in the decision.
    ''' </summary>
    Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short
        If Keyascii = 8 Then   '(back space)
            SoloNumeros = Keyascii
        ElseIf InStr("1234567890" & ".", Chr(Keyascii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = Keyascii
        End If
    End Function

End Class
End Namespace
