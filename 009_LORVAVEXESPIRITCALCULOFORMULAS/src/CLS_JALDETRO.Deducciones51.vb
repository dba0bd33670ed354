' Computes, for one worker and one payroll period, the tax concept IMP1, the credit concept CRED
' and their net, which is split into concept 51 when positive and 51A when negative. Each formula
' reads day and income concepts from the current-period collection and month-to-date
' AcumuladoMensual values from the second collection, builds a monthly base, and looks up tables
' 113 and 115 for that base. Results are written back into the current-period collection by key;
' no function sets a return value, so callers get Nothing. Two formulas also read the shared
' DiasProyecta value from gPARAMS02. Captured values (Capturado with Cap1, Cap2, Cap3) override
' calculated ones at fixed points, and the order of those overrides decides whether 51 or 51A
' survives.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports CapaNegocio
Imports MinetraCore
Imports MinetraLogic
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_JALDETRO
    Implements I_FORMULARIO
    ''' <summary>
    ''' Uses one of two bases. At month end, or once the month's days are covered, the base is the
    ''' month-to-date taxable income. Otherwise the base is the current period's income scaled to
    ''' DiasProyecta days, and the tax and credit are scaled back to the period's days. After IMP1
    ''' and CRED, a month-end step may move a negative IMP1 into concept 800, or it may zero the
    ''' results.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try
            oTRABAJADOR = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oMANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim v_LimiteInferior, v_CuotaFija As Double
            Dim v_TasaSobreExcRemuneraciones As Double
            Dim v_ISR_IngresosEsperadoMes As Double
            Dim v_SueldoDiario As Double
            Dim v_SueldoDiarioIntegrado As Double
            Dim v_Dias As Integer
            Dim v_DiasProyectados As Double
            Dim v_total, v_totalsinper, v_totalaux, v_total1 As Double
            Dim v_diasperiodmensual, v_diasmensual As Integer
            Dim v_diasmes As Integer
            Dim v_texto As String
            Dim v_perc, v_i1, v_prov, v_50, v_99 As Double
            Dim v_sub, v_51, v_proyecto, v_cred, v_isrnormal As Double
            Dim v_count As Integer
            Dim v_fechai, v_fechaf As Date
            Dim v_aplisr As Boolean
            Dim v_dias_invertx As Double

            ' Obtiene los Parámetros Generales del Periodo de Cálculo

            v_DiasProyectados = gPARAMS02.DiasProyecta  'Dias Proyectados Mes
            v_Dias = oPERIODO.Dias

            ' Counts the days a full month of periods covers. A Categoria starting with "S" counts
            ' 7 days per sequence, so 4 sequences give 28; any other Categoria counts 15 per
            ' sequence, so 2 give 30.
            v_diasperiodmensual = IIf(Mid(oPERIODO.Categoria, 1, 1) = "S", 7 * oPERIODO.SecuenciasMes, 15 * oPERIODO.SecuenciasMes)

            If Mid(oPERIODO.Categoria, 1, 1) = "S" Then
                v_Dias = v_Dias + 1
            End If


            ' Gives the days of the current period that count toward the projection: the day
            ' concepts are added, and absences (DAUS) and incapacities (DINCAP) are subtracted.
            ' The projection branch divides by this value, so it must be positive.
            v_proyecto = oCONCEPTOS.Item("DVIG").Total + oCONCEPTOS.Item("DPEND").Total + oCONCEPTOS.Item("DVAC").Total + oCONCEPTOS.Item("DIASC").Total + oCONCEPTOS.Item("SEPD").Total + oCONCEPTOS.Item("DFXV").Total + oCONCEPTOS.Item("DIASX").Total
            v_proyecto = v_proyecto - oCONCEPTOS.Item("DAUS").Total
            v_proyecto = v_proyecto - oCONCEPTOS.Item("DINCAP").Total

            ' Gives the same day total for the earlier periods of the month, taken from
            ' AcumuladoMensual in the second collection. Adding it to v_proyecto shows whether the
            ' month's days are already covered.
            v_dias_invertx = oMANUALES.Item("DVIG").AcumuladoMensual + oMANUALES.Item("DPEND").AcumuladoMensual + oMANUALES.Item("DVAC").AcumuladoMensual + oMANUALES.Item("DIASC").AcumuladoMensual + oMANUALES.Item("SEPD").AcumuladoMensual + oMANUALES.Item("DFXV").AcumuladoMensual + oMANUALES.Item("DIASX").AcumuladoMensual
            v_dias_invertx = v_dias_invertx - oMANUALES.Item("DAUS").AcumuladoMensual
            v_dias_invertx = v_dias_invertx - oMANUALES.Item("DINCAP").AcumuladoMensual

            ' Clears every output first. If the guard below fails, or if the net is exactly zero,
            ' 51 and 51A then stay at zero instead of keeping values from an earlier run.
            oCONCEPTOS.Item("IMP1").Total = 0
            oCONCEPTOS.Item("SUBS").Total = 0
            oCONCEPTOS.Item("CRED").Total = 0
            oCONCEPTOS.Item("51").Total = 0
            oCONCEPTOS.Item("51A").Total = 0

            ' Tax and credit are computed only when there is positive income in PGR1 and positive
            ' projected days; otherwise IMP1, SUBS and CRED end at zero, so the net is zero.
            If oCONCEPTOS.Item("PGR1").Total > 0 And v_proyecto > 0 Then

                ' At month end the base is the whole month's taxable income: PGR1 and PSGR for
                ' this period plus their month-to-date accumulations.
                If oPERIODO.IsMesFin Then
                    v_ISR_IngresosEsperadoMes = IIf(v_proyecto > 0, oMANUALES.Item("PGR1").AcumuladoMensual + oCONCEPTOS.Item("PGR1").Total + oCONCEPTOS.Item("PSGR").Total + oMANUALES.Item("PSGR").AcumuladoMensual, 0)
                Else
                    ' If this period's days plus the days already accumulated exceed the month's
                    ' period days (for example 8 + 21 > 28), the same accumulated monthly base is
                    ' used as at month end.
                    If v_proyecto + v_dias_invertx > v_diasperiodmensual Then
                        v_ISR_IngresosEsperadoMes = oCONCEPTOS.Item("PGR1").Total + oMANUALES.Item("PGR1").AcumuladoMensual + oCONCEPTOS.Item("PSGR").Total + oMANUALES.Item("PSGR").AcumuladoMensual
                    Else
                        ' Otherwise the period income is turned into a monthly figure by its daily
                        ' rate. For example, 3500 over 7 days with DiasProyecta 30.4 gives 3500 /
                        ' 7 * 30.4 = 15200.
                        v_ISR_IngresosEsperadoMes = IIf(v_proyecto > 0, ((oCONCEPTOS.Item("PGR1").Total + oCONCEPTOS.Item("PSGR").Total) / v_proyecto) * v_DiasProyectados, 0) ' No encuentro este concepto, total concepto y total anual (54 y 361)
                    End If
                End If ' FIN IsMesFin

                ' A nonzero captured amount replaces the projection; Cap1 wins over Cap2, and Cap2
                ' over Cap3. It also overwrites PGR1.Total in the collection, so later formulas
                ' see the captured income.
                If oCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                    oCONCEPTOS.Item("PGR1").Total = oCONCEPTOS.Item("PGR1").Cap1
                    v_ISR_IngresosEsperadoMes = oCONCEPTOS.Item("PGR1").Total
                ElseIf oCONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                    oCONCEPTOS.Item("PGR1").Total = oCONCEPTOS.Item("PGR1").Cap2
                    v_ISR_IngresosEsperadoMes = oCONCEPTOS.Item("PGR1").Total
                ElseIf oCONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                    oCONCEPTOS.Item("PGR1").Total = oCONCEPTOS.Item("PGR1").Cap3
                    v_ISR_IngresosEsperadoMes = oCONCEPTOS.Item("PGR1").Total
                End If

                'Obtiene tabla de impuestos Tablas 113,114,115
                Dim oTABLA_ISR113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(v_ISR_IngresosEsperadoMes)
                Dim oTABLA_ISR114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(v_ISR_IngresosEsperadoMes)
                Dim oTABLA_ISR115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(v_ISR_IngresosEsperadoMes)

                ' Tax for the base uses the row that table 113 returns: the excess over
                ' LimiteInferior times Excedente percent, plus CuotaFija. For example, base 10000,
                ' limit 8000, 20 percent and fixed 500 give 2000 * 0.20 + 500 = 900.
                v_LimiteInferior = oTABLA_ISR113.LimiteInferior
                v_CuotaFija = oTABLA_ISR113.CuotaFija
                v_TasaSobreExcRemuneraciones = oTABLA_ISR113.Excedente / 100

                v_ISR_IngresosEsperadoMes = ((v_ISR_IngresosEsperadoMes - v_LimiteInferior) * v_TasaSobreExcRemuneraciones) + v_CuotaFija

                ' The tax follows the same branch as the base. On a monthly base, the IMP1 already
                ' accumulated this month is subtracted, so only the difference is withheld now. On
                ' a projected base, the monthly tax is scaled back to the period's days; for
                ' example, 900 / 30 * 7 = 210.
                If oPERIODO.IsMesFin Then
                    v_ISR_IngresosEsperadoMes = v_ISR_IngresosEsperadoMes - oMANUALES.Item("IMP1").AcumuladoMensual
                Else
                    If v_proyecto + v_dias_invertx > v_diasperiodmensual Then
                        v_ISR_IngresosEsperadoMes = v_ISR_IngresosEsperadoMes - oMANUALES.Item("IMP1").AcumuladoMensual
                    Else
                        v_ISR_IngresosEsperadoMes = (v_ISR_IngresosEsperadoMes / v_DiasProyectados) * v_proyecto ' No encuentro este concepto, total concepto y total anual (54 y 361)
                    End If
                End If

                ' The captured IMP1 (only Cap1) is applied before the net is taken, so it flows
                ' into 51 and 51A.
                oCONCEPTOS.Item("IMP1").Total = v_ISR_IngresosEsperadoMes

                If oCONCEPTOS.Item("IMP1").Capturado Then oCONCEPTOS.Item("IMP1").Total = oCONCEPTOS.Item("IMP1").Cap1

                ' Calculo concepto cred (42) - Subsidio para el empleo

                oCONCEPTOS.Item("SUBS").Total = 0

                ' The credit is the CuotaFija from table 115 for the same base. Its month-to-date
                ' subtraction and its day scaling follow the same three branches as the tax above.
                v_CuotaFija = oTABLA_ISR115.CuotaFija

                If oPERIODO.IsMesFin Then
                    v_CuotaFija = v_CuotaFija - oMANUALES.Item("CRED").AcumuladoMensual
                Else
                    If v_proyecto + v_dias_invertx > v_diasperiodmensual Then
                        v_CuotaFija = v_CuotaFija - oMANUALES.Item("CRED").AcumuladoMensual
                    Else
                        v_CuotaFija = (v_CuotaFija / v_DiasProyectados) * v_proyecto
                    End If
                End If

                ' A captured CRED (Cap1) is applied before the net, so it also changes 51 or 51A.
                oCONCEPTOS.Item("CRED").Total = v_CuotaFija

                If oCONCEPTOS.Item("CRED").Capturado Then oCONCEPTOS.Item("CRED").Total = oCONCEPTOS.Item("CRED").Cap1

            Else
                oCONCEPTOS.Item("IMP1").Total = 0
                oCONCEPTOS.Item("SUBS").Total = 0
                oCONCEPTOS.Item("CRED").Total = 0
            End If ' FIN CALCULO DE ISR

            Dim v_diferenciaisr As Double
            ' The net of tax minus credit goes to 51 when positive and to 51A, kept negative, when
            ' negative. When it is exactly zero, both stay at the zero set above.
            v_diferenciaisr = oCONCEPTOS.Item("IMP1").Total - oCONCEPTOS.Item("CRED").Total

            If v_diferenciaisr > 0 Then
                oCONCEPTOS.Item("51").Total = v_diferenciaisr
                oCONCEPTOS.Item("51A").Total = 0
            ElseIf v_diferenciaisr < 0 Then
                oCONCEPTOS.Item("51").Total = 0
                oCONCEPTOS.Item("51A").Total = v_diferenciaisr
            End If

            ' A month-end correction for periods with positive PERC. dm is the number of calendar
            ' days in FechaInicial's month, for example 31 for a 31-day month.
            If oPERIODO.IsMesFin And oCONCEPTOS.Item("PERC").Total > 0 Then
                Dim dm As Integer = System.DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
                Dim v_diastrab As Double
                v_diastrab = 0
                ' Counts the month's worked days from the current values and the accumulated
                ' values. Absences and incapacities are subtracted as absolute values, so a
                ' negative DINCAP still reduces the count. DIASC, DFXV and DIASX are not part of
                ' this count.
                v_diastrab = v_diastrab + oCONCEPTOS.Item("DVIG").Total + oCONCEPTOS.Item("SEPD").Total + oCONCEPTOS.Item("DPEND").Total + oCONCEPTOS.Item("DVAC").Total
                v_diastrab = v_diastrab - (oCONCEPTOS.Item("DAUS").Total + IIf(oCONCEPTOS.Item("DINCAP").Total < 0, oCONCEPTOS.Item("DINCAP").Total * -1, oCONCEPTOS.Item("DINCAP").Total))
                v_diastrab = v_diastrab + oMANUALES.Item("DVIG").AcumuladoMensual + oMANUALES.Item("SEPD").AcumuladoMensual + oMANUALES.Item("DPEND").AcumuladoMensual + oMANUALES.Item("DVAC").AcumuladoMensual
                v_diastrab = v_diastrab - (oMANUALES.Item("DAUS").AcumuladoMensual + IIf(oMANUALES.Item("DINCAP").AcumuladoMensual < 0, oMANUALES.Item("DINCAP").AcumuladoMensual * -1, oMANUALES.Item("DINCAP").AcumuladoMensual))
                ' When the worker allows the refund and the month's tax came out negative, the
                ' refund goes to 800 as a positive amount. 51A becomes the credit prorated by
                ' worked days. For example, CRED 300, dm 30 and 15 days give -150.
                If oTRABAJADOR.Aplica_Dev_ISR And oCONCEPTOS.Item("IMP1").Total < 0 Then
                    oCONCEPTOS.Item("800").Total = oCONCEPTOS.Item("IMP1").Total * -1
                    oCONCEPTOS.Item("51").Total = 0
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("CRED").Total / dm * v_diastrab * -1
                    If oCONCEPTOS.Item("PERC").Total <= 0 Then
                        oCONCEPTOS.Item("IMP1").Total = 0
                        oCONCEPTOS.Item("CRED").Total = 0
                        oCONCEPTOS.Item("800").Total = 0
                    End If
                ElseIf Not oTRABAJADOR.Aplica_Dev_ISR And oCONCEPTOS.Item("IMP1").Total < 0 Then
                    oCONCEPTOS.Item("IMP1").Total = 0
                    oCONCEPTOS.Item("CRED").Total = 0
                    oCONCEPTOS.Item("51").Total = 0
                    oCONCEPTOS.Item("51A").Total = 0
                End If
            End If

            ' Asignar la Compensacion Capturada en caso de que exista
            If oCONCEPTOS.Item("51").Capturado Then
                oCONCEPTOS.Item("51A").Total = 0
                If oCONCEPTOS.Item("51").Cap1 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap1
                ElseIf oCONCEPTOS.Item("51").Cap2 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap2
                ElseIf oCONCEPTOS.Item("51").Cap3 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap3
                End If
            End If
            ' Asignar la Devolucion ISR Capturada en caso de que exista
            If oCONCEPTOS.Item("51A").Capturado Then
                oCONCEPTOS.Item("51").Total = 0
                If oCONCEPTOS.Item("51A").Cap1 <> 0 Then
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap1
                ElseIf oCONCEPTOS.Item("51A").Cap2 <> 0 Then
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap2
                ElseIf oCONCEPTOS.Item("51A").Cap3 <> 0 Then
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap3
                End If
            End If
        Catch ex As Exception
            ' Any exception is shown with the worker's Clave. Values already written to the
            ' collection before the failure remain.
            MessageBox.Show("d_51_ISR_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    '2018-08-27- SUBSIDIO ISPT PARA  PROYECCION MENSUAL
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        ' Projects the month's income by adding the daily salary for the month's remaining periods
        ' to the income paid so far. This method does not clear the output concepts first, so a
        ' zero net leaves 51 and 51A as they were. At month end the net is prorated by the month's
        ' days.
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try
            oTRABAJADOR = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oMANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim v_LimiteInferior, v_CuotaFija As Double
            Dim v_TasaSobreExcRemuneraciones As Double
            Dim v_ISR_IngresosEsperadoMes As Double
            Dim v_SueldoDiario As Double
            Dim v_SueldoDiarioIntegrado As Double
            Dim v_Dias As Double
            Dim v_DiasProyectados As Double
            Dim v_total, v_totalsinper, v_totalaux, v_total1 As Double
            Dim v_diasperiodo As Integer
            Dim v_i1, v_51, v_subsantes As Double
            Dim v_semanal As Integer
            Dim dsp As Double
            Dim oTABLA_ISR113 As CLS_TABLAS_IMPUESTOS
            Dim oTABLA_ISR115 As CLS_TABLAS_IMPUESTOS
            ' Counts the periods left in the month, including the current one. For example,
            ' SecuenciasMes 4 and SecuenciaActual 2 give 3. If SecuenciaActual is past the month,
            ' the count is held at 1.
            Dim sinmensual As Integer = oPERIODO.SecuenciasMes - oPERIODO.SecuenciaActual + 1
            Dim dias1 As Integer
            Dim dias2 As Integer
            Dim dias3 As Integer
            Dim diasper As Integer
            Dim diasabs As Integer

            ' Obtiene los Parámetros Generales del Periodo de Cálculo
            dias1 = oCONCEPTOS.Item("DVIG").Total + oCONCEPTOS.Item("SEPD").Total + oCONCEPTOS.Item("DVAC").Total
            dias2 = dias1 + oMANUALES.Item("DVIG").AcumuladoMensual + oMANUALES.Item("SEPD").AcumuladoMensual + oMANUALES.Item("DVAC").AcumuladoMensual

            If sinmensual <= 0 Then sinmensual = 1

            ' Sets the days per period: 7 only when Categoria equals "SEMANAL" exactly, otherwise
            ' 15. For TipoNomina "6" it is the current period's own days, dias1.
            If oPERIODO.TipoNomina.ToString.Trim <> "6" Then
                v_semanal = IIf(oPERIODO.Categoria = "SEMANAL", 7, 15)
            Else
                v_semanal = dias1
            End If

            ' Gives the days still to come after this period, which are zero at month end. With 3
            ' periods left, weekly: 3 * 7 - 7 = 14.
            diasabs = IIf(oPERIODO.IsMesFin, 0, sinmensual * v_semanal)

            If diasabs > 0 Then
                diasabs = diasabs - v_semanal
            End If

            ' Gives the month's total period days used for month-end prorating; for example, 4
            ' weekly sequences give 28.
            diasper = oPERIODO.SecuenciasMes * IIf(oPERIODO.Categoria = "SEMANAL", 7, 15)

            ' CALCULO 54 CONCEPTO INDICADO 
            If oCONCEPTOS.Item("PGR1").Capturado Then
                oCONCEPTOS.Item("PGR1").Total = oCONCEPTOS.Item("PGR1").Cap1
                dsp = oCONCEPTOS.Item("PGR1").Total
            Else
                dsp = oCONCEPTOS.Item("PGR1").Total + oMANUALES.Item("PGR1").AcumuladoMensual + (oTRABAJADOR.SueldoDiario * diasabs)
            End If

            ' IMPUESTOS CONCEPTOS 42 Y 71
            If oCONCEPTOS.Item("PGR1").Total > 0 Then
                oTABLA_ISR113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dsp)
                Dim oTABLA_SUBS114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dsp)
                oTABLA_ISR115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dsp)

                ' IMPUESTOS IMP1 (43)  ISR, Fórmula (38) - (44) 
                If oCONCEPTOS.Item("IMP1").Capturado Then
                    oCONCEPTOS.Item("IMP1").Total = oCONCEPTOS.Item("IMP1").Cap1
                Else
                    v_LimiteInferior = oTABLA_ISR113.LimiteInferior
                    v_CuotaFija = oTABLA_ISR113.CuotaFija
                    v_TasaSobreExcRemuneraciones = oTABLA_ISR113.Excedente / 100

                    v_ISR_IngresosEsperadoMes = ((dsp - v_LimiteInferior) * v_TasaSobreExcRemuneraciones) + v_CuotaFija
                    oCONCEPTOS.Item("IMP1").Total = v_ISR_IngresosEsperadoMes - oMANUALES.Item("IMP1").AcumuladoMensual
                End If

                'SUBS
                If oCONCEPTOS.Item("CRED").Capturado Then
                    oCONCEPTOS.Item("CRED").Total = oCONCEPTOS.Item("CRED").Cap1
                Else
                    v_CuotaFija = oTABLA_ISR115.CuotaFija
                    oCONCEPTOS.Item("CRED").Total = v_CuotaFija - oMANUALES.Item("CRED").AcumuladoMensual
                End If
            Else
                oCONCEPTOS.Item("IMP1").Total = 0
                oCONCEPTOS.Item("CRED").Total = 0
                oCONCEPTOS.Item("SUBS").Total = 0
            End If

            ' A positive net goes to 51 and a negative net to 51A. At exactly zero, neither is
            ' written.
            Dim v_IMPCAL As Double = oCONCEPTOS.Item("IMP1").Total - oCONCEPTOS.Item("CRED").Total

            If v_IMPCAL > 0 Then
                ' Before month end, 51 is the net minus the 51A accumulated this month. At month
                ' end, that amount is prorated by the days worked minus absences. For example, 800
                ' / 28 * (28 - 2) is about 742.86.
                If Not oPERIODO.IsMesFin Then
                    oCONCEPTOS.Item("51").Total = v_IMPCAL - oMANUALES.Item("51A").AcumuladoMensual
                Else
                    oCONCEPTOS.Item("51").Total = ((v_IMPCAL - oMANUALES.Item("51A").AcumuladoMensual) / diasper) * (dias2 - oCONCEPTOS.Item("DAUS").Total)
                End If

                oCONCEPTOS.Item("51A").Total = 0

            ElseIf v_IMPCAL < 0 Then
                If Not oPERIODO.IsMesFin Then
                    If oPERIODO.TipoNomina.ToString.Trim <> "6" Then
                        oCONCEPTOS.Item("51A").Total = v_IMPCAL
                    Else
                        ' Type "6" prorates by the current days minus absences. A dias1 of zero
                        ' keeps the net unprorated.
                        If dias1 <> 0 Then
                            oCONCEPTOS.Item("51A").Total = (v_IMPCAL / dias1) * (dias1 - oCONCEPTOS.Item("DAUS").Total)
                        Else
                            oCONCEPTOS.Item("51A").Total = v_IMPCAL
                        End If
                    End If
                Else
                    ' At month end a negative net is prorated the same way as a positive one, but
                    ' no accumulated 51 or 51A is subtracted.
                    oCONCEPTOS.Item("51A").Total = (v_IMPCAL / diasper) * (dias2 - oCONCEPTOS.Item("DAUS").Total)
                End If
                oCONCEPTOS.Item("51").Total = 0
            End If

            ' Asignar la Compensacion Capturada en caso de que exista
            If oCONCEPTOS.Item("51").Capturado Then
                If oCONCEPTOS.Item("51").Cap1 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap1
                ElseIf oCONCEPTOS.Item("51").Cap2 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap2
                ElseIf oCONCEPTOS.Item("51").Cap3 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap3
                End If
                oCONCEPTOS.Item("51A").Total = 0
            End If

            ' Asignar la Devolucion ISR Capturada en caso de que exista
            If oCONCEPTOS.Item("51A").Capturado Then
                If oCONCEPTOS.Item("51A").Cap1 <> 0 Then
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap1
                ElseIf oCONCEPTOS.Item("51A").Cap2 <> 0 Then
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap2
                ElseIf oCONCEPTOS.Item("51A").Cap3 <> 0 Then
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap3
                End If
                oCONCEPTOS.Item("51").Total = 0
            End If

        Catch ex As Exception
            ' The exception message names this formula and the worker's Clave; writes made before
            ' the failure remain.
            MessageBox.Show("d_51_ISPT_Proyecta (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Passes all five arguments, including Operacion, straight to CalculaISRNominaIncisoCMixto.
    ''' Its own handler shows the error with the formula's name only, without the worker's Clave.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal Operacion As String) As Object

        Try
            Call CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try

    End Function
    '2018-09-12

    Public Overridable Function d_51_ISPT_ProyectaDiasFijos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        ' Works only from the current period's values, with no month-to-date accumulations: it
        ' projects the period income to DiasProyecta days, computes tax and credit, and scales
        ' both back to the period's days.
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try
            oTRABAJADOR = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim v_LimiteInferior, v_CuotaFija As Double
            Dim v_TasaSobreExcRemuneraciones As Double
            Dim v_ISR_IngresosEsperadoMes As Double
            Dim v_SueldoDiario As Double
            Dim v_SueldoDiarioIntegrado As Double
            Dim v_Dias As Double
            Dim v_DiasProyectados As Double
            Dim v_total, v_totalsinper, v_totalaux, v_total1 As Double
            Dim v_diasperiodo As Integer

            Dim v_i1, v_51 As Double
            Dim dsp As Double
            Dim v_diasvig As Double
            ' Obtiene los Parámetros Generales del Periodo de Cálculo
            v_DiasProyectados = gPARAMS02.DiasProyecta  'Dias Proyectados Mes
            Dim oTABLA_ISR113 As CLS_TABLAS_IMPUESTOS
            Dim oTABLA_ISR115 As CLS_TABLAS_IMPUESTOS
            Dim v_proyecto As Double
            Dim dircc As Double

            ' Counts the projected days from six day concepts (DIASX is not included). Only DAUS
            ' is subtracted; incapacities are not.
            v_diasvig = oCONCEPTOS.Item("DVIG").Total + oCONCEPTOS.Item("DPEND").Total + oCONCEPTOS.Item("DVAC").Total + oCONCEPTOS.Item("DIASC").Total + oCONCEPTOS.Item("SEPD").Total + oCONCEPTOS.Item("DFXV").Total

            v_proyecto = v_diasvig
            v_proyecto = v_proyecto - oCONCEPTOS.Item("DAUS").Total

            ' CALCULO 54 CONCEPTO INDICADO 

            If oCONCEPTOS.Item("PGR1").Total > 0 Then
                'CONCEPTO INDICADO (54) ISR
                dsp = IIf(v_proyecto > 0, oCONCEPTOS.Item("PGR1").Total / v_proyecto * v_DiasProyectados, 0) ' No encuentro este concepto, total concepto y total anual (54 y 361)

                ' The projected base comes from the line above: the daily rate times DiasProyecta,
                ' or 0 when v_proyecto is not positive. A nonzero captured PGR1 replaces that base
                ' in the order Cap1, Cap2, Cap3.
                If oCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                    oCONCEPTOS.Item("PGR1").Total = oCONCEPTOS.Item("PGR1").Cap1
                    dsp = oCONCEPTOS.Item("PGR1").Total
                ElseIf oConceptos.Item("PGR1").Cap2 <> 0 Then
                    oConceptos.Item("PGR1").Total = oConceptos.Item("PGR1").Cap2
                    dsp = oConceptos.Item("PGR1").Total
                ElseIf oConceptos.Item("PGR1").Cap3 <> 0 Then
                    oConceptos.Item("PGR1").Total = oConceptos.Item("PGR1").Cap3
                    dsp = oConceptos.Item("PGR1").Total
                End If

                ' IMPUESTOS IMP1 (43)  ISR, Fórmula (38) - (44) 
                oTABLA_ISR113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dsp)
                Dim oTABLA_SUBS114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dsp)
                oTABLA_ISR115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dsp)

                ' Tax on the base from table 113's row is computed the same way as in the other
                ' formulas. It is then scaled back to the period: with DiasProyecta 30 and 7 days,
                ' 900 becomes 210. A v_proyecto of 0 makes the scaled tax 0.
                v_LimiteInferior = oTABLA_ISR113.LimiteInferior
                v_CuotaFija = oTABLA_ISR113.CuotaFija
                v_TasaSobreExcRemuneraciones = oTABLA_ISR113.Excedente / 100

                v_ISR_IngresosEsperadoMes = ((dsp - v_LimiteInferior) * v_TasaSobreExcRemuneraciones) + v_CuotaFija

                v_ISR_IngresosEsperadoMes = (v_ISR_IngresosEsperadoMes / v_DiasProyectados) * v_proyecto ' No encuentro este concepto, total concepto y total anual (54 y 361)

                oCONCEPTOS.Item("IMP1").Total = v_ISR_IngresosEsperadoMes

                ' IMP1 is overridden by its first nonzero Cap only when it is marked Capturado.
                If oCONCEPTOS.Item("IMP1").Capturado Then
                    If oCONCEPTOS.Item("IMP1").Cap1 <> 0 Then
                        oCONCEPTOS.Item("IMP1").Total = oCONCEPTOS.Item("IMP1").Cap1
                    ElseIf oCONCEPTOS.Item("IMP1").Cap2 <> 0 Then
                        oCONCEPTOS.Item("IMP1").Total = oCONCEPTOS.Item("IMP1").Cap2
                    ElseIf oCONCEPTOS.Item("IMP1").Cap3 <> 0 Then
                        oCONCEPTOS.Item("IMP1").Total = oCONCEPTOS.Item("IMP1").Cap3
                    End If
                End If
                'SUBS 71
                oCONCEPTOS.Item("SUBS").Total = 0
                v_CuotaFija = oTABLA_ISR115.CuotaFija
                v_CuotaFija = (v_CuotaFija / v_DiasProyectados) * v_proyecto

                oCONCEPTOS.Item("CRED").Total = v_CuotaFija
                ' CRED takes any nonzero Cap even when Capturado is not set, so a stored Cap
                ' always wins over the scaled table-115 amount.
                If oCONCEPTOS.Item("CRED").Cap1 <> 0 Then
                    oCONCEPTOS.Item("CRED").Total = oCONCEPTOS.Item("CRED").Cap1
                ElseIf oCONCEPTOS.Item("CRED").Cap2 <> 0 Then
                    oCONCEPTOS.Item("CRED").Total = oCONCEPTOS.Item("CRED").Cap2
                ElseIf oCONCEPTOS.Item("CRED").Cap3 <> 0 Then
                    oCONCEPTOS.Item("CRED").Total = oCONCEPTOS.Item("CRED").Cap3
                End If
            Else
                oCONCEPTOS.Item("IMP1").Total = 0
                oCONCEPTOS.Item("SUBS").Total = 0
                oCONCEPTOS.Item("CRED").Total = 0
            End If

            ' SUBS is zero in both branches above, so this is IMP1 minus CRED. A zero result
            ' writes neither 51 nor 51A.
            dircc = oCONCEPTOS.Item("IMP1").Total - (oCONCEPTOS.Item("SUBS").Total + oCONCEPTOS.Item("CRED").Total)

            If dircc > 0 Then
                oCONCEPTOS.Item("51").Total = dircc
                oCONCEPTOS.Item("51A").Total = 0
            ElseIf dircc < 0 Then
                oCONCEPTOS.Item("51").Total = 0
                oCONCEPTOS.Item("51A").Total = dircc
            End If

            ' Asignar la Compensacion Capturada en caso de que exista
            If oCONCEPTOS.Item("51").Capturado Then
                oCONCEPTOS.Item("51A").Total = 0
                If oCONCEPTOS.Item("51").Cap1 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap1
                ElseIf oCONCEPTOS.Item("51").Cap2 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap2
                ElseIf oCONCEPTOS.Item("51").Cap3 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap3
                End If
            End If
            ' Asignar la Devolucion ISR Capturada en caso de que exista
            If oCONCEPTOS.Item("51A").Capturado Then
                oCONCEPTOS.Item("51").Total = 0
                If oCONCEPTOS.Item("51A").Cap1 <> 0 Then
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap1
                ElseIf oCONCEPTOS.Item("51A").Cap2 <> 0 Then
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap2
                ElseIf oCONCEPTOS.Item("51A").Cap3 <> 0 Then
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap3
                End If
            End If

        Catch ex As Exception
            ' The error is shown with the worker's Clave; values already written remain in the
            ' collection.
            MessageBox.Show("d_51_ISPT_ProyectaDiasFijos (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    '2018-10-11

    Public Overridable Function d_51_ISPT_ProporcionInversa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        ' Computes tax and credit twice before month end: once on a projected monthly income and
        ' once on the income actually paid so far. It keeps the difference of each, so this period
        ' carries the tax the projection adds. At month end the month-to-date amounts are
        ' subtracted instead.
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try
            oTRABAJADOR = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oMANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim v_LimiteInferior, v_CuotaFija As Double
            Dim v_TasaSobreExcRemuneraciones As Double
            Dim v_ISR_IngresosEsperadoMes As Double
            Dim v_SueldoDiario As Double
            Dim v_SueldoDiarioIntegrado As Double
            Dim v_Dias As Double
            Dim v_DiasProyectados As Double
            Dim v_total, v_totalsinper, v_totalaux, v_total1 As Double
            Dim v_diasperiodo As Integer
            Dim v_subsantes, v_51 As Double
            Dim v_semanal As Integer
            Dim dsp As Double
            Dim v_genero, v_impante, v_isrdifimp As Double
            Dim basegv114, cuotafija114, isrante114, isrante100, isrdif114, isrdif As Double
            Dim isrnormal As Double
            Dim v_cretante, v_cretnormal, v_cretdif As Double
            Dim oTABLA_ISR113 As CLS_TABLAS_IMPUESTOS
            Dim oTABLA_ISR115 As CLS_TABLAS_IMPUESTOS
            Dim sinmensual As Integer = oPERIODO.SecuenciasMes - oPERIODO.SecuenciaActual + 1
            Dim dias1 As Integer
            Dim dias2, dias3 As Integer
            Dim diasper As Integer
            Dim diasabs As Integer
            Dim v_grabag As Integer
            Dim v_prima_d As Double
            Dim v_pgro, v_pagan As Double
            Dim v_cumple_re As Boolean
            ' dias1 counts this period's days, dias2 adds the month-to-date days, and dias3 holds
            ' the month-to-date days alone. A dias3 of zero later marks a month with no earlier
            ' periods.
            dias1 = oCONCEPTOS.Item("DVIG").Total + oCONCEPTOS.Item("SEPD").Total + oCONCEPTOS.Item("DVAC").Total
            dias2 = dias1 + oMANUALES.Item("DVIG").AcumuladoMensual + oMANUALES.Item("SEPD").AcumuladoMensual + oMANUALES.Item("DVAC").AcumuladoMensual
            dias3 = oMANUALES.Item("DVIG").AcumuladoMensual + oMANUALES.Item("SEPD").AcumuladoMensual + oMANUALES.Item("DVAC").AcumuladoMensual

            If sinmensual <= 0 Then sinmensual = 1

            ' Unlike d_51_ISPT_Proyecta, diasabs here keeps the current period in the count. With
            ' 3 periods left, weekly, it is 21.
            v_semanal = IIf(oPERIODO.Categoria = "SEMANAL", 7, 15)
            diasabs = IIf(oPERIODO.IsMesFin = True, 0, sinmensual * v_semanal)
            diasper = oPERIODO.SecuenciasMes * v_semanal
            ' Obtiene los Parámetros Generales del Periodo de Cálculo

            ' CALCULO 54 CONCEPTO INDICADO 
            v_pgro = oCONCEPTOS.Item("PGR1").Total + oMANUALES.Item("PGR1").AcumuladoMensual + (oTRABAJADOR.SueldoDiario * diasabs)

            ' v_pgro is the projected monthly income, and v_pagan is the income paid so far, this
            ' period included. For example, 3500 + 3500 + 500 * 21 = 17500, against 7000 paid.
            v_pagan = oCONCEPTOS.Item("PGR1").Total + oMANUALES.Item("PGR1").AcumuladoMensual
            Dim v_dias_invertx, v_dinicob As Integer
            Dim v_cumple_trab As Boolean = False
            If oCONCEPTOS.Item("PGR1").Total > 0 Then

                ' IMPUESTOS CONCEPTOS 42 Y 71

                oTABLA_ISR113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(v_pgro)
                Dim oTABLA_SUBS114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(v_pgro)
                oTABLA_ISR115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(v_pgro)

                v_LimiteInferior = oTABLA_ISR113.LimiteInferior
                v_CuotaFija = oTABLA_ISR113.CuotaFija
                v_TasaSobreExcRemuneraciones = oTABLA_ISR113.Excedente / 100

                ' Tax on the projected income uses table 113's row: the excess times the rate,
                ' plus CuotaFija.
                v_ISR_IngresosEsperadoMes = ((v_pgro - v_LimiteInferior) * v_TasaSobreExcRemuneraciones) + v_CuotaFija

                ' SUBS
                v_subsantes = oTABLA_ISR115.CuotaFija
                ' v_cumple_trab records whether the projected tax exceeds the projected credit. It
                ' later chooses the month-end branch for a negative net.
                isrante114 = v_ISR_IngresosEsperadoMes - v_subsantes
                v_dias_invertx = (oMANUALES.Item("IMP1").AcumuladoMensual <> 0)
                v_dinicob = (oMANUALES.Item("CRED").AcumuladoMensual <> 0)
                If isrante114 > 0 Then v_cumple_trab = True

                ' Before month end, IMP1 and CRED are each the projected amount minus the amount
                ' the tables give for the income paid so far; for example, a tax of 2000 projected
                ' against 600 paid gives 1400. At month end, the accumulated IMP1 and CRED are
                ' subtracted instead.
                If Not oPERIODO.IsMesFin Then
                    oTABLA_ISR113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(v_pagan)
                    Dim oTABLA_SUBS1142 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(v_pagan)
                    oTABLA_ISR115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(v_pagan)

                    v_LimiteInferior = oTABLA_ISR113.LimiteInferior
                    v_CuotaFija = oTABLA_ISR113.CuotaFija
                    v_TasaSobreExcRemuneraciones = oTABLA_ISR113.Excedente / 100

                    'ISR ANTERIOR 43 
                    isrante100 = ((v_pagan - v_LimiteInferior) * v_TasaSobreExcRemuneraciones) + v_CuotaFija

                    ' SUBS
                    v_cretante = oTABLA_ISR115.CuotaFija

                    isrnormal = v_ISR_IngresosEsperadoMes - isrante100
                    v_cretnormal = v_subsantes - v_cretante

                Else
                    isrnormal = v_ISR_IngresosEsperadoMes - oMANUALES.Item("IMP1").AcumuladoMensual
                    v_cretnormal = v_subsantes - oMANUALES.Item("CRED").AcumuladoMensual
                End If

                oCONCEPTOS.Item("IMP1").Total = isrnormal
                oCONCEPTOS.Item("CRED").Total = v_cretnormal
                oCONCEPTOS.Item("SUBS").Total = 0

                ' IMP1 takes its first nonzero Cap only when Capturado is set. CRED below takes
                ' any nonzero Cap without that check.
                If oCONCEPTOS.Item("IMP1").Capturado Then
                    If oCONCEPTOS.Item("IMP1").Cap1 <> 0 Then
                        oCONCEPTOS.Item("IMP1").Total = oCONCEPTOS.Item("IMP1").Cap1
                    ElseIf oCONCEPTOS.Item("IMP1").Cap2 <> 0 Then
                        oCONCEPTOS.Item("IMP1").Total = oCONCEPTOS.Item("IMP1").Cap2
                    ElseIf oCONCEPTOS.Item("IMP1").Cap3 <> 0 Then
                        oCONCEPTOS.Item("IMP1").Total = oCONCEPTOS.Item("IMP1").Cap3
                    End If
                End If

                If oCONCEPTOS.Item("CRED").Cap1 <> 0 Then
                    oCONCEPTOS.Item("CRED").Total = oCONCEPTOS.Item("CRED").Cap1
                ElseIf oCONCEPTOS.Item("CRED").Cap2 <> 0 Then
                    oCONCEPTOS.Item("CRED").Total = oCONCEPTOS.Item("CRED").Cap2
                ElseIf oCONCEPTOS.Item("CRED").Cap3 <> 0 Then
                    oCONCEPTOS.Item("CRED").Total = oCONCEPTOS.Item("CRED").Cap3
                End If
            Else
                oCONCEPTOS.Item("IMP1").Total = 0
                oCONCEPTOS.Item("CRED").Total = 0
                oCONCEPTOS.Item("SUBS").Total = 0
            End If

            ' With no earlier days in the month, tax and credit are prorated to this period's
            ' share of the month. For example, 1400 / 28 * 7 = 350.
            If dias3 = 0 Then
                oCONCEPTOS.Item("IMP1").Total = (oCONCEPTOS.Item("IMP1").Total / diasper) * dias1
                oCONCEPTOS.Item("CRED").Total = (oCONCEPTOS.Item("CRED").Total / diasper) * dias1
            End If

            Dim v_IMPCAL As Double = oCONCEPTOS.Item("IMP1").Total - oCONCEPTOS.Item("CRED").Total

            ' A positive net goes to 51. At month end (except TipoNomina "6"), the accumulated 51A
            ' is subtracted, unless both 51 and 51A already have month-to-date amounts. For type
            ' "6", the net is prorated by dias1 / diasper.
            If v_IMPCAL > 0 Then
                If oPERIODO.IsMesFin Then

                    If oPERIODO.TipoNomina.ToString.Trim <> "6" Then
                        If oMANUALES.Item("51").AcumuladoMensual <> 0 And oMANUALES.Item("51A").AcumuladoMensual <> 0 Then
                            v_IMPCAL = v_IMPCAL
                        Else
                            v_IMPCAL = v_IMPCAL - oMANUALES.Item("51A").AcumuladoMensual
                        End If
                    Else
                        v_IMPCAL = (v_IMPCAL / diasper) * dias1
                    End If

                End If
                oCONCEPTOS.Item("51").Total = v_IMPCAL
                oCONCEPTOS.Item("51A").Total = 0

            ElseIf v_IMPCAL < 0 Then
                If oPERIODO.IsMesFin Then
                    If v_cumple_trab Then
                        If oPERIODO.TipoNomina.ToString.Trim <> "6" Then
                            v_IMPCAL = v_IMPCAL
                        Else
                            v_IMPCAL = (v_IMPCAL / diasper) * dias1
                        End If
                    Else
                        If oPERIODO.TipoNomina.ToString.Trim <> "6" Then
                            If oMANUALES.Item("51").AcumuladoMensual <> 0 And oMANUALES.Item("51A").AcumuladoMensual <> 0 Then
                                v_IMPCAL = v_IMPCAL
                            Else
                                v_IMPCAL = v_IMPCAL - oMANUALES.Item("51").AcumuladoMensual
                            End If
                        Else
                            v_IMPCAL = v_IMPCAL - oMANUALES.Item("51").AcumuladoMensual
                            v_IMPCAL = (v_IMPCAL / diasper) * dias1
                        End If
                    End If
                End If
                oCONCEPTOS.Item("51").Total = 0
                oCONCEPTOS.Item("51A").Total = v_IMPCAL
            End If

            ' Asignar la Compensacion Capturada en caso de que exista
            If oCONCEPTOS.Item("51").Capturado Then
                If oCONCEPTOS.Item("51").Cap1 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap1
                ElseIf oCONCEPTOS.Item("51").Cap2 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap2
                ElseIf oCONCEPTOS.Item("51").Cap3 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap3
                End If
                oCONCEPTOS.Item("51A").Total = 0
            End If
            ' Asignar la Devolucion ISR Capturada en caso de que exista
            If oCONCEPTOS.Item("51A").Capturado Then
                If oCONCEPTOS.Item("51A").Cap1 <> 0 Then
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap1
                ElseIf oCONCEPTOS.Item("51A").Cap2 <> 0 Then
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap2
                ElseIf oCONCEPTOS.Item("51A").Cap3 <> 0 Then
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap3
                End If
                oCONCEPTOS.Item("51").Total = 0
            End If

            ' Asignar el ISR Calculado, Retencion ISR Capturada en caso de que exista
            If oCONCEPTOS.Item("IMP1").Capturado And oCONCEPTOS.Item("IMP1").Cap1 <> 0 Then
                oCONCEPTOS.Item("IMP1").Total = oCONCEPTOS.Item("IMP1").Cap1
            End If
            ' Asignar el CREDITO AL SALARIO CALCULADO Capturado en caso de que exista
            If oCONCEPTOS.Item("CRED").Capturado And oCONCEPTOS.Item("CRED").Cap1 <> 0 Then
                oCONCEPTOS.Item("CRED").Total = oCONCEPTOS.Item("CRED").Cap1
            End If

        Catch ex As Exception
            ' The error is shown with the worker's Clave; any results written before the failure
            ' stay in the collection.
            MessageBox.Show("d_51_ISPT_ProporcionInversa (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

End Class
End Namespace
