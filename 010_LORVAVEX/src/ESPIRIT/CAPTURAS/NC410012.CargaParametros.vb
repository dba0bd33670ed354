' Loads the stored parameter record held in mPARAMETROS into the form's text boxes, combo boxes,
' check boxes and numeric controls, then builds an audit description and hands off to
' CreaBitacora. The description is read back from the controls, not from the record, so it shows
' what the form ended up displaying after each value was mapped; a stored value that matched no
' list item appears as empty text. The description also uses Operacion, CveEmpresa and the branch
' selected in cmbSucursales, so these must be set before LoadParametros runs. The cancel handler
' closes the form with a Cancel result.
Namespace ESPIRIT.CAPTURAS
Partial Public Class NC410012
    Inherits System.Windows.Forms.Form

#Region " Codigo generado por el Diseñador de Windows Forms "

    Private Sub LoadParametros()

        ' Inside this With block every member reference that starts with a dot is read from
        ' mPARAMETROS, including in the audit section further down.
        With Me.mPARAMETROS
            Me.txtClaveSindicalizado.Text = .SINDICALIZADOS.Trim
            Me.txtCuotaSindicalC.Text = .CuotaSindicalMonto
            Me.txtCuotaSindicalP.Text = .CuotaSindicalPorcentaje
            ' FindStringExact returns -1 when no item matches the trimmed stored text, and a
            ' SelectedIndex of -1 leaves the combo with nothing selected instead of raising an
            ' error.
            Me.cmbModoOperacion.SelectedIndex = Me.cmbModoOperacion.FindStringExact(.Modo_Operacion.Trim)
            Me.txtInscripcionSindical.Text = .InscripcionSindical
            Me.txtSeguroVidaSindicato.Text = .SeguroVidaSindicato
            Me.txtSeguroVidaConfianza.Text = .SeguroVidaConfianza
            ' The control suffixes are the reverse of the property suffixes (Cs shows
            ' ValesDespensaSc, Pc shows ValesDespensaCp); the audit lines further down keep the
            ' same pairing.
            Me.txtValesDespensaCs.Text = .ValesDespensaSc
            Me.txtValesDespensaPc.Text = .ValesDespensaCp
            Me.txtValesDespensaPs.Text = .ValesDespensaSp
            Me.txtValesDespensaCc.Text = .ValesDespensaCc
            Me.txtFondoAhorroPc.Text = .FondoAhorroCp
            Me.txtFondoAhorroPs.Text = .FondoAhorroSp
            Me.txtFondoAhorroCc.Text = .FondoAhorroCc
            Me.txtFondoAhorroCs.Text = .FondoAhorroSc
            Me.txtPremioAsistenciaPs.Text = .PremioAsistenciaSp
            Me.txtPremioAsistenciaCs.Text = .PremioAsistenciaSc
            Me.txtPremioAsistenciaPc.Text = .PremioAsistenciaCp
            Me.txtPremioAsistenciaCc.Text = .PremioAsistenciaCc
            Me.txtPremioPuntualidadPs.Text = .PremioPuntualidadSp
            Me.txtPremioPuntualidadCs.Text = .PremioPuntualidadSc
            Me.txtPremioPuntualidadPc.Text = .PremioPuntualidadCp
            Me.txtPremioPuntualidadCc.Text = .PremioPuntualidadCc
            Me.txtFactorSubcidio.Text = .FactorSubcidio
            Me.txtPrimaDominical.Text = .PrimaDominical
            ' A True flag selects index 1 and False selects index 0, so the list order is expected
            ' to be NO then SI; the audit line for this combo reads index 0 back as "NO".
            Me.cmbPrimaDomAuto.SelectedIndex = IIf(.PrimaDominicalAutomatica, 1, 0)
            Me.txtCuartosExtras.Text = .CuartosExtras
            Me.cmbDestoComedor.SelectedIndex = IIf(.DescuentoComedor, 1, 0)
            Me.txtAlimentos.Text = .Alimentos
            Me.txtPolizaInfonavit.Text = .PolizaSeguroInfonavit
            Me.txtNoPagaFondoDepto.Text = .NoPagaFondoDepto
            Me.txtNoPagaFondoPuesto.Text = .NoPagaFondoPuesto
            Me.txtConceptos2PSN.Text = .Conceptos2pSn
            Me.txt2pSn.Text = ._2PorcientoSobreNomina
            Me.txtConceptoPrevisionSocial.Text = .ConceptosPrevisionSocial
            Me.cmbPagoConfianza.SelectedIndex = IIf(.PagoConfianza, 1, 0)
            Me.cmbPagoSindicalizado.SelectedIndex = IIf(.PagoSindical, 1, 0)
            ' Only "A" selects index 0; any other stored code selects index 1, which the audit
            ' section records as "C", so an unexpected code is logged as C.
            Me.cmbAusentismos.SelectedIndex = IIf(.TipoCorteAusentismo = "A", 0, 1)
            Me.cmbVacaciones.SelectedIndex = IIf(.TipoCorteVacaciones = "A", 0, 1)
            Me.cmbIncapacidades.SelectedIndex = IIf(.TipoCorteIncapacidades = "A", 0, 1)
            Me.txtNoPagaPrimaDominicalDepto.Text = .NoPagaPrimaDominicalDepto
            Me.txtNoPagaPrimaDominicalPuesto.Text = .NoPagaPrimaDominicalPuesto
            Me.txtNoPagaPrimaDominicalTipoTrabajador.Text = .NoPagaPrimaDominicalTT
            Me.txtConceptosIETU.Text = .ConceptosIETU
            Me.txtFormulario.Text = .ClaveFormulario
            Me.txtTipoCambio.Text = .TipoCambio
            ' There is no Case Else, so a code other than P, A or C leaves whatever selection the
            ' combo already had.
            Select Case .TipoPrimaVacacional
                Case "P"
                    Me.cmbTipoPrimaVacacional.SelectedIndex = 0
                Case "A"
                    Me.cmbTipoPrimaVacacional.SelectedIndex = 1
                Case "C"
                    Me.cmbTipoPrimaVacacional.SelectedIndex = 2
            End Select
            ' The same applies here: a code other than PA, IM or FM leaves the current selection
            ' unchanged.
            Select Case .Frecuencia_PrimaVac
                Case "PA"
                    Me.cmbFPPrima.SelectedIndex = 0
                Case "IM"
                    Me.cmbFPPrima.SelectedIndex = 1
                Case "FM"
                    Me.cmbFPPrima.SelectedIndex = 2
            End Select
            Me.txtValorIETU.Text = .ValorIETU
            Me.txtDiasProyecta.Text = .DiasProyecta.ToString
            Me.txtDiasAplicar.Text = .DiasAplica.ToString
            Me.txtTipoTrabajador.Text = .TipoTrabajador
            ' The index order is the reverse of the boolean combos: "SI" selects index 0 and
            ' anything else selects index 1.
            Me.cmbPagoVigencia.SelectedIndex = IIf(.PagoVigencia = "SI", 0, 1)
            ' SelectedValue is matched against the bound list's value member, so this combo must
            ' already have its data source assigned when this runs.
            Me.cmbISPTproy.SelectedValue = .ISPTProyectaPeriodo
            ' The stored integer is used directly as a list position, so it has to fall within the
            ' combo's item count or the assignment throws ArgumentOutOfRangeException.
            Me.cmbComplementoPTU.SelectedIndex = .PagoComplementoPTU
            Me.txtComplementoImporte.Text = .ImporteComplementoPTU.ToString
            Me.txtPremioPunt.Text = .Trab_p_punt.Trim
            Me.txtPremioAsis.Text = .Trab_p_asis.Trim
            Me.cmbAplicaSocio.SelectedIndex = Me.cmbAplicaSocio.FindStringExact(.SocioActivo.Trim.ToUpper)
            Me.txtPorceSocio.Text = .SocioPorcentaje.ToString
            Me.cmbAplicaVacC.SelectedIndex = Me.cmbAplicaVacC.FindStringExact(.Aplica_Vaca_C.Trim.ToUpper)
            Me.cmbAplicaVacS.SelectedIndex = Me.cmbAplicaVacS.FindStringExact(.Aplica_Vaca_S.Trim.ToUpper)
            Me.cmbValesFPago.SelectedIndex = .ValesFormaPago
            ' Only the exact text "SI" checks the box; "si", "S" or an empty value leave it
            ' unchecked.
            Me.chkAplicaIntegridad.Checked = IIf(.Aplica_Integridad = "SI", True, False)
            Me.cmbSubIncap.SelectedIndex = .Subsidio_Incap
            Me.chkAplicaConSN.Checked = IIf(.Aplica_Consn = "SI", True, False)
            Me.txtSalMin.Text = .SalMin
            Me.cmbPersonal.SelectedIndex = Me.cmbPersonal.FindStringExact(.Personal.Trim)
            Me.txtAumento.Text = .AumentoSueldo.ToString
            ' NumericUpDown.Value throws ArgumentOutOfRangeException if the stored number is
            ' outside the control's Minimum to Maximum range; the same holds for ndStaffing below.
            Me.ndDias.Value = .DiasPago
            Me.chkStaffing.Checked = IIf(.AplicaStaffing = "SI", True, False)
            Me.ndStaffing.Value = .ValorStaffing
            ' The trimmed code must equal an entry in the bound value member to be selected.
            Me.cmbNomina.SelectedValue = .TipoNomina.Trim
            Me.chkAplicaUMA.Checked = IIf(.AplicaUMA = "SI", True, False)
            Me.txtAumentoUMA.Text = .AumentoUMA.ToString
            Me.cmbTipoContrato.SelectedIndex = (Me.cmbTipoContrato.FindStringExact(.TipoContrato.Trim))
            Me.cmbFiniBaja.SelectedIndex = Me.cmbFiniBaja.FindStringExact(.FiniBaja.Trim.ToUpper)

            ' Every operation code other than "A" is described as EDITAR.
            Me._descripcionBITA = "PARAMETROS, Operacion: " & IIf(Me.Operacion.Trim = "A", "ALTA", "EDITAR")

            Me._descripcionBITA &= ", Empresa: " & Me.CveEmpresa.Trim()
            ' SelectedValue is an Object and Trim is resolved late, so a branch must be selected;
            ' if it is Nothing, the call fails with NullReferenceException.
            Me._descripcionBITA &= ", Sucursal: " & Me.cmbSucursales.SelectedValue.Trim()
            Me._descripcionBITA &= ", Aplica Integridad: " & IIf(chkAplicaIntegridad.Checked, "SI", "NO")
            Me._descripcionBITA &= ", Sindicalizados: " & Me.txtClaveSindicalizado.Text.Trim
            Me._descripcionBITA &= ", CuotaSindicalMonto: " & Me.txtCuotaSindicalC.Text.Trim
            Me._descripcionBITA &= ", CuotaSindicalPorcentaje: " & Me.txtCuotaSindicalP.Text.Trim
            Me._descripcionBITA &= ", InscripcionSindical: " & Me.txtInscripcionSindical.Text.Trim
            Me._descripcionBITA &= ", SeguroVidaSindicato: " & Me.txtSeguroVidaSindicato.Text.Trim
            ' Each label uses the record property name while the value comes from the control that
            ' was filled from it, following the swapped suffixes above.
            Me._descripcionBITA &= ", ValesDespensaSc: " & Me.txtValesDespensaCs.Text.Trim
            Me._descripcionBITA &= ", ValesDespensaCp: " & Me.txtValesDespensaPc.Text.Trim
            Me._descripcionBITA &= ", ValesDespensaSp: " & Me.txtValesDespensaPs.Text.Trim
            Me._descripcionBITA &= ", ValesDespensaCc: " & Me.txtValesDespensaCc.Text.Trim
            Me._descripcionBITA &= ", FondoAhorroCp: " & Me.txtFondoAhorroPc.Text.Trim
            Me._descripcionBITA &= ", FondoAhorroSp: " & Me.txtFondoAhorroPs.Text.Trim
            Me._descripcionBITA &= ", FondoAhorroCc: " & Me.txtFondoAhorroCc.Text.Trim
            Me._descripcionBITA &= ", FondoAhorroSc: " & Me.txtFondoAhorroCs.Text.Trim
            Me._descripcionBITA &= ", PremioAsistenciaSp: " & Me.txtPremioAsistenciaPs.Text.Trim
            Me._descripcionBITA &= ", PremioAsistenciaSc: " & Me.txtPremioAsistenciaCs.Text.Trim
            Me._descripcionBITA &= ", PremioAsistenciaCp: " & Me.txtPremioAsistenciaPc.Text.Trim
            Me._descripcionBITA &= ", PremioAsistenciaCc: " & Me.txtPremioAsistenciaCc.Text.Trim
            Me._descripcionBITA &= ", PremioPuntualidadSp: " & Me.txtPremioPuntualidadPs.Text.Trim
            Me._descripcionBITA &= ", PremioPuntualidadSc: " & Me.txtPremioPuntualidadCs.Text.Trim
            Me._descripcionBITA &= ", PremioPuntualidadCp: " & Me.txtPremioPuntualidadPc.Text.Trim
            Me._descripcionBITA &= ", PremioPuntualidadCc: " & Me.txtPremioPuntualidadCc.Text.Trim
            Me._descripcionBITA &= ", FactorSubcidio: " & Me.txtFactorSubcidio.Text.Trim
            Me._descripcionBITA &= ", PrimaDominical: " & Me.txtPrimaDominical.Text.Trim
            ' This reverses the mapping used when loading: index 0 is logged as NO, and any other
            ' index, including -1, is logged as SI.
            Me._descripcionBITA &= ", PrimaDominicalAutomatica: " & IIf(Me.cmbPrimaDomAuto.SelectedIndex = 0, "NO", "SI")
            Me._descripcionBITA &= ", CuartosExtras: " & Me.txtCuartosExtras.Text.Trim
            Me._descripcionBITA &= ", DescuentoComedor: " & IIf(Me.cmbDestoComedor.SelectedIndex = 0, "NO", "SI")
            Me._descripcionBITA &= ", Alimentos: " & Me.txtAlimentos.Text.Trim
            Me._descripcionBITA &= ", PolizaSeguroInfonavit: " & Me.txtPolizaInfonavit.Text.Trim
            Me._descripcionBITA &= ", NoPagaFondoDepto: " & Me.txtNoPagaFondoDepto.Text.Trim
            Me._descripcionBITA &= ", NoPagaFondoPuesto: " & Me.txtNoPagaFondoPuesto.Text.Trim
            Me._descripcionBITA &= ", Conceptos2pSn: " & Me.txtConceptos2PSN.Text.Trim
            Me._descripcionBITA &= ", _2PorcientoSobreNomina: " & Me.txt2pSn.Text.Trim
            Me._descripcionBITA &= ", ConceptosPrevisionSocial: " & Me.txtConceptoPrevisionSocial.Text.Trim
            Me._descripcionBITA &= ", PagoConfianza: " & IIf(Me.cmbPagoConfianza.SelectedIndex = 0, "NO", "SI")
            ' Index 0 is logged as A and every other index as C, mirroring the load mapping.
            Me._descripcionBITA &= ", TipoCorteAusentismo: " & IIf(Me.cmbAusentismos.SelectedIndex = 0, "A", "C")
            Me._descripcionBITA &= ", TipoCorteVacaciones: " & IIf(Me.cmbVacaciones.SelectedIndex = 0, "A", "C")
            Me._descripcionBITA &= ", TipoCorteIncapacidades: " & IIf(Me.cmbIncapacidades.SelectedIndex = 0, "A", "C")
            Me._descripcionBITA &= ", NoPagaPrimaDominicalDepto: " & Me.txtNoPagaPrimaDominicalDepto.Text.Trim
            Me._descripcionBITA &= ", NoPagaPrimaDominicalPuesto: " & Me.txtNoPagaPrimaDominicalPuesto.Text.Trim
            Me._descripcionBITA &= ", NoPagaPrimaDominicalTT: " & Me.txtNoPagaPrimaDominicalTipoTrabajador.Text.Trim
            Me._descripcionBITA &= ", ConceptosIETU: " & Me.txtConceptosIETU.Text.Trim
            Me._descripcionBITA &= ", ClaveFormulario: " & Me.txtFormulario.Text.Trim
            Me._descripcionBITA &= ", TipoCambio: " & Me.txtTipoCambio.Text.Trim

            ' An index of -1 or any other value outside 0 to 2 matches no Case, so no
            ' TipoPrimaVacacional entry is added.
            Select Case Me.cmbTipoPrimaVacacional.SelectedIndex
                Case 0
                    Me._descripcionBITA &= ", TipoPrimaVacacional: P"
                Case 1
                    Me._descripcionBITA &= ", TipoPrimaVacacional: A"
                Case 2
                    Me._descripcionBITA &= ", TipoPrimaVacacional: C"
            End Select

            Me._descripcionBITA &= ", ValorIETU: " & Me.txtValorIETU.Text.Trim
            Me._descripcionBITA &= ", DiasProyecta: " & Me.txtDiasProyecta.Text.Trim
            Me._descripcionBITA &= ", DiasAplica: " & Me.txtDiasAplicar.Text.Trim
            Me._descripcionBITA &= ", TipoTrabajador: " & Me.txtTipoTrabajador.Text.Trim
            ' The combo's visible text is logged here instead of a stored code, so the entry shows
            ' whatever wording the list item uses.
            Me._descripcionBITA &= ", PagoVigencia: " & Me.cmbPagoVigencia.Text.Trim
            ' SelectedValue is concatenated as an Object; a Nothing value adds an empty string
            ' after the label.
            Me._descripcionBITA &= ", ISPTProyectaPeriodo: " & Me.cmbISPTproy.SelectedValue
            ' The raw list position is logged as a number, matching the integer stored in
            ' PagoComplementoPTU.
            Me._descripcionBITA &= ", PagoComplementoPTU: " & Me.cmbComplementoPTU.SelectedIndex
            Me._descripcionBITA &= ", ImporteComplementoPTU: " & Me.txtComplementoImporte.Text.Trim
            Me._descripcionBITA &= ", Trab_p_punt: " & Me.txtPremioPunt.Text.Trim
            Me._descripcionBITA &= ", Trab_p_asis: " & Me.txtPremioAsis.Text.Trim
            ' These combo entries log the matched item text, which is empty when FindStringExact
            ' found no match during loading.
            Me._descripcionBITA &= ", Aplica Socio: " & Me.cmbAplicaSocio.Text.Trim
            Me._descripcionBITA &= ", Porcentaje Socio: " & Me.txtPorceSocio.Text.Trim
            Me._descripcionBITA &= ", Aplicar Vacaciones C : " & Me.cmbAplicaVacC.Text.Trim
            Me._descripcionBITA &= ", Aplicar Vacaciones S : " & Me.cmbAplicaVacS.Text.Trim
            Me._descripcionBITA &= ", Vales Forma Pago : " & Me.cmbValesFPago.Text.Trim
            Me._descripcionBITA &= ", Aplica ConSN: " & IIf(Me.chkAplicaConSN.Checked, "SI", "NO")
            Me._descripcionBITA &= ", Finiquito Baja : " & Me.cmbFiniBaja.Text.Trim

            ' Runs only after the description is complete; because LoadParametros always reaches
            ' this line, every load of the parameters produces a call with the full description.
            Me.CreaBitacora()

        End With

    End Sub

#End Region

    ''' <summary>
    ''' Setting DialogResult before Close makes a ShowDialog caller receive Cancel; Dispose is
    ''' called directly only when the form was not shown modally, so a modal form is left for its
    ''' caller to release.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        If Not Me.Modal Then Me.Dispose(True)
    End Sub

End Class
End Namespace
