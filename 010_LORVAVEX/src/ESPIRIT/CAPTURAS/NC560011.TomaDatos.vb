' Fills the company capture form from one row of the company catalog and then writes an audit-log
' entry describing the loaded values. TomaDatos reads the table into dtEMPRESAS, picks the row
' whose cve153 matches _cveempresa, and copies each column into its text box, combo box, check
' box, date picker or numeric control. It then builds _descripcionBITA by reading those same
' controls back, not the row. CreaBitacora runs only after the text is complete. The controls must
' already exist, and the combo boxes must already hold their items, before this runs.
Imports System.Data
Imports System.Data.OleDb
Namespace ESPIRIT.CAPTURAS
Partial Public Class NC560011
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads the selected company into the form, then logs it. The key field is locked so the
    ''' loaded record's key cannot be changed from this screen.
    ''' </summary>
    Private Sub TomaDatos()

        'Seleccionar solo si la operacion es EDITAR

        txtCveEmpresa.Enabled = False
        ' The key is upper-cased and trimmed both here and in the Select filter, so a key typed in
        ' any case or with spaces still matches.
        dtEMPRESAS = CLS_GENERAL.GetCatEmpresas(_cveempresa.ToUpper.Trim)
        ' Select returns every matching row and only the first, index 0, is used. At least one row
        ' must match, because indexing an empty result throws before any control is filled.
        With dtEMPRESAS.Select("cve153 = '" & _cveempresa.ToUpper.Trim & "'")(0)
            ' Text columns follow one pattern. DBNull becomes an empty string, and any other value
            ' is trimmed, so a padded value such as "ABC   " shows as "ABC".
            txtCveEmpresa.Text = If(Not IsDBNull(.Item("cve153")), Trim(.Item("cve153")), "")
            txtDescripcion.Text = If(Not IsDBNull(.Item("txt204")), Trim(.Item("txt204")), "")
            txtRfc.Text = If(Not IsDBNull(.Item("txt205")), Trim(.Item("txt205")), "")
            txtCalle.Text = If(Not IsDBNull(.Item("txt206")), Trim(.Item("txt206")), "")
            txtColonia.Text = If(Not IsDBNull(.Item("txt207")), Trim(.Item("txt207")), "")
            txtPoblacion.Text = If(Not IsDBNull(.Item("txt208")), Trim(.Item("txt208")), "")
            txtMunicipio.Text = If(Not IsDBNull(.Item("txt209")), Trim(.Item("txt209")), "")
            txtEstado.Text = If(Not IsDBNull(.Item("txt210")), Trim(.Item("txt210")), "")
            txtCp.Text = If(Not IsDBNull(.Item("txt211")), Trim(.Item("txt211")), "")
            txtTelefono1.Text = If(Not IsDBNull(.Item("txt212")), Trim(.Item("txt212")), "")
            txtTelefono2.Text = If(Not IsDBNull(.Item("txt213")), Trim(.Item("txt213")), "")
            txtTelefono3.Text = If(Not IsDBNull(.Item("txt214")), Trim(.Item("txt214")), "")
            txtRepresentante.Text = If(Not IsDBNull(.Item("REPRESENTANTE")), Trim(.Item("REPRESENTANTE")), "")
            txtOcupacion.Text = If(Not IsDBNull(.Item("OCUPACION")), Trim(.Item("OCUPACION")), "")
            txtRegFonacot.Text = If(Not IsDBNull(.Item("txt215")), Trim(.Item("txt215")), "")
            txtRegInfonavit.Text = If(Not IsDBNull(.Item("txt216")), Trim(.Item("txt216")), "")
            txtRegSiem.Text = If(Not IsDBNull(.Item("txt217")), Trim(.Item("txt217")), "")
            txtRegEstatal.Text = If(Not IsDBNull(.Item("txt218")), Trim(.Item("txt218")), "")
            ' For combo boxes, a null column sets SelectedValue to 0. If that value is not among
            ' the list's values, nothing ends up selected.
            cmbPerfiles.SelectedValue = If(Not IsDBNull(.Item("clave_perfil")), Trim(.Item("clave_perfil")), 0)
            cmbBanco.SelectedValue = If(Not IsDBNull(.Item("banco")), Trim(.Item("banco")), 0)
            cmbGrupos.SelectedValue = If(Not IsDBNull(.Item("clave_grupo")), Trim(.Item("clave_grupo")), 0)
            txtClaveBanco.Text = If(Not IsDBNull(.Item("clave_banco")), Trim(.Item("clave_banco")), "")
            txtClaveSucursal.Text = If(Not IsDBNull(.Item("clave_sucursal")), Trim(.Item("clave_sucursal")), "")
            txtOficinaGestora.Text = If(Not IsDBNull(.Item("clave_gestora")), Trim(.Item("clave_gestora")), "")
            txtProdVales.Text = If(Not IsDBNull(.Item("clave_prod_vales")), Trim(.Item("clave_prod_vales")), "")
            txtSucursalKit.Text = If(Not IsDBNull(.Item("sucursal_kit")), Trim(.Item("sucursal_kit")), "")
            txtNumContrato.Text = If(Not IsDBNull(.Item("numero_contrato")), Trim(.Item("numero_contrato")), "")
            txtNumCliente.Text = If(Not IsDBNull(.Item("numero_cliente")), Trim(.Item("numero_cliente")), "")
            txtCuentaCargo.Text = If(Not IsDBNull(.Item("cuenta_cargo")), Trim(.Item("cuenta_cargo")), "")
            txtProdNomina.Text = If(Not IsDBNull(.Item("clave_prod_nomina")), Trim(.Item("clave_prod_nomina")), "")
            ' The value is trimmed before it is compared with "SI", so "SI  " still checks the
            ' box. Any other text leaves it unchecked.
            chkPreferencia.Checked = IIf(Trim(.Item("preferencia")) = "SI", True, False)
            txtCtaConcentradora.Text = If(Not IsDBNull(.Item("CUENTA_CONCENTRADORA")), Trim(.Item("CUENTA_CONCENTRADORA")), "")
            txtCtaIva.Text = If(Not IsDBNull(.Item("CUENTA_IVA")), Trim(.Item("CUENTA_IVA")), "")
            ' A null IVA shows as "0" rather than blank, so the field always shows a number.
            txtiva.Text = If(Not IsDBNull(.Item("IVA")), Trim(.Item("IVA")), "0")
            cmbBancoFA.SelectedValue = If(Not IsDBNull(.Item("banco_fa")), Trim(.Item("banco_fa")), 0)
            txtContratoFA.Text = If(Not IsDBNull(.Item("contrato_fa")), Trim(.Item("contrato_fa")), "")
            txtsubcontratoFA.Text = If(Not IsDBNull(.Item("subcontrato_fa")), Trim(.Item("subcontrato_fa")), "")
            txtNombreCorto.Text = If(Not IsDBNull(.Item("NOMBRE_CORTO")), Trim(.Item("NOMBRE_CORTO")), "")
            txtPrefijo.Text = If(Not IsDBNull(.Item("PREFIJO")), Trim(.Item("PREFIJO")), "")
            ' FindStringExact returns -1 when no item's text equals the stored value, and
            ' SelectedIndex -1 clears the selection instead of failing.
            cmbReplica.SelectedIndex = cmbReplica.FindStringExact(.Item("REPLICA_CAT"))
            ' Null origin and regime columns fall back to the codes "IP" and "000", not to an
            ' empty or zero value.
            cmbOrigenRecursos.SelectedValue = If(Not IsDBNull(.Item("ORIGEN_RECURSO")), Trim(.Item("ORIGEN_RECURSO")), "IP")
            cmbRegimenFiscal.SelectedValue = If(Not IsDBNull(.Item("REGIMEN_SAT")), Trim(.Item("REGIMEN_SAT")), "000")
            ' These flags arrive as trimmed text and are turned into Boolean by Visual Basic's
            ' implicit conversion. "0" unchecks the box, while any other number, such as "1",
            ' checks it. A null column gives 0, which is false.
            chkAplicarCC.Checked = If(Not IsDBNull(.Item("CC_APLICA")), Trim(.Item("CC_APLICA")), 0)
            chkAplicaDiaSig.Checked = If(Not IsDBNull(.Item("CC_APLICADIASIG")), Trim(.Item("CC_APLICADIASIG")), 0)
            chkAplicaFinSem.Checked = If(Not IsDBNull(.Item("CC_APLICAFINSEM")), Trim(.Item("CC_APLICAFINSEM")), 0)
            chkLunCC.Checked = If(Not IsDBNull(.Item("CC_LUN")), Trim(.Item("CC_LUN")), 0)
            chkMarCC.Checked = If(Not IsDBNull(.Item("CC_MAR")), Trim(.Item("CC_MAR")), 0)
            chkMieCC.Checked = If(Not IsDBNull(.Item("CC_MIE")), Trim(.Item("CC_MIE")), 0)
            chkJueCC.Checked = If(Not IsDBNull(.Item("CC_JUE")), Trim(.Item("CC_JUE")), 0)
            chkVieCC.Checked = If(Not IsDBNull(.Item("CC_VIE")), Trim(.Item("CC_VIE")), 0)
            chkSabCC.Checked = If(Not IsDBNull(.Item("CC_SAB")), Trim(.Item("CC_SAB")), 0)
            chkDomCC.Checked = If(Not IsDBNull(.Item("CC_DOM")), Trim(.Item("CC_DOM")), 0)
            ' The stored schedule text is converted to a Date for the picker. A null column uses
            ' the current date and time. Only the time part reaches the log, through
            ' ToShortTimeString.
            dtpHoraInicio.Value = If(Not IsDBNull(.Item("CC_HORAINI")), Trim(.Item("CC_HORAINI")), Now)
            dtpHoraFinal.Value = If(Not IsDBNull(.Item("CC_HORAFIN")), Trim(.Item("CC_HORAFIN")), Now)
            chkClaveAuto.Checked = If(Not IsDBNull(.Item("CLAVE_AUTOMATICA")), Trim(.Item("CLAVE_AUTOMATICA")), 0)
            txtActividad.Text = If(Not IsDBNull(.Item("ACTIVIDAD")), Trim(.Item("ACTIVIDAD")), "")
            ' Unlike preference, these columns are compared with "SI" without trimming. Only an
            ' exact "SI" checks the box, and any other value unchecks it.
            chkAplicaCRP.Checked = IIf(.Item("APLICA_CRP") = "SI", True, False)
            chkPrevisionFiscal.Checked = IIf(.Item("PS_FISCAL") = "SI", True, False)
            chkAplicaUma.Checked = IIf(.Item("APLICA_UMA") = "SI", True, False)
            chkSegmento.Checked = IIf(.Item("APLICA_SEGMENTO") = "SI", True, False)
            chkAplicaEmpleados.Checked = IIf(.Item("APLICA_EMPLEADOS") = "SI", True, False)
            chkAplicaDevISR.Checked = IIf(.Item("APLICA_DEV_ISR") = "SI", True, False)
            chkAplicaCobroSUBS.Checked = IIf(.Item("APLICA_COBRO_SUBS") = "SI", True, False)
            chkRespetarCve.Checked = IIf(.Item("RESPETA_CVETRAB") = "SI", True, False)
            chkRellenar.Checked = IIf(.Item("CEROS_CVETRAB") = "SI", True, False)
            ' A null digit count defaults to 6. The loaded value must lie within NumDigitos'
            ' Minimum and Maximum, because NumericUpDown throws when set outside that range.
            NumDigitos.Value = If(Not IsDBNull(.Item("DIGITOS_CVETRAB")), Trim(.Item("DIGITOS_CVETRAB")), 6)
            ' The block option is matched by exact item text, like REPLICA_CAT. An unknown value
            ' leaves no item selected.
            cmbBloqBaja.SelectedIndex = cmbBloqBaja.FindStringExact(.Item("BLQBAJA"))

            ' A null COMMAN shows as "0", like IVA.
            txtComMan.Text = If(Not IsDBNull(.Item("COMMAN")), Trim(.Item("COMMAN")), "0")


            ' This runs after chkClaveAuto has been loaded. The two trabajador-key options can be
            ' edited only when automatic keys are on for the loaded company.
            chkRellenar.Enabled = chkClaveAuto.Checked
            chkRespetarCve.Enabled = chkClaveAuto.Checked
        End With

        ' The log text starts with the operation. "A" is written as ALTA, and any other code,
        ' after trimming, is written as EDITAR.
        _descripcionBITA = "CATALOGO EMPRESAS, Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
        _descripcionBITA += ", " & "Empresa: " & CveEmpresa.Trim
        _descripcionBITA += ", " & "Descripcion: " & txtDescripcion.Text.Trim & ", " & "RFC : " & txtRfc.Text.Trim
        ' From here on, every value comes from the controls and not from the row. The log
        ' therefore shows what the form displays after defaults, for example Digitos: 6 for a null
        ' column.
        _descripcionBITA += ", " & "Digitos: " & NumDigitos.Value.ToString
        _descripcionBITA += ", " & "Respetar Asignada: " & IIf(chkRespetarCve.Checked, "SI", "NO")
        _descripcionBITA += ", " & "Ceros Izquierda: " & IIf(chkRellenar.Checked, "SI", "NO")

        _descripcionBITA += ", " & "Representante : " & txtRepresentante.Text.Trim & ", " & "Ocupacion : " & txtOcupacion.Text.Trim
        ' Each combo entry is logged as its value and its shown text joined by a hyphen. For
        ' example, a value of 01 displayed as CENTRAL gives "01-CENTRAL".
        _descripcionBITA += ", " & "Perfil : " & cmbPerfiles.SelectedValue.Trim & "-" & cmbPerfiles.Text.Trim
        _descripcionBITA += ", " & "Banco : " & cmbBanco.SelectedValue.Trim & "-" & cmbBanco.Text.Trim
        _descripcionBITA += ", " & "Grupo Empresa : " & cmbGrupos.SelectedValue.Trim & "-" & cmbGrupos.Text.Trim
        ' Some loaded fields, such as the address, phones, registrations, automatic key, block
        ' option and COMMAN, are not written to the log.
        _descripcionBITA += ", " & "Clave Banco : " & txtClaveBanco.Text.Trim & ", " & "Clave Sucursal : " & txtClaveSucursal.Text.Trim
        _descripcionBITA += ", " & "Oficina Gestora : " & txtOficinaGestora.Text.Trim & ", " & "Prod. Vales : " & txtProdVales.Text.Trim
        _descripcionBITA += ", " & "Sucursal Kit : " & txtSucursalKit.Text.Trim & ", " & "Num. Contrato : " & txtNumContrato.Text.Trim
        _descripcionBITA += ", " & "Num. Cliente : " & txtNumCliente.Text.Trim & ", " & "Cuenta Cargo : " & txtCuentaCargo.Text.Trim
        _descripcionBITA += ", " & "Prod. Nomina : " & txtProdNomina.Text.Trim & ", " & "Preferencia : " & IIf(chkPreferencia.Checked, "SI", "NO")
        _descripcionBITA += ", " & "CtaConcentradora: " & txtCtaConcentradora.Text.Trim
        ' Check boxes are logged as SI or NO, the same words used for several stored columns.
        _descripcionBITA += ", " & "CtaIva: " & txtCtaIva.Text.Trim & ",   " & "Iva: " & txtiva.Text.Trim
        _descripcionBITA += ", " & "Banco FA : " & cmbBancoFA.SelectedValue.Trim & "-" & cmbBancoFA.Text.Trim
        _descripcionBITA += ", " & "Contrato FA : " & txtContratoFA.Text.Trim
        _descripcionBITA += ", " & "Sub-Contrato FA : " & txtsubcontratoFA.Text.Trim
        _descripcionBITA += ", " & "Nombre Corto : " & txtNombreCorto.Text.Trim
        _descripcionBITA += ", " & "Prefijo : " & txtPrefijo.Text.Trim
        _descripcionBITA += ", " & "Aplicar Horario : " & IIf(chkAplicarCC.Checked, "SI", "NO")
        _descripcionBITA += ", " & "Dia Sig. : " & IIf(chkAplicaDiaSig.Checked, "SI", "NO")
        _descripcionBITA += ", " & "Fin Sem. : " & IIf(chkAplicaFinSem.Checked, "SI", "NO")
        _descripcionBITA += ", " & "Lun : " & IIf(chkLunCC.Checked, "SI", "NO")
        _descripcionBITA += ", " & "Mar : " & IIf(chkMarCC.Checked, "SI", "NO")
        _descripcionBITA += ", " & "Mie : " & IIf(chkMieCC.Checked, "SI", "NO")
        _descripcionBITA += ", " & "Jue : " & IIf(chkJueCC.Checked, "SI", "NO")
        _descripcionBITA += ", " & "Vie : " & IIf(chkVieCC.Checked, "SI", "NO")
        _descripcionBITA += ", " & "Sab : " & IIf(chkSabCC.Checked, "SI", "NO")
        _descripcionBITA += ", " & "Dom : " & IIf(chkDomCC.Checked, "SI", "NO")
        ' Only the times of the two pickers are logged. The date part that Now or the stored value
        ' carries is dropped.
        _descripcionBITA += ", " & "Hr. Ini : " & dtpHoraInicio.Value.ToShortTimeString()
        _descripcionBITA += ", " & "Hr. Fin : " & dtpHoraFinal.Value.ToShortTimeString()
        _descripcionBITA += ", " & "Actividad : " & txtActividad.Text.Trim
        ' The origin is logged by its shown text, while the fiscal regime is logged by its
        ' selected value code.
        _descripcionBITA += ", " & "Origen Recurso : " & cmbOrigenRecursos.Text.Trim
        _descripcionBITA += ", " & "Regimen Fiscal : " & cmbRegimenFiscal.SelectedValue
        _descripcionBITA += ", " & "Aplica CRP : " & IIf(chkAplicaCRP.Checked, "SI", "NO")
        _descripcionBITA += ", " & "Prev. Fiscal : " & IIf(chkPrevisionFiscal.Checked, "SI", "NO")
        _descripcionBITA += ", " & "Aplica UMA : " & IIf(chkAplicaUma.Checked, "SI", "NO")
        _descripcionBITA += ", " & "Aplica Segmento : " & IIf(chkSegmento.Checked, "SI", "NO")
        _descripcionBITA += ", " & "Aplica Empleados : " & IIf(chkAplicaEmpleados.Checked, "SI", "NO")
        _descripcionBITA += ", " & "Aplica Dev ISR : " & IIf(chkAplicaDevISR.Checked, "SI", "NO")
        _descripcionBITA += ", " & "Aplica Cobro SUBS : " & IIf(chkAplicaCobroSUBS.Checked, "SI", "NO")
        ' CreaBitacora is called last, once _descripcionBITA holds every field appended above.
        CreaBitacora()
    End Sub
End Class
End Namespace
