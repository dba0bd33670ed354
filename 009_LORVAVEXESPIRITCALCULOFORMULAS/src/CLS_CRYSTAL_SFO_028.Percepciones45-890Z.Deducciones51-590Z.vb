' Payroll concept formulas for one worker and one period, each reading day counts, salary and
' captured amounts, and writing results back as Total, Exento and Gravado on items of the concept
' collection, keyed by code. mCONCEPTOS holds the current period's concepts, and mANUALES supplies
' AcumuladoMensual values for figures already accumulated in the month; global parameters come
' from gPARAMS02. The perception methods (p_45, p_50, p_56B) add into the PSGR and PGR1
' accumulators, which d_51_ISPT_ and d_51_ISPT_Proyecta then use as their tax base, so those
' perceptions must run before the tax methods to be included. Every method catches its own
' exceptions and shows a message box instead of rethrowing, so a failure leaves whatever items
' were already written and lets the run continue. None of the functions sets a return value;
' results exist only in the collections.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_SFO_028
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept 45 from worked days, either from a captured amount or from company- and
    ''' category-specific rules, then splits it into exempt and taxable parts. The taxable excess is
    ''' added to PSGR, so this must run before the tax calculation.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' The leading-dot calls bind to the innermost With, so every bare .Item in this method
            ' reads mCONCEPTOS; the outer With blocks add nothing to those references.
            With mPERIODO
                With mTRABAJADOR
                    With mANUALES
                        With mCONCEPTOS
                            Dim lDias As Double
                            Dim lDiasA As Double
                            ' Period days are DVIG+DVAC+SEPD+DPEND minus (DAUS-DIASO), so DIASO
                            ' offsets absences. Example: DVIG 15, DAUS 2, DIASO 1, others 0 gives
                            ' 15-(2-1) = 14.
                            lDias = .Item("DVIG").Total + .Item("DVAC").Total + _
                                    .Item("SEPD").Total + .Item("DPEND").Total
                            lDias = lDias - (.Item("DAUS").Total - .Item("DIASO").Total)
                            ' A worker whose FechaIngreso falls inside the period has the count
                            ' replaced by inclusive calendar days from entry to period end, e.g.
                            ' entry on the 10th with the period ending on the 15th gives 6,
                            ' ignoring the concept-based count above.
                            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                                lDias = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, _
                                            mPERIODO.FechaFinal) + 1
                            End If

                            ' The same day formula over month-to-date accumulations; lDiasT
                            ' (period plus accumulated) is used by the month-end rules below.
                            lDiasA = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + _
                                    mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                            lDiasA = lDiasA - (mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASO").AcumuladoMensual)
                            Dim lDiasT As Double
                            lDiasT = lDias + lDiasA
                            Dim lImporte As Double, lTotal As Double, lExento As Double
                            Dim lDiasMes As Integer
                            ' Calendar days in the period's starting month (28 to 31), used to
                            ' prorate monthly fixed amounts.
                            lDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                            Dim lSalMinDf As Double
                            ' lSalMinDf is chosen by the string flag AplicaUma = "SI" and sets the
                            ' cap, while lSalMinEx is chosen by the boolean Exento_UMA and sets
                            ' the exempt limit, so the two can come from different parameters.
                            lSalMinDf = IIf(.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim lSalMinEx As Double
                            lSalMinEx = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim lExentoA As Double

                            Dim lTopeAnualExistente As Double
                            ' Cap on the computed amount: daily value times (15 + DPEND). Example:
                            ' daily value 100 and DPEND 0 gives 1500. The captured branch below is
                            ' not subject to this cap.
                            lTopeAnualExistente = lSalMinDf * (15 + .Item("DPEND").Total)

                            ' Exempt allowance is 30 daily values, reduced by exemption already
                            ' recorded in EX49 this month and floored at zero. Example: 30×100 =
                            ' 3000 minus 2000 accumulated leaves 1000; with 3500 accumulated it
                            ' becomes 0.
                            lExentoA = lSalMinEx * 30

                            lExento = lExentoA - mANUALES.Item("EX49").AcumuladoMensual
                            lExento = IIf(lExento <= 0, 0, lExento)
                            lTotal = 0.0#
                            ' Captured path: Cap1 is taken as the total (zero stays zero) and the
                            ' exempt part becomes the smaller of total and remaining allowance.
                            If .Item("45").Capturado Then
                                If .Item("45").Cap1 <> 0.0# Then
                                    lTotal = .Item("45").Cap1
                                Else
                                    lTotal = 0.0#
                                End If
                                If lTotal > lExento Then
                                    lExento = lExento
                                Else
                                    lExento = lTotal
                                End If
                            Else
                                ' Computed path. Within category "S" the checks below are separate
                                ' Ifs, not an ElseIf chain, so a company matching none of the
                                ' specific conditions (e.g. "009" with a TipoFactor other than SPB
                                ' or SNB, or "006" outside month end) keeps lTotal at 0.
                                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                    ' Companies other than the five listed use the general rule:
                                    ' daily salary × period days × the ValesDespensaSp factor.
                                    If mTRABAJADOR.ClaveCompania.Trim <> "009" And mTRABAJADOR.ClaveCompania.Trim <> "012" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "006" Then
                                        Dim lValesDespensaSp As Double
                                        lValesDespensaSp = gPARAMS02.ValesDespensaSp
                                        lTotal = mTRABAJADOR.SueldoDiario * lDias * lValesDespensaSp
                                    End If
                                    If mTRABAJADOR.ClaveCompania.Trim = "009" And mTRABAJADOR.TipoFactor.Trim = "SPB" Then
                                        ' Fixed monthly amount prorated by days: 135/30×14 = 63
                                        ' for 14 days in a 30-day month.
                                        lTotal = 135 / (lDiasMes) * (lDias)
                                    End If
                                    If mTRABAJADOR.ClaveCompania.Trim = "009" And mTRABAJADOR.TipoFactor.Trim = "SNB" Then
                                        lTotal = 350 / (lDiasMes) * (lDias)
                                    End If
                                    If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                                        ' Prorates the ValesDespensaSc parameter by the period's
                                        ' own Dias rather than calendar days, and adds DIASO back
                                        ' into the day count.
                                        lTotal = gPARAMS02.ValesDespensaSc / (mPERIODO.Dias) * (lDias + mCONCEPTOS.Item("DIASO").Total)
                                    End If
                                    If mTRABAJADOR.ClaveCompania.Trim = "006" And mPERIODO.IsMesFin Then
                                        ' At month end pays the remainder of 250 not yet
                                        ' accumulated in concept 45, prorated by total month days
                                        ' including DIASO from both the period and the
                                        ' accumulations.
                                        lTotal = (250 - mANUALES.Item("45").AcumuladoMensual) / (lDiasMes) * ((lDiasT) + (mCONCEPTOS.Item("DIASO").Total + mANUALES.Item("DIASO").AcumuladoMensual))
                                    End If
                                    ' The two TipoFactor rules differ at the boundary: at exactly
                                    ' 21 total days, SPA qualifies (>=) but SNA does not (>).
                                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And mTRABAJADOR.TipoFactor.Trim = "SPA" And lDiasT >= 21 Then
                                        lTotal = 440
                                    End If
                                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And mTRABAJADOR.TipoFactor.Trim = "SNA" And lDiasT > 21 Then
                                        lTotal = 470
                                    End If
                                    If mTRABAJADOR.ClaveCompania.Trim = "003" And mPERIODO.IsMesFin Then
                                        lTotal = 530 / (lDiasMes) * (lDiasT)
                                    End If
                                Else
                                    ' Outside category "S", every company except "009" uses daily
                                    ' salary × (days + DIASO) × ValesDespensaCp; "009" uses 8% of
                                    ' daily salary × days without DIASO.
                                    If mTRABAJADOR.ClaveCompania.Trim <> "009" Then
                                        Dim lValesDespensaCp As Double
                                        lValesDespensaCp = gPARAMS02.ValesDespensaCp
                                        lTotal = mTRABAJADOR.SueldoDiario * (lDias + mCONCEPTOS.Item("DIASO").Total) * lValesDespensaCp
                                    ElseIf mTRABAJADOR.ClaveCompania.Trim = "009" Then
                                        lTotal = CDbl(mTRABAJADOR.SueldoDiario) * CDbl(0.08) * CDbl(lDias)
                                    End If
                                End If
                                ' Applies the cap, then limits the exempt part to the capped total
                                ' so Exento never exceeds Total.
                                If lTotal > lTopeAnualExistente Then
                                    lTotal = lTopeAnualExistente
                                End If
                                If lTotal > lExento Then
                                    lExento = lExento
                                Else
                                    lExento = lTotal
                                End If
                            End If
                            ' Results are written only for a positive total; with zero or negative
                            ' the existing items, including PSGR, keep their earlier values. Items
                            ' 49 and EX49 receive the exempt part, and only the taxable excess
                            ' (Total - Exento) is added to PSGR.
                            If lTotal > 0.0# Then
                                .Item("45").Total = lTotal
                                .Item("45").Exento = lExento
                                .Item("49").Total = lExento
                                .Item("EX49").Total = lExento
                                .Item("PSGR").Total += .Item("45").Total - .Item("45").Exento
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45A as 10% of daily salary per worked day, or the captured Cap1, capped at
    ''' the daily value per day, and treats all of it as taxable. It does not add into PGR1 or PSGR.
    ''' </summary>
    Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mANUALES
                    With mPERIODO
                        With mCONCEPTOS
                            ' Reset first so that the item does not keep a previous run's value if
                            ' the later calculation fails partway.
                            .Item("45A").Total = 0.0#
                            ' Called on the worker before SueldoDiario is read below.
                            mTRABAJADOR.LoadKardexBasico()
                            Dim lDiasMes As Double

                            lDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                            Dim lDias As Double

                            lDias = .Item("DVIG").Total + .Item("DVAC").Total + _
                                    .Item("SEPD").Total + .Item("DPEND").Total
                            lDias = lDias - (.Item("DAUS").Total - .Item("DIASO").Total)

                            Dim lDiasA As Double

                            lDiasA = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + _
                                    mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                            ' Unlike p_45, this annual figure subtracts the sum of DAUS and DIASO
                            ' rather than their difference.
                            lDiasA = lDiasA - (mANUALES.Item("DAUS").AcumuladoMensual + mANUALES.Item("DIASO").AcumuladoMensual)
                            Dim lDiasT As Double
                            lDiasT = lDias + lDiasA
                            Dim lSalMin As Double

                            ' The cap is the daily value (UMA when AplicaUma = "SI") times period
                            ' days, e.g. 100×14 = 1400.
                            lSalMin = CDbl(IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * lDias

                            If .Item("45A").Capturado = True Then
                                .Item("45A").Total = .Item("45A").Cap1
                            Else
                                ' Example: salary 300 × 14 days × 0.1 = 420, below a 1400 cap, so
                                ' 420 stands. A captured Cap1 is also subject to the cap on the
                                ' next line.
                                .Item("45A").Total = CDbl(mTRABAJADOR.SueldoDiario) * CDbl(lDias) * 0.1
                            End If
                            If .Item("45A").Total > lSalMin Then .Item("45A").Total = lSalMin
                            .Item("45A").Exento = 0
                            .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 46 only when the global Subsidio_Incap mode is nonzero; the first nonzero
    ''' captured field decides the formula.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If gPARAMS02.Subsidio_Incap <> 0 Then
                        ' Cap1 is treated as days at 40% of daily salary (salary 200 × 0.4 × 3 =
                        ' 240), Cap2 as days at full salary, Cap3 as a fixed amount. With all
                        ' three zero, Total is left as it was.
                        If .Item("46").Cap1 <> 0.0# Then
                            .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                        ElseIf .Item("46").Cap2 <> 0.0# Then
                            .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                        ElseIf .Item("46").Cap3 <> 0.0# Then
                            .Item("46").Total = .Item("46").Cap3
                        End If
                        ' Mode 1 makes the whole total taxable and mode 2 makes it exempt; any
                        ' other nonzero mode leaves Exento and Gravado unchanged.
                        If gPARAMS02.Subsidio_Incap = 1 Then
                            .Item("46").Exento = 0.0#
                            .Item("46").Gravado = .Item("46").Total
                        End If
                        If gPARAMS02.Subsidio_Incap = 2 Then
                            .Item("46").Exento = .Item("46").Total
                            .Item("46").Gravado = 0.0#
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes concept 50 from the first nonzero of Cap1, Cap2, Cap3, adds it to the PGR1 tax base
    ''' and marks it fully taxable.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0.0# Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0.0# Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0.0# Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                ' If all three captures are zero, Total keeps whatever it already held and that
                ' value is what gets added to PGR1, so the accumulation depends on Total being
                ' reset elsewhere between runs.
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0.0#
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_50 for concept 56B: first nonzero capture becomes the total, which is
    ''' added to PGR1 and is fully taxable; the extra collection parameters are not read.
    ''' </summary>
    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56B").Cap1 <> 0.0# Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0.0# Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0.0# Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If
                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0.0#
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the captured Cap1 into concept 890Z's total only when the concept is flagged as
    ''' captured; otherwise the total is untouched and nothing is accumulated.
    ''' </summary>
    Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction counterpart of p_890Z_AJUSTE_: concept 590Z takes Cap1 only when captured.
    ''' </summary>
    Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes deduction 51B as the incremental tax caused by items 08A, 31 and 31A when their
    ''' Reglamento is 86, unless 51B was captured.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'CALCULO DEL ISR POR EL REGLAMENTO 113 (sin subsidio al empleo) Ingreso Mensual Gravable
        Dim lImpuestos As New CLS_IMPUESTOS
        ' lImpuestos holds the tax on salary alone and stays fixed; lImpuestos2 is recalculated
        ' for each item, so each difference below is measured against the same baseline.
        Dim lImpuestos2 As New CLS_IMPUESTOS
        Dim lCalculoISPT As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                Dim lDiasMes As Integer
                lDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim lIngresoMensual As Double
                Dim lIngresosPTUanual As Double
                Dim lImpuestoPTUanual As Double
                Dim lFactor As Double
                Dim lSumaIsrPTU As Double
                Dim lSumaPTUGrav As Double
                Dim lPTUMensual As Double
                Dim lIngresoMensualPTU As Double
                lIngresoMensual = 0
                ' Monthly income is approximated as 30 days of daily salary, regardless of the
                ' period's actual length.
                lIngresoMensual = mTRABAJADOR.SueldoDiario * 30

                lSumaIsrPTU = 0
                lSumaPTUGrav = 0

                lImpuestos.CalculoReglamento113SinSubsEmp_(lIngresoMensual)

                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    ' Annual amount is converted to a monthly share (/365 × 30.4), added to
                    ' monthly income, and the extra tax over the baseline gives a rate that is
                    ' applied to the whole annual amount. Example: 36500/365×30.4 = 3040; extra
                    ' tax 304 gives factor 0.1 and 3650 for the year's amount.
                    If .Item("08A").Reglamento = 86 Then
                        lIngresosPTUanual = .Item("08A").Total
                        lPTUMensual = lIngresosPTUanual / 365 * 30.4
                        lIngresoMensualPTU = lIngresoMensual + lPTUMensual
                        lImpuestos2.CalculoReglamento113SinSubsEmp_(lIngresoMensualPTU)
                        lImpuestoPTUanual = lImpuestos2.ISPT - lImpuestos.ISPT
                        ' Guards against division by zero when the item total is zero; the item
                        ' then contributes nothing.
                        If lPTUMensual <> 0 Then
                            lFactor = lImpuestoPTUanual / lPTUMensual
                            lSumaPTUGrav = lIngresosPTUanual * lFactor
                        Else
                            lSumaPTUGrav = 0
                        End If
                    Else
                        lSumaPTUGrav = 0
                    End If

                    If .Item("31").Reglamento = 86 Then
                        ' For item 31 only the taxable part is used: Total minus the exempt amount
                        ' in EX31.
                        lIngresosPTUanual = .Item("31").Total - .Item("EX31").Total
                        lPTUMensual = lIngresosPTUanual / 365 * 30.4
                        lIngresoMensualPTU = lIngresoMensual + lPTUMensual
                        lImpuestos2.CalculoReglamento113SinSubsEmp_(lIngresoMensualPTU)
                        lImpuestoPTUanual = lImpuestos2.ISPT - lImpuestos.ISPT
                        If lPTUMensual <> 0 Then
                            lFactor = lImpuestoPTUanual / lPTUMensual
                            lSumaIsrPTU += lIngresosPTUanual * lFactor
                        Else
                            lSumaIsrPTU += 0
                        End If
                    Else
                        lSumaIsrPTU += 0
                    End If

                    If .Item("31A").Reglamento = 86 Then
                        lIngresosPTUanual = .Item("31A").Total
                        lPTUMensual = lIngresosPTUanual / 365 * 30.4
                        lIngresoMensualPTU = lIngresoMensual + lPTUMensual
                        lImpuestos2.CalculoReglamento113SinSubsEmp_(lIngresoMensualPTU)
                        lImpuestoPTUanual = lImpuestos2.ISPT - lImpuestos.ISPT
                        If lPTUMensual <> 0 Then
                            lFactor = lImpuestoPTUanual / lPTUMensual
                            lSumaIsrPTU += lIngresosPTUanual * lFactor
                        Else
                            lSumaIsrPTU += 0
                        End If
                    Else
                        lSumaIsrPTU += 0
                    End If

                    ' The 08A result and the 31/31A results are kept in separate sums but are
                    ' simply added here; a negative result is floored at zero.
                    .Item("51B").Total = lSumaIsrPTU + lSumaPTUGrav
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calculo del Impuesto sobre la renta (segun tabla)
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Delegates entirely to CalculaISRNominaSegunTabla; any exception there is reported here
        ' and not propagated.
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calculo del Impuesto sobre la renta (segun tabla) aplicando el calculo manual
    ''' asi como las percepciones manuales segun lo capturado por el usuario  
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes the period tax IMP1, the credit CRED and the resulting deduction 51 or balance
        ' 51A from PGR1 and PSGR, prorating by days except at month end, then applies any captured
        ' overrides.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS
                            Dim lBase As Double
                            Dim lLimInf As Double
                            Dim lCuota As Double
                            Dim lTasa As Double
                            Dim lImporte As Double
                            Dim lCredito As Double
                            Dim lImpuesto As Double
                            Dim lDiasMes As Integer
                            Dim lDiasPeriodo As Double
                            ' DiasProyecta from the global parameters is the number of days the
                            ' period base is projected to.
                            lDiasPeriodo = gPARAMS02.DiasProyecta
                            Dim lDias As Double
                            Dim lDiasA As Double
                            Dim lBaseP As Double
                            Dim lTablaIsr As CLS_TABLAS_IMPUESTOS
                            Dim lTablaCredSalario As CLS_TABLAS_IMPUESTOS
                            Dim lIsr As Double, lSub As Double, lCred As Double
                            Dim lBaseGrav As Double
                            Dim lTabla As CLS_TABLAS_IMPUESTOS

                            ' Unlike p_45, this count includes DIASC and subtracts DAUS only,
                            ' leaving DIASO out.
                            lDias = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total
                            lDias = lDias + .Item("DVAC").Total + .Item("DIASC").Total
                            lDias = lDias - .Item("DAUS").Total

                            lDiasA = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                            lDiasA = lDiasA + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual
                            lDiasA = lDiasA - mANUALES.Item("DAUS").AcumuladoMensual

                            ' With no taxable perceptions, IMP1, SUBS and CRED are all set to zero
                            ' in the Else branch.
                            If .Item("PGR1").Total + .Item("PSGR").Total > 0.0# Then
                                'TOMA EL 100 CUANDO HAY ALTA O BAJA
                                If mPERIODO.IsMesFin Then
                                    ' At month end the base is the actual month-to-date total of
                                    ' PGR1 and PSGR; otherwise that total is scaled to
                                    ' DiasProyecta days. Example: 5000 over 15 days projected to
                                    ' 30 gives 10000. Zero or negative days make the base 0.
                                    lBaseP = IIf(lDias > 0.0#, mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total, 0)
                                Else
                                    lBaseP = IIf(lDias > 0.0#, (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / lDias * lDiasPeriodo, 0)
                                End If

                                ' A captured PGR1 replaces both the stored total and the base with
                                ' the first nonzero capture, bypassing the projection.
                                If .Item("PGR1").Cap1 <> 0.0# Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap1
                                    lBaseP = .Item("PGR1").Total
                                ElseIf .Item("PGR1").Cap2 <> 0.0# Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap2
                                    lBaseP = .Item("PGR1").Total
                                ElseIf .Item("PGR1").Cap3 <> 0.0# Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap3
                                    lBaseP = .Item("PGR1").Total
                                End If

                                ' The tables are selected by the base amount; the 113 row supplies
                                ' limit, fixed fee and percentage, and the 115 row supplies the
                                ' credit.
                                lTablaIsr = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(lBaseP)
                                lTabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(lBaseP)

                                lTablaCredSalario = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(lBaseP)
                                lLimInf = lTablaIsr.LimiteInferior
                                lCuota = lTablaIsr.CuotaFija
                                lTasa = lTablaIsr.Excedente / 100.0#

                                ' Table tax: (base - lower limit) × rate + fixed fee, with
                                ' Excedente given as a percentage. Example: base 10000, limit
                                ' 8000, 20% and fee 1000 give 1400.
                                lImporte = (lBaseP - lLimInf) * lTasa + lCuota
                                ' At month end, tax already accumulated in IMP1 is subtracted;
                                ' otherwise the projected tax is brought back to period days, e.g.
                                ' 1400/30×15 = 700.
                                If mPERIODO.IsMesFin Then
                                    lImporte = lImporte - mANUALES.Item("IMP1").AcumuladoMensual
                                Else
                                    lImporte = (lImporte / lDiasPeriodo) * lDias
                                End If
                                .Item("IMP1").Total = lImporte

                                If .Item("IMP1").Capturado Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap1
                                End If

                                'SUBSIDIO AL EMPLEO, no aplica
                                .Item("SUBS").Total = 0.0#

                                lCred = lTablaCredSalario.CuotaFija

                                ' At month end the credit remainder is prorated by the period's
                                ' own Dias, not by DiasProyecta as in the other branch.
                                If mPERIODO.IsMesFin Then
                                    lCred = lCred - mANUALES.Item("CRED").AcumuladoMensual
                                    lCred = (lCred / mPERIODO.Dias) * lDias
                                Else
                                    lCred = (lCred / lDiasPeriodo) * lDias
                                End If

                                .Item("CRED").Total = lCred

                                If .Item("CRED").Capturado Then
                                    .Item("CRED").Total = .Item("CRED").Cap1
                                End If
                            Else
                                .Item("IMP1").Total = 0.0#
                                .Item("SUBS").Total = 0.0#
                                .Item("CRED").Total = 0.0#
                            End If

                            ' A positive difference becomes deduction 51 and a negative one is
                            ' stored as a negative 51A; when it is exactly zero neither item is
                            ' written and both keep earlier values.
                            lImpuesto = .Item("IMP1").Total - .Item("CRED").Total
                            If lImpuesto > 0.0# Then
                                .Item("51").Total = lImpuesto
                                .Item("51A").Total = 0.0#
                            ElseIf lImpuesto < 0.0# Then
                                .Item("51").Total = 0.0#
                                .Item("51A").Total = lImpuesto
                            End If

                            'PARA APLICAR EL RECALCULO DE ISR SI ES QUE EXISTE PERCEPCION (O)
                            If mPERIODO.IsMesFin And .Item("PERC").Total > 0.0# Then

                                ' Rebuilds days from period and accumulated figures, subtracting
                                ' DAUS and the absolute value of DINCAP so incapacity days reduce
                                ' the count whatever their sign.
                                Dim lDiasP As Integer
                                lDiasP = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                                Dim lDiasPEFV As Double
                                lDiasPEFV = 0.0#
                                'SUMAMOS LOS Dìas de percepcion
                                lDiasPEFV += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                                'RESTAMOS LOS DìAS DE AUSENCIAS Y DìAS POR INCAPACIDAD
                                lDiasPEFV = lDiasPEFV - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1.0#, .Item("DINCAP").Total))
                                lDiasPEFV += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                                lDiasPEFV = lDiasPEFV - (mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1.0#, mANUALES.Item("DINCAP").AcumuladoMensual))

                                ' When the worker allows a return and IMP1 is negative, item 800
                                ' receives the positive amount and 51A becomes the negative credit
                                ' prorated by these days over calendar days in the month.
                                If mTRABAJADOR.Aplica_Dev_ISR = True And .Item("IMP1").Total < 0.0# Then
                                    .Item("800").Total = .Item("IMP1").Total * -1.0#
                                    .Item("51").Total = 0.0#
                                    .Item("51A").Total = .Item("CRED").Total / lDiasP * lDiasPEFV * -1.0#
                                    If .Item("PERC").Total <= 0.0# Then
                                        .Item("IMP1").Total = 0.0#
                                        .Item("CRED").Total = 0.0#
                                        .Item("800").Total = 0.0#
                                    End If
                                ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0.0# Then
                                    .Item("IMP1").Total = 0.0#
                                    .Item("CRED").Total = 0.0#
                                    .Item("51").Total = 0.0#
                                    .Item("51A").Total = 0.0#
                                End If
                            End If

                            ' Captured values override the computed ones; 51A is checked last, so
                            ' if both are captured 51A wins and 51 ends at zero.
                            If .Item("51").Capturado Then
                                .Item("51").Total = .Item("51").Cap1
                                .Item("51A").Total = 0.0#
                            End If

                            If .Item("51A").Capturado Then
                                .Item("51").Total = 0.0#
                                .Item("51A").Total = .Item("51A").Cap1
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calculo del Impuesto sobre la renta por proyección
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Projected version: spreads the remaining monthly tax and credit evenly over the period
        ' sequences left in the month, using only PGR1 as the base.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS
                            Dim lBase As Double
                            Dim lLimInf As Double
                            Dim lCuota As Double
                            Dim lTasa As Double
                            Dim lImporte As Double
                            Dim lCredito As Double
                            Dim lImpuesto As Double
                            Dim lDiasMes As Integer
                            Dim lDiasPeriodo As Double
                            Dim lBaseP As Double
                            Dim lTablaCredSalario As CLS_TABLAS_IMPUESTOS
                            Dim lTablaIsr As CLS_TABLAS_IMPUESTOS
                            Dim lIsr As Double, lSub As Double, lCred As Double
                            Dim lBaseGrav As Double
                            Dim lTabla As CLS_TABLAS_IMPUESTOS

                            ' Remaining sequences including the current one, e.g. SecuenciasMes 4
                            ' and SecuenciaActual 2 give 3; floored at 1 to avoid dividing by
                            ' zero.
                            lDiasPeriodo = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                            If lDiasPeriodo <= 0 Then lDiasPeriodo = 1

                            If .Item("PGR1").Capturado Then
                                .Item("PGR1").Total = .Item("PGR1").Cap1
                                lBaseP = .Item("PGR1").Total
                            Else
                                ' Monthly base is the current PGR1 repeated for each remaining
                                ' sequence plus what has already accumulated.
                                lBaseP = .Item("PGR1").Total * lDiasPeriodo + mANUALES.Item("PGR1").AcumuladoMensual
                            End If

                            If .Item("PGR1").Total > 0.0# Then
                                lTablaIsr = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(lBaseP)
                                lTabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(lBaseP)

                                lTablaCredSalario = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(lBaseP)

                                If .Item("IMP1").Capturado Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap1
                                Else
                                    lLimInf = lTablaIsr.LimiteInferior
                                    lCuota = lTablaIsr.CuotaFija
                                    lTasa = lTablaIsr.Excedente / 100.0#
                                    lImporte = (lBaseP - lLimInf) * lTasa + lCuota
                                    ' Tax still owed for the month is the table tax on the
                                    ' projected base minus IMP1 already accumulated.
                                    .Item("IMP1").Total = lImporte - mANUALES.Item("IMP1").AcumuladoMensual
                                End If

                                If .Item("CRED").Capturado Then
                                    .Item("CRED").Total = .Item("CRED").Cap1
                                Else
                                    lCred = lTablaCredSalario.CuotaFija
                                    .Item("CRED").Total = lCred - mANUALES.Item("CRED").AcumuladoMensual
                                End If

                                ' The division runs after the capture checks, so a captured IMP1
                                ' or CRED is also divided by the remaining sequences. Example:
                                ' 1200 tax, 400 accumulated, 2 sequences left gives 400 for this
                                ' period.
                                .Item("IMP1").Total = .Item("IMP1").Total / lDiasPeriodo
                                .Item("CRED").Total = .Item("CRED").Total / lDiasPeriodo
                            Else
                                .Item("IMP1").Total = 0.0#
                                .Item("CRED").Total = 0.0#
                                .Item("SUBS").Total = 0.0#
                            End If

                            lImpuesto = .Item("IMP1").Total - .Item("CRED").Total
                            If lImpuesto > 0.0# Then
                                .Item("51").Total = lImpuesto
                                .Item("51A").Total = 0.0#
                            ElseIf lImpuesto < 0.0# Then
                                .Item("51").Total = 0.0#
                                .Item("51A").Total = lImpuesto
                            End If

                            ' A captured 51 uses the first nonzero capture; if all are zero the
                            ' computed 51 stays, but 51A is still zeroed.
                            If .Item("51").Capturado Then
                                If .Item("51").Cap1 <> 0.0# Then
                                    .Item("51").Total = .Item("51").Cap1
                                ElseIf .Item("51").Cap2 <> 0.0# Then
                                    .Item("51").Total = .Item("51").Cap2
                                ElseIf .Item("51").Cap3 <> 0.0# Then
                                    .Item("51").Total = .Item("51").Cap3
                                End If
                                .Item("51A").Total = 0.0#
                            End If

                            ' Checked after 51, so when both are captured 51A takes priority and
                            ' 51 is set to zero.
                            If .Item("51A").Capturado Then
                                If .Item("51A").Cap1 <> 0.0# Then
                                    .Item("51A").Total = .Item("51A").Cap1
                                ElseIf .Item("51A").Cap2 <> 0.0# Then
                                    .Item("51A").Total = .Item("51A").Cap2
                                ElseIf .Item("51A").Cap3 <> 0.0# Then
                                    .Item("51A").Total = .Item("51A").Cap3
                                End If
                                .Item("51").Total = 0.0#
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

End Class
