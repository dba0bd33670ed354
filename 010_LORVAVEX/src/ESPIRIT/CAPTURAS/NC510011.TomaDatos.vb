' Loads one concept record by its key cve_concepto into the edit form, then builds a description
' of it and records it with CreaBitacora. The single DataRow taken from dtCONCEPTOS feeds the
' controls. Several values are also kept in class fields such as Tipo_pdc, Vigente, Frecuencia,
' Resta and desglozar rather than in locals. Code columns become combo indexes either through
' fixed pairs such as SI/NO or through FindStringExact on the combo's own item text. Order
' matters: cmbTipo is set before FiltraReferenciasSAT, which runs before the SAT reference is
' picked, and StatusCombos runs before the log text is built.
Imports DevExpress.Data.Helpers
Imports DevExpress.XtraGrid.Views.Grid
Imports LORVAVEX.ESPIRIT
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.CAPTURAS

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC510011
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Fills the controls from the stored concept. Null columns fall back to the third IIf argument
    ''' where the value is passed through untouched. It ends by building _descripcionBITA from the
    ''' loaded values and calling CreaBitacora.
    ''' </summary>
    Private Sub TomaDatos()
        '**********************************
        'TOMA LOS DATOS A EDITAR/CONSULTAR
        '**********************************
        txtClave.Enabled = False

        ' Replaces dtCONCEPTOS with the rows returned for the key, uppercased and trimmed the same
        ' way as in the filter below.
        dtCONCEPTOS = CLS_CONCEPTO.GetCatalogoConceptosByConcepto(cve_concepto.ToUpper.Trim)

        ' Takes the first row whose CLAVE_CONCEPTO equals the normalized key. If no row matches,
        ' indexing (0) throws, so a matching record must already exist.
        Dim dtRow = dtCONCEPTOS.Select("CLAVE_CONCEPTO = '" & cve_concepto.ToUpper.Trim & "'")(0)

        Me.txtClave.Text = IIf(Not IsDBNull(dtRow("CLAVE_CONCEPTO")), Trim(dtRow("CLAVE_CONCEPTO")), "")
        Me.txtDescripcion.Text = IIf(Not IsDBNull(dtRow("DESCRIPCION")), Trim(dtRow("DESCRIPCION")), "")
        ' IIf returns Object, so the numeric orden, or 0 for a null column, is converted to text
        ' when assigned to Text.
        Me.txtOrden.Text = IIf(Not IsDBNull(dtRow("orden")), dtRow("orden"), 0)
        Me.Tipo_pdc = IIf(Not IsDBNull(dtRow("concepto_pdc")), Trim(dtRow("concepto_pdc")), "P")
        ' Only deductions ("D") keep the negative-reference combo and its group usable. Nothing in
        ' this method re-enables them for other types.
        If Tipo_pdc <> "D" Then cmbRefNeg.Enabled = False : GroupBox15.Enabled = False ' para que no lo deje poner ref neg a un concepto no deduccion se deshabilita el grupo

        Vigente = IIf(Not IsDBNull(dtRow("estado")), Trim(dtRow("estado")), "V")
        ' Index 1 means vigente. For example, "V" gives 1 and any other code gives 0.
        Me.cmbVigente.SelectedIndex = IIf(Vigente = "V", 1, 0)

        Frecuencia = IIf(Not IsDBNull(dtRow("frecuencia")), Trim(dtRow("frecuencia")), "A")
        ' Reglamento keeps the stored value and is only used in the log text below.
        Reglamento = IIf(Not IsDBNull(dtRow("reglamento")), Trim(dtRow("reglamento")), 0) 'Reglamento 

        Finiquitos = IIf(Not IsDBNull(dtRow("finiquito")), Trim(dtRow("finiquito")), "SI")
        Me.cmbFiniquitos.SelectedIndex = IIf(Finiquitos = "SI", 1, 0)

        Variabilidad = IIf(Not IsDBNull(dtRow("variabilidad")), Trim(dtRow("variabilidad")), "SI")
        Me.cmbVariabilidad.SelectedIndex = IIf(Variabilidad = "SI", 1, 0)

        Me.txtCap1.Text = IIf(Not IsDBNull(dtRow("texto_cap1")), Trim(dtRow("texto_cap1")), "")
        Me.txtCap2.Text = IIf(Not IsDBNull(dtRow("texto_cap2")), Trim(dtRow("texto_cap2")), "")
        Me.txtCap3.Text = IIf(Not IsDBNull(dtRow("texto_cap3")), Trim(dtRow("texto_cap3")), "")
        Me.txtTopeCap1.Text = IIf(Not IsDBNull(dtRow("TopeCap1")), Trim(dtRow("TopeCap1")), "0")
        Me.txtTopeCap2.Text = IIf(Not IsDBNull(dtRow("TopeCap2")), Trim(dtRow("TopeCap2")), "0")
        Me.txtTopeCap3.Text = IIf(Not IsDBNull(dtRow("TopeCap3")), Trim(dtRow("TopeCap3")), "0")

        Saldos = IIf(Not IsDBNull(dtRow("saldos")), Trim(dtRow("saldos")), "NO")
        Me.cmbAplicaSaldos.SelectedIndex = IIf(Saldos = "SI", 1, 0)

        Resta = IIf(Not IsDBNull(dtRow("resta")), Trim(dtRow("resta")), "NO")
        ' This mapping is inverted compared with the other SI/NO combos: "SI" selects index 0
        ' (restar) and anything else selects 1.
        Me.cmbOperacion.SelectedIndex = IIf(Resta = "SI", 0, 1)

        Me.txtCargo.Text = IIf(Not IsDBNull(dtRow("cta_cargo")), Trim(dtRow("cta_cargo")), "")

        Me.txtCredito.Text = IIf(Not IsDBNull(dtRow("cta_abono")), Trim(dtRow("cta_abono")), "")

        ' The exempt amounts are copied untrimmed, with "0" when the column is null.
        Me.txtEXpesos.Text = IIf(Not IsDBNull(dtRow("ex_pesos")), dtRow("ex_pesos"), "0")
        Me.txtEXsm.Text = IIf(Not IsDBNull(dtRow("ex_sm")), dtRow("ex_sm"), "0")

        Impresion = IIf(Not IsDBNull(dtRow("impresion")), Trim(dtRow("impresion")), "SI")
        Me.cmbImpresion.SelectedIndex = IIf(Impresion = "SI", 1, 0)

        Totaliza = IIf(Not IsDBNull(dtRow("totaliza")), Trim(dtRow("totaliza")), "SI")
        Me.cmbTotaliza.SelectedIndex = IIf(Totaliza = "SI", 1, 0)

        ' The stored value is itself the combo index, and 3 is used when the column is null.
        Me.cmbAplicaFiniquito.SelectedIndex = IIf(Not IsDBNull(dtRow("aplica_finiquito")), dtRow("aplica_finiquito"), 3)

        Me.cmbEGPGrupo.SelectedIndex = IIf(Not IsDBNull(dtRow("EGPGrupo")), dtRow("EGPGrupo"), 0)
        ' FindStringExact returns -1 when the uppercased code is not an item, and SelectedIndex -1
        ' leaves the combo with no selection. The same holds for every FindStringExact lookup
        ' below.
        Me.cmbAplicaPSN.SelectedIndex = (Me.cmbAplicaPSN.FindStringExact(dtRow.Item("APLICA_PSN").Trim.ToUpper))
        Me.cmbAplicaIETU.SelectedIndex = (Me.cmbAplicaIETU.FindStringExact(dtRow.Item("APLICA_IETU").Trim.ToUpper))
        Me.txtRefCruzada.Text = IIf(Not IsDBNull(dtRow("REF_CRUZADA")), dtRow("REF_CRUZADA"), "")


        Me.cmbMostrarCapturas.SelectedIndex = (Me.cmbMostrarCapturas.FindStringExact(dtRow.Item("CAPTURAS_CEROS").Trim.ToUpper))

        Dim APLICA_POLIZA As String = IIf(Not IsDBNull(dtRow("APLICA_POLIZA")), dtRow("APLICA_POLIZA"), "NO")
        ' The checkbox is ticked only for the exact text "SI". A null column becomes "NO" and
        ' leaves it unticked.
        Me.chkAplicaPoliza.Checked = IIf(APLICA_POLIZA = "SI", True, False)

        Dim APLICA_DEPTO As String = IIf(Not IsDBNull(dtRow("APLICA_DEPTO")), dtRow("APLICA_DEPTO"), "NO")
        Me.chkAplicaDepto.Checked = IIf(APLICA_DEPTO = "SI", True, False)

        Me.txtAuxiliar1.Text = IIf(Not IsDBNull(dtRow("AUXILIAR1")), dtRow("AUXILIAR1"), "")
        Me.txtAuxiliar2.Text = IIf(Not IsDBNull(dtRow("AUXILIAR2")), dtRow("AUXILIAR2"), "")
        Me.cmbRefNeg.SelectedValue = dtRow.Item("REF_NEG").Trim.ToUpper

        ' Maps the concept type to cmbTipo: "P" gives 0, "D" gives 1, and any other code gives 2.
        If Me.Tipo_pdc.Trim = "P" Then
            Me.cmbTipo.SelectedIndex = 0
        ElseIf Me.Tipo_pdc.Trim = "D" Then
            Me.cmbTipo.SelectedIndex = 1
        Else
            Me.cmbTipo.SelectedIndex = 2
        End If
        ' Runs after cmbTipo is set and before the SAT reference is assigned, so the stored value
        ' is matched against the list this call leaves in the combo.
        Me.FiltraReferenciasSAT()
        Me.cmbReferenciaSAT.SelectedValue = dtRow.Item("REFERENCIA_SAT").Trim.ToUpper

        ' "A" to "E" select indexes 0 to 4. Any other code leaves cmbFrecuencia at its current
        ' index.
        If Me.Frecuencia.Trim = "A" Then
            Me.cmbFrecuencia.SelectedIndex = 0
        ElseIf Me.Frecuencia.Trim = "B" Then
            Me.cmbFrecuencia.SelectedIndex = 1
        ElseIf Me.Frecuencia.Trim = "C" Then
            Me.cmbFrecuencia.SelectedIndex = 2
        ElseIf Me.Frecuencia.Trim = "D" Then
            Me.cmbFrecuencia.SelectedIndex = 3
        ElseIf Me.Frecuencia.Trim = "E" Then
            Me.cmbFrecuencia.SelectedIndex = 4
        End If
        ' RENGLONDEM is matched by value, not by position, with 0 used when the column is null.
        Me.cmbSeccionDEM.SelectedValue = IIf(Not IsDBNull(dtRow("RENGLONDEM")), dtRow("RENGLONDEM"), 0)

        ' Only "G" selects Gravado (index 0). Any other code, including "E", selects index 1.
        Me.cmbRubro.SelectedIndex = IIf(dtRow("RUBRODEM") = "G", 0, 1) '0=Gravado 1=Excento
        ' Only "NO" selects index 0. Every other value selects SI.
        Me.cmbGastosAuse.SelectedIndex = IIf(dtRow("GTOAUSE") = "NO", 0, 1) '0=NO 1=SI
        Me.cmbAplicaNomina.SelectedIndex = (Me.cmbAplicaNomina.FindStringExact(dtRow.Item("APLICAR_NOMINA").Trim.ToUpper))
        Me.cmbAplicaPtu.SelectedIndex = (Me.cmbAplicaPtu.FindStringExact(dtRow.Item("APLICAR_PTU").Trim.ToUpper))
        Me.cmbAplicaAguinaldo.SelectedIndex = (Me.cmbAplicaAguinaldo.FindStringExact(dtRow.Item("APLICAR_AGUINALDO").Trim.ToUpper))
        Me.cmbAplicaFondoAhorro.SelectedIndex = (Me.cmbAplicaFondoAhorro.FindStringExact(dtRow.Item("APLICAR_FONDOAHORRO").Trim.ToUpper))
        Me.cmbAplicaEspecial.SelectedIndex = (Me.cmbAplicaEspecial.FindStringExact(dtRow.Item("APLICAR_ESPECIAL").Trim.ToUpper))
        Me.cmbExentoUma.SelectedIndex = (Me.cmbExentoUma.FindStringExact(dtRow.Item("EXENTO_UMA").Trim.ToUpper))
        Me.cmbAplicaCont.SelectedIndex = (Me.cmbAplicaCont.FindStringExact(dtRow.Item("APLICA_CONTINGENCIA").Trim.ToUpper))
        Me.cmbAplicaEspecial2.SelectedIndex = (Me.cmbAplicaEspecial2.FindStringExact(dtRow.Item("APLICA_ESPECIAL2").Trim.ToUpper))
        Me.cmbRecNom.SelectedIndex = (Me.cmbRecNom.FindStringExact(dtRow.Item("REC_NOM").Trim.ToUpper))
        Me.cmbRecPA.SelectedIndex = (Me.cmbRecPA.FindStringExact(dtRow.Item("REC_PA").Trim.ToUpper))
        Me.cmbRecSIN.SelectedIndex = (Me.cmbRecSIN.FindStringExact(dtRow.Item("REC_SIN").Trim.ToUpper))
        Me.cmbCategoria.SelectedIndex = (Me.cmbCategoria.FindStringExact(dtRow.Item("CATEGORIA").Trim.ToUpper))

        'INICIO CONCEPTO DESGLOZADO
        desglozar = IIf(Not IsDBNull(dtRow("DESGLOZAR")), Trim(dtRow("DESGLOZAR")), "NO")
        ' The IIf result 1 or 0 is converted to Boolean, so "SI" ticks the box and anything else
        ' clears it.
        Me.chkDesglozar.Checked = IIf(desglozar = "SI", 1, 0)
        'FIN CONCEPTO DESGLOZADO



        Me.txtCriterio.Text = IIf(Not IsDBNull(dtRow("CRITERIO_CALCULO")), Trim(dtRow("CRITERIO_CALCULO")), "")

        Me.cmbClase.SelectedIndex = (Me.cmbClase.FindStringExact(dtRow.Item("CLASE").Trim.ToUpper))
        Me.cmbPSFiscal.SelectedIndex = (Me.cmbPSFiscal.FindStringExact(dtRow.Item("PS_FISCAL").Trim.ToUpper))
        Me.cmbAplicaUMA.SelectedIndex = (Me.cmbAplicaUMA.FindStringExact(dtRow.Item("APLICA_UMA").Trim.ToUpper))

        ' SEGMENTO_FINIQUITO holds the combo position directly, so the stored number must be a
        ' valid index for cmbSegmento.
        Me.cmbSegmento.SelectedIndex = dtRow.Item("SEGMENTO_FINIQUITO")

        ' Here "SI" is index 0 and anything else is index 1, the reverse of the finiquito,
        ' impresion and totaliza combos.
        Me.cmbAtnom.SelectedIndex = IIf(dtRow.Item("AT_NOM") = "SI", 0, 1)
        Me.cmbAtfin.SelectedIndex = IIf(dtRow.Item("AT_FIN") = "SI", 0, 1)


        ' Runs only after every combo holds its loaded value.
        Me.StatusCombos()

        ' Operacion "A" is logged as ALTA and any other value as EDITAR. The text then lists the
        ' loaded settings as "label: value" pairs.
        Me._descripcionBITA = "CATALOGO CONCEPTOS, Operacion: " & IIf(Me.Operacion.Trim = "A", "ALTA", "EDITAR")
        Me._descripcionBITA &= ", Concepto: " & Me.txtClave.Text.Trim & "-" & Me.txtDescripcion.Text.Trim
        Me._descripcionBITA &= ", Orden: " & Me.txtOrden.Text.Trim
        Me._descripcionBITA &= ", Tipo: " & Me.Tipo_pdc.Trim
        Me._descripcionBITA &= ", Vigente: " & Me.Vigente.Trim
        Me._descripcionBITA &= ", Frecuencia: " & Me.Frecuencia.Trim
        Me._descripcionBITA &= ", Reglamento: " & Me.Reglamento
        Me._descripcionBITA &= ", Finiquitos: " & Me.Finiquitos.Trim
        Me._descripcionBITA &= ", Variabilidad: " & Me.Variabilidad.Trim
        Me._descripcionBITA &= ", CAP1: " & Me.txtCap1.Text.Trim
        Me._descripcionBITA &= ", CAP2: " & Me.txtCap2.Text.Trim
        Me._descripcionBITA &= ", CAP3: " & Me.txtCap3.Text.Trim
        Me._descripcionBITA &= ", Saldos: " & Me.Saldos.Trim
        Me._descripcionBITA &= ", Resta: " & Me.Resta.Trim
        Me._descripcionBITA &= ", CTA de Cargo: " & Me.txtCargo.Text.Trim
        Me._descripcionBITA &= ", CTA de Credito: " & Me.txtCredito.Text.Trim
        Me._descripcionBITA &= ", Exento Pesos: " & Me.txtEXpesos.Text.Trim
        Me._descripcionBITA &= ", Exento SM: " & Me.txtEXsm.Text.Trim
        Me._descripcionBITA &= ", Impresion: " & Me.Impresion.Trim
        Me._descripcionBITA &= ", Totaliza: " & Me.Totaliza.Trim
        ' From here the log uses the combos' displayed text, so a -1 selection from
        ' FindStringExact logs an empty value.
        Me._descripcionBITA &= ", Aplica Finiquito: " & Me.cmbAplicaFiniquito.Text.Trim
        Me._descripcionBITA &= ", EGPGrupo: " & Me.cmbEGPGrupo.Text.Trim
        Me._descripcionBITA &= ", DEM Rubro: " & Me.cmbRubro.Text.Trim
        Me._descripcionBITA &= ", Gastos Ause: " & Me.cmbGastosAuse.Text.Trim
        Me._descripcionBITA &= ", Aplica PSN: " & Me.cmbAplicaPSN.Text.Trim
        Me._descripcionBITA &= ", Aplica IETU: " & Me.cmbAplicaIETU.Text.Trim
        Me._descripcionBITA &= ", Ref Cruzada: " & Me.txtRefCruzada.Text.Trim
        Me._descripcionBITA &= ", Mostrar Capturas Ceros: " & Me.cmbMostrarCapturas.Text.Trim
        Me._descripcionBITA &= ", Referencia SAT: " & Me.cmbReferenciaSAT.Text.Trim
        ' The log takes the raw column text, not the checkbox state.
        Me._descripcionBITA &= ", AplicaPoliza: " & APLICA_POLIZA.Trim

        Me._descripcionBITA &= ", Aplica Nomina: " & Me.cmbAplicaNomina.Text.Trim
        Me._descripcionBITA &= ", Aplica Ptu: " & Me.cmbAplicaPtu.Text.Trim
        Me._descripcionBITA &= ", Aplica Aguinaldo: " & Me.cmbAplicaAguinaldo.Text.Trim
        Me._descripcionBITA &= ", Aplica FondoAhorro: " & Me.cmbAplicaFondoAhorro.Text.Trim
        Me._descripcionBITA &= ", Aplica Especial: " & Me.cmbAplicaEspecial.Text.Trim
        Me._descripcionBITA &= ", Aplica Depto.: " & APLICA_DEPTO
        Me._descripcionBITA &= ", desglozar : " & desglozar.Trim

        Me._descripcionBITA &= ", Clase : " & Me.cmbClase.Text.Trim
        Me._descripcionBITA &= ", PS Fiscal : " & Me.cmbPSFiscal.Text.Trim
        Me._descripcionBITA &= ", Aplica UMA: " & Me.cmbAplicaUMA.Text.Trim

        Me._descripcionBITA &= ", Exento UMA: " & Me.cmbExentoUma.Text.Trim
        Me._descripcionBITA &= ", Tope Cap1: " & Me.txtTopeCap1.Text.Trim
        Me._descripcionBITA &= ", Tope Cap2: " & Me.txtTopeCap2.Text.Trim
        Me._descripcionBITA &= ", Tope Cap3: " & Me.txtTopeCap3.Text.Trim

        Me._descripcionBITA &= ", Segmento: " & Me.cmbSegmento.Text.Trim

        Me._descripcionBITA &= ", At nom : " & Me.cmbAtnom.Text.Trim
        Me._descripcionBITA &= ", At fin : " & Me.cmbAtfin.Text.Trim
        ' _descripcionBITA is fully assembled before CreaBitacora is called.
        Me.CreaBitacora()

    End Sub
End Class
End Namespace
