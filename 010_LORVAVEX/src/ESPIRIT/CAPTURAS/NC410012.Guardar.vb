' Edits and saves payroll parameters for a company and branch. Load creates the shared mPARAMETROS
' object, sets fixed default selections on the combo boxes, check boxes and text fields, loads
' catalogs, hides one tab and opens the first. The save handler copies every control value into
' mPARAMETROS, builds an audit description from the same controls, calls CreaBitacora, then runs
' one of two insert methods depending on cmbParametro. Save relies on Load having created
' mPARAMETROS first. Numeric text goes through Val, so text that is not numeric becomes 0 and
' raises no error.
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Drawing.Printing
Imports CrystalDecisions.Windows.Forms

Imports System.Data.SqlClient
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Math
Imports DevExpress.Utils
Namespace ESPIRIT.CAPTURAS
Partial Public Class NC410012
    Inherits System.Windows.Forms.Form
#Region "PARAMETROS"
    ''' <summary>
    ''' Every step runs inside one Try. An exception shows a message prefixed with the handler name
    ''' and skips the remaining defaults, the catalog load and the tab setup.
    ''' </summary>
    Private Sub NC410012_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' One instance is made per form load. btnGrabar_Click overwrites its properties on
            ' each save, so repeated saves reuse the same object.
            mPARAMETROS = New CLS_PARAMETROS
            cmbPrimaDomAuto.SelectedIndex = 0
            cmbDestoComedor.SelectedIndex = 0
            cmbAusentismos.SelectedIndex = 0
            cmbVacaciones.SelectedIndex = 0
            cmbIncapacidades.SelectedIndex = 0
            cmbPagoConfianza.SelectedIndex = 0
            cmbPagoSindicalizado.SelectedIndex = 0
            cmbPagoVigencia.SelectedIndex = 0
            cmbTipoPrimaVacacional.SelectedIndex = 0
            cmbComplementoPTU.SelectedIndex = 0
            cmbAplicaSocio.SelectedIndex = 0
            ' These two combos and cmbSubIncap start on their second item (index 1). Most other
            ' combos start on index 0.
            cmbAplicaVacC.SelectedIndex = 1
            cmbAplicaVacS.SelectedIndex = 1
            txtPorceSocio.Text = "0"
            cmbValesFPago.SelectedIndex = 0
            chkAplicaIntegridad.Checked = True
            cmbSubIncap.SelectedIndex = 1
            chkAplicaConSN.Checked = False
            cmbParametro.SelectedIndex = 0
            cmbPersonal.SelectedIndex = 0
            cmbTipoContrato.SelectedIndex = 0
            txtSalMin.Text = "0"
            ' ndDias starts at 1. The save handler later turns it into DiasPago with
            ' Convert.ToInt32.
            ndDias.Value = 1
            cmbFiniBaja.SelectedIndex = 0

            ' The catalogs load only after all fixed defaults are set. If this call throws,
            ' lContinua and the tab changes below are not applied.
            SetCatalogosGenerales_()

            ' This is reached only when every earlier step in the Try succeeded.
            lContinua = True
            ' Setting Parent to Nothing detaches TabPage4 from TabControl1, so the page is not
            ' shown. The first page is then selected explicitly.
            TabPage4.Parent = Nothing
            TabControl1.SelectedTab = TabPage1

        Catch ex As Exception
            MessageBox.Show("NC410012_Load : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Pressing Enter moves focus forward to the next control, the same as pressing Tab.
    ''' </summary>
    Private Sub NC410012_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then ProcessTabKey(True)
    End Sub
    Private Sub NC410012_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

    End Sub
    ''' <summary>
    ''' The order is: fill mPARAMETROS, build and log the audit text, insert, then confirm. Nothing
    ''' here catches exceptions, so a failure in any step stops the later steps.
    ''' </summary>
    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        With mPARAMETROS
            .ClaveCompania = _CveEmpresa.Trim()
            .ClaveSucursal = cmbSucursales.SelectedValue
            .SINDICALIZADOS = txtClaveSindicalizado.Text
            ' Val reads leading numeric characters and ignores the rest. For example, "12.5" gives
            ' 12.5, "3abc" gives 3, and "" gives 0.
            .CuotaSindicalMonto = Val(txtCuotaSindicalC.Text)
            .CuotaSindicalPorcentaje = Val(txtCuotaSindicalP.Text)
            .InscripcionSindical = Val(txtInscripcionSindical.Text)
            .SeguroVidaSindicato = Val(txtSeguroVidaSindicato.Text)
            .SeguroVidaConfianza = Val(txtSeguroVidaConfianza.Text)
            .ValesDespensaSc = Val(txtValesDespensaCs.Text)
            .ValesDespensaCp = Val(txtValesDespensaPc.Text)
            .ValesDespensaSp = Val(txtValesDespensaPs.Text)
            .ValesDespensaCc = Val(txtValesDespensaCc.Text)
            .FondoAhorroCp = Val(txtFondoAhorroPc.Text)
            .FondoAhorroSp = Val(txtFondoAhorroPs.Text)
            .FondoAhorroCc = Val(txtFondoAhorroCc.Text)
            .FondoAhorroSc = Val(txtFondoAhorroCs.Text)
            .PremioAsistenciaSp = Val(txtPremioAsistenciaPs.Text)
            .PremioAsistenciaSc = Val(txtPremioAsistenciaCs.Text)
            .PremioAsistenciaCp = Val(txtPremioAsistenciaPc.Text)
            .PremioAsistenciaCc = Val(txtPremioAsistenciaCc.Text)
            .PremioPuntualidadSp = Val(txtPremioPuntualidadPs.Text)
            .PremioPuntualidadSc = Val(txtPremioPuntualidadCs.Text)
            .PremioPuntualidadCp = Val(txtPremioPuntualidadPc.Text)
            .PremioPuntualidadCc = Val(txtPremioPuntualidadCc.Text)
            .FactorSubcidio = Val(txtFactorSubcidio.Text)
            .PrimaDominical = Val(txtPrimaDominical.Text)
            ' The first item (index 0) maps to False and any other index maps to True.
            ' DescuentoComedor, PagoConfianza and PagoSindical follow the same rule.
            .PrimaDominicalAutomatica = IIf(cmbPrimaDomAuto.SelectedIndex = 0, False, True)
            .CuartosExtras = Val(txtCuartosExtras.Text)
            .DescuentoComedor = IIf(cmbDestoComedor.SelectedIndex = 0, False, True)
            .Alimentos = Val(txtAlimentos.Text)
            .PolizaSeguroInfonavit = Val(txtPolizaInfonavit.Text)
            .NoPagaFondoDepto = txtNoPagaFondoDepto.Text
            .NoPagaFondoPuesto = txtNoPagaFondoPuesto.Text
            .Conceptos2pSn = txtConceptos2PSN.Text
            ._2PorcientoSobreNomina = Val(txt2pSn.Text)
            .ConceptosPrevisionSocial = txtConceptoPrevisionSocial.Text
            .PagoConfianza = IIf(cmbPagoConfianza.SelectedIndex = 0, False, True)
            .PagoSindical = IIf(cmbPagoSindicalizado.SelectedIndex = 0, False, True)
            ' Index 0 stores "A" and any other index stores "C". The two cut-type lines below use
            ' the same rule.
            .TipoCorteAusentismo = IIf(cmbAusentismos.SelectedIndex = 0, "A", "C")
            .TipoCorteVacaciones = IIf(cmbVacaciones.SelectedIndex = 0, "A", "C")
            .TipoCorteIncapacidades = IIf(cmbIncapacidades.SelectedIndex = 0, "A", "C")
            .NoPagaPrimaDominicalDepto = txtNoPagaPrimaDominicalDepto.Text
            .NoPagaPrimaDominicalPuesto = txtNoPagaPrimaDominicalPuesto.Text
            .NoPagaPrimaDominicalTT = txtNoPagaPrimaDominicalTipoTrabajador.Text
            .ConceptosIETU = txtConceptosIETU.Text
            .ClaveFormulario = txtFormulario.Text
            .TipoCambio = txtTipoCambio.Text
            ' Index 0 maps to "P", 1 to "A" and 2 to "C". There is no Case Else, so any other
            ' index (for example -1 with nothing selected) leaves TipoPrimaVacacional at its
            ' previous value.
            Select Case cmbTipoPrimaVacacional.SelectedIndex
                Case 0
                    .TipoPrimaVacacional = "P"
                Case 1
                    .TipoPrimaVacacional = "A"
                Case 2
                    .TipoPrimaVacacional = "C"
            End Select
            .ValorIETU = Val(txtValorIETU.Text)
            .DiasProyecta = txtDiasProyecta.Text
            .DiasAplica = Val(txtDiasAplicar.Text)
            .TipoTrabajador = txtTipoTrabajador.Text
            .PagoVigencia = cmbPagoVigencia.Text.Trim()
            .ISPTProyectaPeriodo = cmbISPTproy.SelectedValue
            .PagoComplementoPTU = cmbComplementoPTU.SelectedIndex
            .ImporteComplementoPTU = txtComplementoImporte.Text.Trim()
            .Trab_p_punt = txtPremioPunt.Text.Trim()
            .Trab_p_asis = txtPremioAsis.Text.Trim()
            .Modo_Operacion = cmbModoOperacion.Text.Trim()
            .SocioActivo = cmbAplicaSocio.Text.Trim()
            ' Blank or whitespace-only input stores 0. Otherwise the trimmed text is assigned as
            ' is, with no Val conversion.
            If Not txtPorceSocio.Text.Trim() = String.Empty Then
                .SocioPorcentaje = txtPorceSocio.Text.Trim()
            Else
                .SocioPorcentaje = 0
            End If
            .Aplica_Vaca_C = cmbAplicaVacC.Text.Trim()
            .Aplica_Vaca_S = cmbAplicaVacS.Text.Trim()
            .ValesFormaPago = cmbValesFPago.SelectedIndex
            ' Check box flags are stored as the strings "SI" or "NO", not as Booleans.
            ' AplicaStaffing, AplicaUMA and Aplica_Consn follow the same convention.
            .Aplica_Integridad = IIf(chkAplicaIntegridad.Checked, "SI", "NO")
            .Subsidio_Incap = cmbSubIncap.SelectedIndex
            .Aplica_Consn = IIf(chkAplicaConSN.Checked, "SI", "NO")
            .Ejercicio = Val(cmbEjercicio.Text)
            .SalMin = txtSalMin.Text.Trim()
            .Personal = cmbPersonal.Text.Trim()
            .AumentoSueldo = txtAumento.Text.Trim()
            ' Convert.ToInt32 on a Decimal rounds half to even. For example, 2.5 becomes 2 and 3.5
            ' becomes 4.
            .DiasPago = Convert.ToInt32(ndDias.Value)
            .AplicaStaffing = IIf(chkStaffing.Checked, "SI", "NO")
            .ValorStaffing = Convert.ToInt32(ndStaffing.Value)
            .TipoNomina = cmbNomina.SelectedValue
            .AplicaUMA = IIf(chkAplicaUMA.Checked, "SI", "NO")
            .AumentoUMA = txtAumentoUMA.Text.Trim()
            .TipoContrato = cmbTipoContrato.Text.Trim()
            .FiniBaja = cmbFiniBaja.Text.Trim()
            ' Index 0 maps to "PA", 1 to "IM" and 2 to "FM". As with the vacation-premium type, an
            ' index outside 0 to 2 leaves the previous value.
            Select Case cmbFPPrima.SelectedIndex
                Case 0
                    .Frecuencia_PrimaVac = "PA"
                Case 1
                    .Frecuencia_PrimaVac = "IM"
                Case 2
                    .Frecuencia_PrimaVac = "FM"
            End Select
            ' The audit text starts with the operation: "A" gives ALTA and anything else gives
            ' EDITAR. The remaining entries come from trimmed control text, not the converted
            ' values. For example, "3abc" is logged as typed, while 3 is stored.
            _descripcionBITA = "PARAMETROS, GRABAR Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
            _descripcionBITA += ", Empresa: " & CveEmpresa.Trim
            _descripcionBITA += ", Sucursal: " & cmbSucursales.SelectedValue.Trim
            _descripcionBITA += ", Aplica Integridad: " & IIf(chkAplicaIntegridad.Checked, "SI", "NO")
            _descripcionBITA += ", Subsidio_Incap: " & cmbSubIncap.Text.Trim
            _descripcionBITA += ", Sindicalizados: " & txtClaveSindicalizado.Text.Trim
            _descripcionBITA += ", Modo Operacion: " & cmbModoOperacion.Text.Trim
            _descripcionBITA += ", CuotaSindicalMonto: " & txtCuotaSindicalC.Text.Trim
            _descripcionBITA += ", CuotaSindicalPorcentaje: " & txtCuotaSindicalP.Text.Trim
            _descripcionBITA += ", InscripcionSindical: " & txtInscripcionSindical.Text.Trim
            _descripcionBITA += ", SeguroVidaSindicato: " & txtSeguroVidaSindicato.Text.Trim
            _descripcionBITA += ", ValesDespensaSc: " & txtValesDespensaCs.Text.Trim
            _descripcionBITA += ", ValesDespensaCp: " & txtValesDespensaPc.Text.Trim
            _descripcionBITA += ", ValesDespensaSp: " & txtValesDespensaPs.Text.Trim
            _descripcionBITA += ", ValesDespensaCc: " & txtValesDespensaCc.Text.Trim
            _descripcionBITA += ", FondoAhorroCp: " & txtFondoAhorroPc.Text.Trim
            _descripcionBITA += ", FondoAhorroSp: " & txtFondoAhorroPs.Text.Trim
            _descripcionBITA += ", FondoAhorroCc: " & txtFondoAhorroCc.Text.Trim
            _descripcionBITA += ", FondoAhorroSc: " & txtFondoAhorroCs.Text.Trim
            _descripcionBITA += ", PremioAsistenciaSp: " & txtPremioAsistenciaPs.Text.Trim
            _descripcionBITA += ", PremioAsistenciaSc: " & txtPremioAsistenciaCs.Text.Trim
            _descripcionBITA += ", PremioAsistenciaCp: " & txtPremioAsistenciaPc.Text.Trim
            _descripcionBITA += ", PremioAsistenciaCc: " & txtPremioAsistenciaCc.Text.Trim
            _descripcionBITA += ", PremioPuntualidadSp: " & txtPremioPuntualidadPs.Text.Trim
            _descripcionBITA += ", PremioPuntualidadSc: " & txtPremioPuntualidadCs.Text.Trim
            _descripcionBITA += ", PremioPuntualidadCp: " & txtPremioPuntualidadPc.Text.Trim
            _descripcionBITA += ", PremioPuntualidadCc: " & txtPremioPuntualidadCc.Text.Trim
            _descripcionBITA += ", FactorSubcidio: " & txtFactorSubcidio.Text.Trim
            _descripcionBITA += ", PrimaDominical: " & txtPrimaDominical.Text.Trim
            _descripcionBITA += ", PrimaDominicalAutomatica: " & IIf(cmbPrimaDomAuto.SelectedIndex = 0, "NO", "SI")
            _descripcionBITA += ", CuartosExtras: " & txtCuartosExtras.Text.Trim
            _descripcionBITA += ", DescuentoComedor: " & IIf(cmbDestoComedor.SelectedIndex = 0, "NO", "SI")
            _descripcionBITA += ", Alimentos: " & txtAlimentos.Text.Trim
            _descripcionBITA += ", PolizaSeguroInfonavit: " & txtPolizaInfonavit.Text.Trim
            _descripcionBITA += ", NoPagaFondoDepto: " & txtNoPagaFondoDepto.Text.Trim
            _descripcionBITA += ", NoPagaFondoPuesto: " & txtNoPagaFondoPuesto.Text.Trim
            _descripcionBITA += ", Conceptos2pSn: " & txtConceptos2PSN.Text.Trim
            _descripcionBITA += ", _2PorcientoSobreNomina: " & txt2pSn.Text.Trim
            _descripcionBITA += ", ConceptosPrevisionSocial: " & txtConceptoPrevisionSocial.Text.Trim
            _descripcionBITA += ", PagoConfianza: " & IIf(cmbPagoConfianza.SelectedIndex = 0, "NO", "SI")
            _descripcionBITA += ", PagoSindical: " & IIf(cmbPagoSindicalizado.SelectedIndex = 0, "NO", "SI")
            _descripcionBITA += ", TipoCorteAusentismo: " & IIf(cmbAusentismos.SelectedIndex = 0, "A", "C")
            _descripcionBITA += ", TipoCorteVacaciones: " & IIf(cmbVacaciones.SelectedIndex = 0, "A", "C")
            _descripcionBITA += ", TipoCorteIncapacidades: " & IIf(cmbIncapacidades.SelectedIndex = 0, "A", "C")
            _descripcionBITA += ", NoPagaPrimaDominicalDepto: " & txtNoPagaPrimaDominicalDepto.Text.Trim()
            _descripcionBITA += ", NoPagaPrimaDominicalPuesto: " & txtNoPagaPrimaDominicalPuesto.Text.Trim()
            _descripcionBITA += ", NoPagaPrimaDominicalTT: " & txtNoPagaPrimaDominicalTipoTrabajador.Text.Trim()
            _descripcionBITA += ", ConceptosIETU: " & txtConceptosIETU.Text.Trim()
            _descripcionBITA += ", ClaveFormulario: " & txtFormulario.Text.Trim()
            _descripcionBITA += ", TipoCambio: " & txtTipoCambio.Text.Trim()
            ' This entry reads mPARAMETROS.Frecuencia_PrimaVac, not a control. It therefore has to
            ' come after the Select Case above that assigns it.
            _descripcionBITA += ", Frecuencia Prima: " & .Frecuencia_PrimaVac.Trim
            ' This repeats the index-to-letter mapping used for TipoPrimaVacacional. Keep both in
            ' step so the log matches the stored value.
            Select Case cmbTipoPrimaVacacional.SelectedIndex
                Case 0
                    _descripcionBITA += ", TipoPrimaVacacional: P"
                Case 1
                    _descripcionBITA += ", TipoPrimaVacacional: A"
                Case 2
                    _descripcionBITA += ", TipoPrimaVacacional: C"
            End Select
            _descripcionBITA += ", ValorIETU: " & txtValorIETU.Text.Trim()
            _descripcionBITA += ", DiasProyecta: " & txtDiasProyecta.Text.Trim()
            _descripcionBITA += ", DiasAplica: " & txtDiasAplicar.Text.Trim()
            _descripcionBITA += ", TipoTrabajador: " & txtTipoTrabajador.Text.Trim()
            _descripcionBITA += ", PagoVigencia: " & cmbPagoVigencia.Text.Trim()
            _descripcionBITA += ", ISPTProyectaPeriodo: " & cmbISPTproy.SelectedValue
            _descripcionBITA += ", PagoComplementoPTU: " & cmbComplementoPTU.SelectedIndex
            _descripcionBITA += ", ImporteComplementoPTU: " & txtComplementoImporte.Text.Trim()
            _descripcionBITA += ", Trab_p_punt: " & txtPremioPunt.Text.Trim()
            _descripcionBITA += ", Trab_p_asis: " & txtPremioAsis.Text.Trim()
            _descripcionBITA += ", Aplica Socio: " & cmbAplicaSocio.Text.Trim()
            _descripcionBITA += ", Porcentaje Socio: " & txtPorceSocio.Text.Trim()
            _descripcionBITA += ", Aplica Vacaciones C: " & cmbAplicaVacC.Text.Trim()
            _descripcionBITA += ", Aplica Vacaciones S: " & cmbAplicaVacS.Text.Trim()
            _descripcionBITA += ", Vales Forma Pago: " & cmbValesFPago.Text.Trim()
            _descripcionBITA += ", Aplica Conceptos SN: " & IIf(chkAplicaConSN.Checked, "SI", "NO")
            _descripcionBITA += ", Finiquito Baja: " & cmbFiniBaja.Text.Trim()
            ' The audit entry is written before the insert below. It is recorded whether or not
            ' the insert then succeeds.
            CreaBitacora()
        End With

        ' Index 0 saves the regular parameter set. Any other index saves the projection set.
        If cmbParametro.SelectedIndex = 0 Then
            mPARAMETROS.InsertParamtros2()
        Else
            mPARAMETROS.InsertParamtrosProyeccion()
        End If

        ' The confirmation shows whenever the insert call returns without throwing.
        MessageBox.Show("La informaciòn se grabò correctamente", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
#End Region

End Class
End Namespace
