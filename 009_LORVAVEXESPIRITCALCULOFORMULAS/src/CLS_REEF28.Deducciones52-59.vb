' Computes payroll deduction concepts 52 through 59 and their lettered variants for one worker and
' one period. Every method works on the same concept collection keyed by string, reading totals
' that earlier steps left there (day counts DVIG, DVAC, DPEND, DPXP, DAUS and concepts such as 01,
' 42, 45, PERC, 51) and writing its own Total, sometimes also Saldo. Call order matters: 53B reads
' 53, 55 reads 52, and 52, 56 and 59 need the day-count concepts in place. Most methods first
' honour a captured value (Capturado with Cap1) and only calculate otherwise. Rates, limits and
' absence records come from global tables and the gPARAMS02 parameter object.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_REEF28
    Implements I_FORMULARIO
    ''' <summary>
    ''' Adds up five day-based parts into the Total of concept 52 and clears 52A. The function
    ''' returns nothing, so callers read the result from the collection.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim oCONCEPTO As CLS_CONCEPTO
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ramo97() As DataRow
        Dim rowscaut() As DataRow
        Dim rowRamo97 As DataRow
        Dim Porc_Cpt As Double
        Dim Porc_Pdt As Double
        Dim Porc_Crpt As Double
        Dim Porc_Ivt As Double
        Dim Porc_Cvt As Double
        Dim SBC_ As Double
        Dim sbc As Double
        Dim dTOTAL As Double
        Dim dFALTAS As Double
        Dim dPIS_Total_ENFERMEDAD As Double
        Dim dPIS_Total_RIESGOS As Double
        Dim dPIS_Total_GUARDERIA As Double
        Dim dPIS_Total_INVALIDEZ As Double
        Dim dPIS_Permanente_Total_VEJEZ As Double
        Dim dPIS_Patron_CESANTIA_PVEJEZ As Double
        Dim dPIS_Enfermedad As Double
        Dim dPIS_Invalidez_Vida As Double
        Dim sNombreMes As String
        Dim dDiasMes As Double
        Dim dVMGF As Integer
        Dim dDVIG_DPTOT As Integer
        Dim sStr As String
        Dim scveTrab As String
        Dim scvePatron As String
        Dim Reg_Patronales As DataRow()
        Dim row As DataRow
        Dim rows() As DataRow
        Dim rowTOPE() As DataRow
        Dim rowcp() As DataRow
        Dim rowPorcIMSS() As DataRow
        Dim rowPorcIMSS_ANT() As DataRow
        Dim EnfComp() As DataRow
        Dim EnfMat() As DataRow
        Dim dPorc_Enfermedad As Double = 0
        Dim dPorc_Invalidez As Double = 0
        Dim dPorc_MaternidadP As Double = 0
        Dim dPorc_MaternidadO As Double = 0
        Dim dPorc_Vejez As Double = 0
        Dim dSalarioMinimo As Double = 0
        Dim dSalarioMinimo2 As Double = 0
        Dim Base As Double = 0
        Dim BaseAnt As Double = 0
        Dim dBaseRiesgos As Double = 0
        Dim dBaseInv As Double = 0
        Dim dBaseCesantia As Double = 0
        Dim dPIS_12_13 As Double = 0
        Dim dSBC_12_13 As Double = 0
        Dim dTOPE_12_13 As Double = 0
        Dim dPIS_12_13_PERC As Double = 0
        Dim nDIAS_12_13 As Integer
        Dim nDIAS_12_13_IV As Integer
        Dim dPorc_Enfermedad_obrero As Double = 0
        Dim dPorc_Invalidez_obrero As Double = 0
        Dim dPorc_MaternidadP_obrero As Double = 0
        Dim dPorc_MaternidadO_obrero As Double = 0
        Dim dPorc_Vejez_obrero As Double = 0
        Dim nDIAS_DESCENTRADOS As Integer
        Dim d52_descentrado_dias As Double
        Dim nDIAS_PAGO As Integer
        Dim d52_pago_dias As Double
        Dim nDIAS_INCAPACIDAD As Integer
        Dim d52_incapacidad_dias As Double
        Dim d52_descentrado_IMS As Double
        Dim d52_descentrado_RIESGO As Double
        Dim d52_descentrado_INV_VIDA As Double
        Dim nDIAS_FACTOR As Integer
        Dim d52_pago_IMS As Double
        Dim d52_pago_RIESGO As Double
        Dim d52_pago_INV_VIDA As Double
        Dim nDIAS_FACTOR_INCAP As Integer
        Dim d52_incapacidad_RIESGO As Double
        Dim d52_incapacidad_INV_VIDA As Double
        Dim aSBC As Double
        Try
            oCONCEPTOS = mCONCEPTOS 'Colecci?n
            oTRABAJADOR = mTRABAJADOR
            dDiasMes = CDbl(IIf(oCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            ' Daily reference value for every part: UMA_Diario when concept 52 has AplicaUma "SI",
            ' otherwise SalarioMinimoDf.
            dSalarioMinimo2 = CDbl(IIf(oCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            dVMGF = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
            dDVIG_DPTOT = CInt(oCONCEPTOS("DVIG").Total + oCONCEPTOS("DPXP").Total)
            oCONCEPTO = mCONCEPTOS("52")
            ' A captured entry takes the first nonzero of Cap1, Cap2 and Cap3, or zero when all
            ' three are zero. Exit Function skips the calculation and leaves 52A as it was.
            If oCONCEPTO.Capturado Then
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                    ' Cap1 leaves the DVIG total as it is, so concepts computed later in the
                    ' same run that read DVIG as a day count (credit 56, canteen 59) still
                    ' get days.
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
                Exit Function
            End If
            ' Workers below the threshold get zero and 52A stays as it was. The threshold always
            ' uses SalarioMinimoDf, even when AplicaUma selects UMA_Diario. Example:
            ' SalarioMinimoDf 100 gives a threshold of 104.52, so a SueldoIntegrado of 104 yields
            ' zero.
            If oTRABAJADOR.SueldoIntegrado < gPARAMS02.SalarioMinimoDf * 1.0452 Then 'este sueldo debe de ser mayores 
                mCONCEPTOS("52").Total = 0
                Exit Function
            End If
            dPIS_12_13 = (oCONCEPTOS("DVAC").Total * oCONCEPTOS("21").Total + oCONCEPTOS("30").Total) / 365
            dPIS_12_13_PERC = CDbl(oCONCEPTOS("10").Total + oCONCEPTOS("19").Total + oCONCEPTOS("18").Total + oCONCEPTOS("17").Total + oCONCEPTOS("45").Total) / oTRABAJADOR.DiasTrabajados
            SBC_ = oTRABAJADOR.SueldoIntegrado
            ' The newest rate row dated on or before the period's final date is used, so
            ' recalculating an earlier period keeps the rates valid for that period. If no row
            ' matches, every rate and cap stays zero and the calculated total comes out zero.
            rowPorcIMSS = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
            ' Columns cpt, pdt, crpt, ivt and cvt fill the five percentage rates in that order.
            ' Columns cvst and ivst give whole multiples of the reference value that cap the base
            ' of the last two parts. A DBNull column counts as zero.
            If rowPorcIMSS.Length > 0 Then
                row = rowPorcIMSS(0)
                dPorc_Enfermedad = CDbl(IIf(Not IsDBNull(row("cpt")), row("cpt"), 0))
                dPorc_Invalidez = CDbl(IIf(Not IsDBNull(row("pdt")), row("pdt"), 0))
                dPorc_MaternidadP = CDbl(IIf(Not IsDBNull(row("crpt")), row("crpt"), 0))
                dPorc_MaternidadO = CDbl(IIf(Not IsDBNull(row("ivt")), row("ivt"), 0))
                dPorc_Vejez = CDbl(IIf(Not IsDBNull(row("cvt")), row("cvt"), 0))
                nDIAS_12_13 = CInt(IIf(Not IsDBNull(row("cvst")), row("cvst"), 0))
                nDIAS_12_13_IV = CInt(IIf(Not IsDBNull(row("ivst")), row("ivst"), 0))
            End If
            ' CInt rounds the summed day totals to the nearest whole number, with halves going to
            ' the even number. These days drive all five parts.
            nDIAS_DESCENTRADOS = CInt(oCONCEPTOS("DVIG").Total + oCONCEPTOS("DPEND").Total + oCONCEPTOS("DVAC").Total + oCONCEPTOS("DPXP").Total)
            ' DAUS days count only toward the first three parts, not toward the two capped parts.
            nDIAS_FACTOR_INCAP = CInt(oCONCEPTOS("DAUS").Total)
            nDIAS_PAGO = CInt(oCONCEPTOS("DINCAP").Total)
            ' The first part charges only the excess of SBC over three reference values. Example:
            ' SBC 500, reference 100, rate 0.4 and 15 days give (500 - 300) * 0.004 * 15 = 12. An
            ' SBC below 300 gives a negative value, which the next line turns into zero.
            d52_descentrado_IMS = (SBC_ - (dSalarioMinimo2 * 3)) * (dPorc_Enfermedad / 100) * (nDIAS_DESCENTRADOS + nDIAS_FACTOR_INCAP)
            If d52_descentrado_IMS < 0 Then d52_descentrado_IMS = 0
            ' The second and third parts apply the pdt and crpt rates to the full SBC over the
            ' same days plus DAUS.
            d52_descentrado_RIESGO = (SBC_) * (dPorc_Invalidez / 100) * (nDIAS_DESCENTRADOS + nDIAS_FACTOR_INCAP)
            d52_descentrado_INV_VIDA = (SBC_) * (dPorc_MaternidadP / 100) * (nDIAS_DESCENTRADOS + nDIAS_FACTOR_INCAP)
            ' The fourth part uses the base SBC, capped at ivst times the reference value.
            ' Example: ivst 25, reference 100 and SBC 3000 give a base of 2500. With ivst 0 the
            ' cap is zero, so this part is zero for any positive SBC.
            If oTRABAJADOR.SueldoIntegrado >= nDIAS_12_13_IV * dSalarioMinimo2 Then
                d52_pago_IMS = (dSalarioMinimo2 * nDIAS_12_13_IV) * (dPorc_MaternidadO / 100) * nDIAS_DESCENTRADOS
            Else
                d52_pago_IMS = oTRABAJADOR.SueldoIntegrado * (dPorc_MaternidadO / 100) * nDIAS_DESCENTRADOS
            End If
            ' The fifth part follows the same capping rule with the cvst multiple and the cvt
            ' rate.
            If oTRABAJADOR.SueldoIntegrado >= nDIAS_12_13 * dSalarioMinimo2 Then
                d52_pago_RIESGO = (dSalarioMinimo2 * nDIAS_12_13) * (dPorc_Vejez / 100) * nDIAS_DESCENTRADOS
            Else
                d52_pago_RIESGO = oTRABAJADOR.SueldoIntegrado * (dPorc_Vejez / 100) * nDIAS_DESCENTRADOS
            End If
            If d52_descentrado_IMS < 0 Then d52_descentrado_IMS = 0
            ' Only on the calculated path is 52A reset to zero.
            mCONCEPTOS("52").Total = d52_descentrado_IMS + d52_descentrado_RIESGO + d52_descentrado_INV_VIDA + d52_pago_IMS + d52_pago_RIESGO
            mCONCEPTOS("52A").Total = 0
        Catch ex As Exception
            ' Any error is shown in a message box and then passed on to the caller.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Concept 53 either takes a captured value or adds up concepts 45 and 45A. Errors are only
    ''' shown, so the run goes on.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With oCONCEPTOS
                If .Item("53").Capturado = True Then
                    ' A captured nonzero Cap1 also overwrites concept 45 with the same amount. A
                    ' captured zero Cap1 leaves both totals untouched.
                    If .Item("53").Cap1 <> 0 Then
                        .Item("53").Total = .Item("53").Cap1
                        .Item("45").Total = .Item("53").Cap1
                    End If
                Else
                    .Item("53").Total = .Item("45").Total + .Item("45A").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 53B needs 53 to have run first in the same period.
    ''' </summary>
    Public Function d_53B_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With oCONCEPTOS
                If .Item("53B").Capturado = True Then
                    ' The captured Cap1 is used even when it is zero.
                    .Item("53B").Total = .Item("53B").Cap1
                Else
                    ' The flag value 1 is set only at month end when 53 is nonzero. Otherwise the
                    ' Total keeps whatever it already held, because nothing resets it.
                    If mPERIODO.IsMesFin And .Item("53").Total <> 0 Then .Item("53B").Total = 1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 54 and its twin 54A mirror concept 42, and each keeps a running balance in Saldo.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With oCONCEPTOS
                If .Item("54").Capturado = True Then
                    ' On the captured path the totals change only when Cap1 is nonzero, and Saldo
                    ' is never touched.
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    If Not mANUALES("54") Is Nothing Then
                        ' The balance is the annual accumulation plus this period's total, minus
                        ' half of 54B's annual accumulation. Example: 1000 accumulated, 100 this
                        ' period and 54B at 400 give 1000 + 100 - 200 = 900.
                        .Item("54").Saldo = mANUALES("54").AcumuladoAnual + .Item("54").Total - mANUALES("54B").AcumuladoAnual / 2
                        .Item("54A").Saldo = mANUALES("54A").AcumuladoAnual + .Item("54A").Total - mANUALES("54B").AcumuladoAnual / 2
                    Else
                        ' With no annual record for 54, the balance starts from the current total
                        ' alone.
                        .Item("54").Saldo = CDbl(.Item("54").Total)
                        .Item("54A").Saldo = CDbl(.Item("54A").Total)
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 55 hands the amount to the shared CLS_CONCEPTO.CalculaPensionAlimenticia routine.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            With oCONCEPTOS
                If .Item("55").Capturado = True Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    ' LoadKardexBasico runs on the worker before the shared routine is called.
                    oTRABAJADOR.LoadKardexBasico()
                    ' The routine receives the company, the worker key, the payroll type, the
                    ' period key and the totals of PERC, 51, 51A, 52, 51B and NOGR, with zeros in
                    ' the remaining slots. So all of these concepts, including 52, must be
                    ' computed before 55.
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(oTRABAJADOR.ClaveCompania, oTRABAJADOR.Clave,
                                                                                   oPERIODO.TipoNomina, oPERIODO.Clave, .Item("PERC").Total,
                                                                                    .Item("51").Total, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, .Item("51B").Total, 0, .Item("NOGR").Total)

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 56 is computed according to the worker's TipoCredito. A captured Cap1 wins. When
    ''' Tipo_mov_infonavit equals 1 the total is forced to zero. Errors are shown and then rethrown.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        '------------------------------------------------------------
        Dim dDiasDescentrados As Double
        Dim dDiasDelMes As Double
        Dim dDiasCorresp As Double
        Dim dPorcSubsidio As Double
        '------------------------------------------------------------
        Dim rowCredito() As DataRow
        Dim dValorUMA_S_M As Double
        Dim dFactorUMA_S_M As Double
        Dim dPorcRangoSMDV As Double
        Dim dPorcDesCredInfonavit As Double = 0
        Dim nDiasVacaciones12_13 As Integer = 0
        'Registros de incapacidades y faltas
        Dim Faltas() As DataRow
        Dim Incapacidades() As DataRow
        Dim strFIL As String
        Dim numFaltas As Integer = 0
        Dim numIncapacidades As Integer = 0
        Dim bEntregadoInfonavit As Boolean = False
        Dim ValorCredito As Double
        Try

            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO


            dDiasDelMes = oPERIODO.Dias

            ' This overrides the period's Dias, so the type 3 fallback further down always
            ' multiplies by 15 days.
            dDiasDelMes = 15

            dDiasCorresp = DateTime.DaysInMonth(oPERIODO.FechaInicial.Year, oPERIODO.FechaInicial.Month)

            'Borramos los descentrados
            dDiasDescentrados = 0

            ' Math.Round sends halves to the even number, so 2.5 DVIG days count as 2. Most
            ' formulas below add DPEND, DVAC and DPXP to this value without rounding them.
            Dim dDVIG_DPTOT As Double = Math.Round(oCONCEPTOS("DVIG").Total, 0)

            Dim DoDVIG_DPTOT As Integer = CInt(dDVIG_DPTOT)

            If oTRABAJADOR.FechaIniciaCredito >= oPERIODO.FechaInicial And oTRABAJADOR.FechaIniciaCredito <= oPERIODO.FechaFinal Then
                dDiasDescentrados = DateAndTime.DateDiff(DateInterval.Day, oTRABAJADOR.FechaIniciaCredito, oPERIODO.FechaFinal)
                dDiasDescentrados = dDiasDescentrados + 1
            End If

            ' The captured value is used as is, and the bimester-end premium further down is not
            ' added to it.
            If oCONCEPTOS("56").Capturado Then
                oCONCEPTOS("56").Total = oCONCEPTOS("56").Cap1
            ElseIf mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                'Faltas del trabajador en el bimestre inmediato anterior
                strFIL = "(cve146='" & oTRABAJADOR.Clave & "') and " &
                "(fha194>='" & Format(oPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(oPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and " &
                "(tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                ' The filter counts absence records of type F, S, P or X for this worker between
                ' the period's cut dates. Dates are written into the filter as dd/MM/yyyy text.
                Faltas = gdtFALTAS.Select(strFIL)
                numFaltas = Faltas.Length

                'Incapacidades si tuvo incapacidades del patron en el bimestre anterior
                strFIL = "(CLAVE_TRABAJADOR = '" & oTRABAJADOR.Clave & "') and " &
                "(fecha>='" & Format(oPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fecha<='" & Format(oPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')"
                Incapacidades = gdtINCAPACIDADES.Select(strFIL)
                numIncapacidades = Incapacidades.Length

                ' The flag is set when the last movement is "A" or "R" and falls inside the
                ' period.
                If (oTRABAJADOR.UltimoMovimiento = "A" Or oTRABAJADOR.UltimoMovimiento = "R") And
                      (oTRABAJADOR.FechaUltimoMov >= oPERIODO.FechaInicial And oTRABAJADOR.FechaUltimoMov <= oPERIODO.FechaFinal) Then
                    bEntregadoInfonavit = True
                End If

                '--------------DESCUENTOS INFONAVIT EN VSM --------------------------------------
                If (oTRABAJADOR.TipoCredito = 1 Or oTRABAJADOR.TipoCredito = 4) Then

                    'Si el credito fue otorgado antes del 30/1/1998, descontar el % de acuerdo al rango del GRUPO_uma_S_M
                    If CDate(oTRABAJADOR.FechaOtorgamiento) <= CDate("30/1/1998") Then

                        dValorUMA_S_M = CDbl(IIf(oCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        dFactorUMA_S_M = oTRABAJADOR.SueldoIntegrado / dValorUMA_S_M

                        ' A row matches when Rango_inferior < factor <= Rango_superior. Example:
                        ' SBC 450 and reference 100 give a factor of 4.5, which matches a 4 to 5
                        ' row.
                        rowCredito = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & dFactorUMA_S_M & " AND Rango_superior >= " & dFactorUMA_S_M)

                        If rowCredito.Length > 0 Then
                            ' ValorCredito 20, 25 or 30 selects the column of that name. Any other
                            ' value is used directly as the percentage. With no matching row the
                            ' percentage stays 0, so the total is 0.
                            If oTRABAJADOR.ValorCredito = 20 Then
                                dPorcDesCredInfonavit = rowCredito(0)("20%")
                            ElseIf oTRABAJADOR.ValorCredito = 25 Then
                                dPorcDesCredInfonavit = rowCredito(0)("25%")
                            ElseIf oTRABAJADOR.ValorCredito = 30 Then
                                dPorcDesCredInfonavit = rowCredito(0)("30%")
                            Else
                                dPorcDesCredInfonavit = oTRABAJADOR.ValorCredito
                            End If
                        End If

                        'Aplicando el descuento de credito en utimos % para creditos anteriores a 1998
                        oCONCEPTOS("56").Total = dPorcDesCredInfonavit * (oTRABAJADOR.SueldoIntegrado * (DoDVIG_DPTOT + oCONCEPTOS("DPEND").Total + oCONCEPTOS("DVAC").Total + oCONCEPTOS("DPXP").Total)) / 100
                        'Aplicando el descuento de credito en utimos % para creditos posteriores a 1998
                    Else
                        ' Later credits use ValorCredito itself as the percentage, with no table
                        ' lookup.
                        oCONCEPTOS("56").Total = oTRABAJADOR.ValorCredito * (oTRABAJADOR.SueldoIntegrado * (DoDVIG_DPTOT + oCONCEPTOS("DPEND").Total + oCONCEPTOS("DVAC").Total + oCONCEPTOS("DPXP").Total)) / 100

                    End If

                ElseIf oTRABAJADOR.TipoCredito = 2 Then

                    ' The comparison is strictly earlier than the period start. The daily charge
                    ' is ValorCredito * 2 / Dias_Bim. Example: 1200 over 61 days is about 39.34 a
                    ' day, so 15 days give about 590.16.
                    If DateTime.Compare(oTRABAJADOR.FechaOtorgamiento, oPERIODO.FechaInicial) < 0 Then

                        If numFaltas = 0 And numIncapacidades = 0 And bEntregadoInfonavit = False Then
                            ValorCredito = (oTRABAJADOR.ValorCredito * 2) / oPERIODO.Dias_Bim
                            oCONCEPTOS("56").Total = ValorCredito * (DoDVIG_DPTOT + oCONCEPTOS("DPEND").Total + oCONCEPTOS("DVAC").Total + oCONCEPTOS("DPXP").Total)
                        Else                                'Se descuenta el credito si tuvo faltas o incapacidades

                            ValorCredito = (oTRABAJADOR.ValorCredito * 2) / oPERIODO.Dias_Bim
                            oCONCEPTOS("56").Total = ValorCredito * (DoDVIG_DPTOT + oCONCEPTOS("DPEND").Total + oCONCEPTOS("DVAC").Total + oCONCEPTOS("DPXP").Total)

                        End If

                        'Si el credito fue otorgado entre la fecha inicio nomina y fin nomina
                    ElseIf oTRABAJADOR.FechaIniciaCredito >= oPERIODO.FechaInicial And oTRABAJADOR.FechaIniciaCredito <= oPERIODO.FechaFinal Then
                        'Si tiene creidto 
                        dDiasDescentrados = DateAndTime.DateDiff(DateInterval.Day, oTRABAJADOR.FechaIniciaCredito, oPERIODO.FechaFinal)
                        ' DateDiff excludes the end date, so adding 1 counts both the start date
                        ' and the end date.
                        dDiasDescentrados = dDiasDescentrados + 1
                        numFaltas = 0
                        numIncapacidades = 0
                        'Faltas del trabajador desde el inicio del credito

                        strFIL = "(cve146='" & oTRABAJADOR.Clave & "') and " &
                        "(fha194>='" & Format(oTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(oPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and " &
                        "(tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                        Faltas = gdtFALTAS.Select(strFIL)
                        numFaltas = Faltas.Length


                        'Incapacidades desde el inicio del credito
                        strFIL = "(CLAVE_TRABAJADOR = '" & oTRABAJADOR.Clave & "') and " &
                        "(fecha>='" & Format(oTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fecha<='" & Format(oPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')"
                        Incapacidades = gdtINCAPACIDADES.Select(strFIL)
                        numIncapacidades = Incapacidades.Length
                        ' Each absence or disability record found since the credit start takes
                        ' off one day. Example: credit starts on the 10th, period ends on the
                        ' 15th, giving 6 days; one absence leaves 5. The count never goes
                        ' below zero.
                        dDiasDescentrados = dDiasDescentrados - (numIncapacidades + numFaltas)
                        If dDiasDescentrados < 0 Then dDiasDescentrados = 0

                        ValorCredito = (oTRABAJADOR.ValorCredito * 2) / oPERIODO.Dias_Bim
                        oCONCEPTOS("56").Total = ValorCredito * dDiasDescentrados

                    End If

                ElseIf oTRABAJADOR.TipoCredito = 3 Then
                    ' With a positive FactorSubcidio, the daily charge is scaled by that factor
                    ' and multiplied by the paid days.
                    If gPARAMS02.FactorSubcidio > 0 Then
                        dPorcSubsidio = gPARAMS02.FactorSubcidio
                        ValorCredito = (dPorcSubsidio * oTRABAJADOR.ValorCredito * 2) / oPERIODO.Dias_Bim
                        oCONCEPTOS("56").Total = ValorCredito * (DoDVIG_DPTOT + oCONCEPTOS("DPEND").Total + oCONCEPTOS("DVAC").Total + oCONCEPTOS("DPXP").Total)
                    Else
                        dValorUMA_S_M = CDbl(IIf(oCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        ' Without a subsidy factor, the charge is based on the reference value:
                        ' reference * ValorCredito * 2 / Dias_Bim times the fixed 15 days.
                        ' Example: reference 100, ValorCredito 10 and Dias_Bim 60 give 100 * 10 *
                        ' 2 / 60 * 15 = 500.
                        oCONCEPTOS("56").Total = (dValorUMA_S_M * oTRABAJADOR.ValorCredito * 2) / oPERIODO.Dias_Bim * dDiasDelMes
                    End If
                Else
                    ' Other credit types are charged only when the credit starts inside the
                    ' period, using the same day count and deductions as type 2. Otherwise the
                    ' Total is left unchanged.
                    If oTRABAJADOR.FechaIniciaCredito >= oPERIODO.FechaInicial And oTRABAJADOR.FechaIniciaCredito <= oPERIODO.FechaFinal Then
                        'Si tiene creidto 
                        dDiasDescentrados = DateAndTime.DateDiff(DateInterval.Day, oTRABAJADOR.FechaIniciaCredito, oPERIODO.FechaFinal)
                        dDiasDescentrados = dDiasDescentrados + 1
                        numFaltas = 0
                        numIncapacidades = 0
                        'Faltas del trabajador desde el inicio del credito

                        strFIL = "(cve146='" & oTRABAJADOR.Clave & "') and " &
                        "(fha194>='" & Format(oTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(oPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and " &
                        "(tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                        Faltas = gdtFALTAS.Select(strFIL)
                        numFaltas = Faltas.Length


                        'Incapacidades desde el inicio del credito
                        strFIL = "(CLAVE_TRABAJADOR = '" & oTRABAJADOR.Clave & "') and " &
                        "(fecha>='" & Format(oTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fecha<='" & Format(oPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')"
                        Incapacidades = gdtINCAPACIDADES.Select(strFIL)
                        numIncapacidades = Incapacidades.Length
                        dDiasDescentrados = dDiasDescentrados - (numIncapacidades + numFaltas)
                        If dDiasDescentrados < 0 Then dDiasDescentrados = 0

                        ValorCredito = (oTRABAJADOR.ValorCredito * 2) / oPERIODO.Dias_Bim
                        oCONCEPTOS("56").Total = ValorCredito * dDiasDescentrados

                    End If
                End If

                ' The insurance premium is added once, at bimester end, and only to a positive
                ' total, so a zero charge stays zero.
                If oPERIODO.IsBimestreFin AndAlso oCONCEPTOS("56").Total > 0 Then
                    oCONCEPTOS("56").Total += gPARAMS02.PolizaSeguroInfonavit
                End If
            Else
                oCONCEPTOS("56").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Concept 56A ignores Capturado and takes the first nonzero of Cap1, Cap2 and Cap3. When all
    ''' three are zero the Total keeps its previous value instead of being cleared.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("56A").Cap1 <> 0 Then
                oCONCEPTOS("56A").Total = oCONCEPTOS("56A").Cap1

            ElseIf oCONCEPTOS("56A").Cap2 <> 0 Then
                oCONCEPTOS("56A").Total = oCONCEPTOS("56A").Cap2
            ElseIf oCONCEPTOS("56A").Cap3 <> 0 Then
                oCONCEPTOS("56A").Total = oCONCEPTOS("56A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' A captured entry takes Cap1 even when it is zero. An uncaptured one falls through to
            ' Cap2 and then Cap3. If none applies, the Total is left unchanged.
            If oCONCEPTOS("57").Cap1 <> 0 Or oCONCEPTOS("57").Capturado Then
                oCONCEPTOS("57").Total = oCONCEPTOS("57").Cap1
            ElseIf oCONCEPTOS("57").Cap2 <> 0 Then
                oCONCEPTOS("57").Total = oCONCEPTOS("57").Cap2
            ElseIf oCONCEPTOS("57").Cap3 <> 0 Then
                oCONCEPTOS("57").Total = oCONCEPTOS("57").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            With oCONCEPTOS
                If .Item("58").Capturado Then

                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If

                Else
                    ' The union fee is charged only at month end, to category "S" workers with a
                    ' positive concept 01. Otherwise the previous Total is kept.
                    If oPERIODO.IsMesFin Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("01").Total > 0 Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If

                    End If


                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dPercepcionesAcumuladas As Double
            Dim dFaltasAcumuladas As Double
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            With oCONCEPTOS
                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If

                Else
                    ' The fee needs all four conditions: category "S", no PERC accumulated in the
                    ' year so far, a FechaIngreso strictly after FechaCorteInicial, and a last
                    ' movement of "A". The mANUALES collection must hold a PERC entry.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES.Item("PERC").AcumuladoAnual = 0 And
                       mTRABAJADOR.FechaIngreso > mPERIODO.FechaCorteInicial And mTRABAJADOR.UltimoMovimiento = "A" Then

                        .Item("58A").Total = gPARAMS02.InscripcionSindical

                    End If


                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function
    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            With oCONCEPTOS
                If .Item("58B").Capturado Then
                    If .Item("58B").Cap1 <> 0 Then
                        .Item("58B").Total = .Item("58B").Cap1
                    Else
                        .Item("58B").Total = 0
                    End If

                Else

                    ' Unlike concept 58, this fixed 2.5 applies in every period, not only at month
                    ' end, for workers of type "SA" with a positive concept 01.
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" And .Item("01").Total > 0 Then
                        .Item("58B").Total = 2.5
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The reference value follows concept 59's own AplicaUma flag.
            Dim dSalarioMinimo As Double = CDbl(IIf(oCONCEPTOS("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            Dim nDias As Integer

            With oCONCEPTOS
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        .Item("59").Total = 0
                    End If

                Else

                    ' The day count leaves out DPXP, unlike credit 56. CInt rounds the sum to the
                    ' nearest whole number. Example: reference 100 and 15 days give 100 * 0.2 * 15
                    ' = 300.
                    nDias = CInt(.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                    .Item("59").Total = dSalarioMinimo * 0.2 * nDias

                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function
End Class
