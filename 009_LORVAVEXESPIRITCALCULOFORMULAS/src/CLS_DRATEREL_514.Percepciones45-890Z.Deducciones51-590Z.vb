' Computes several payroll concepts for one worker and one period. Each function reads and writes
' entries of a shared concept collection, keyed by code strings, and reads month-to-date amounts
' from the annual collection through AcumuladoMensual. The benefit functions set Total, Exento and
' Gravado, and some of them add their taxable part to the PGR1 or PSGR accumulators. d_51_ISPT_
' then builds its tax base from PGR1 and PSGR, so amounts added to those accumulators only count
' if those functions run before it. Captured values (Capturado, Cap1 to Cap3) override computed
' ones. Every error is shown in a message box, and writes made before the error stay in place.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.VARIABLES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL_360
Imports LORVAVEX.ESPIRIT.CALCULO.CLASES

Partial Public Class CLS_DRATEREL_514
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept 45 from a day count and an amount. The amount is either the captured Cap1
    ''' or a rule chosen by worker category and company key. Its exempt part is limited by a monthly
    ''' allowance. Results go to 45, 49 and EX49, and the taxable remainder is added to PSGR. When
    ''' the amount ends at zero or below, nothing is written, so those concepts keep whatever totals
    ''' they already had.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mxPERIODO As CLS_PERIODO = mPERIODO
                Dim mxTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim mxCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mxANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mImporteVales As Double
                Dim mTotaDiasVales As Double
                Dim mImporteExento As Double = 0
                Dim mAcumulado As Double

                ' The period's voucher days are the sum of the DVIG, DVAC, SEPD and DPEND totals.
                mTotaDiasVales = mxCONCEPTOS("DVIG").Total + mxCONCEPTOS("DVAC").Total + mxCONCEPTOS("SEPD").Total + mxCONCEPTOS("DPEND").Total
                ' DIASO offsets DAUS before absences are removed. For example, 15 days with DAUS 3
                ' and DIASO 1 gives 15 - (3 - 1) = 13.
                mTotaDiasVales = mTotaDiasVales - (mxCONCEPTOS("DAUS").Total - mxCONCEPTOS("DIASO").Total)

                ' A worker hired inside the period gets calendar days from the hire date to the
                ' period end, inclusive. This replaces the sum above, so absences are not
                ' subtracted. Hired on the 10th with the period ending on the 15th gives 6 days.
                If mxTRABAJADOR.FechaIngreso >= mxPERIODO.FechaInicial And mxTRABAJADOR.FechaIngreso <= mxPERIODO.FechaFinal Then
                    mTotaDiasVales = DateDiff(DateInterval.Day, mxTRABAJADOR.FechaIngreso, mxPERIODO.FechaFinal) + 1
                End If

                ' Applies the same day formula to the month's earlier periods. The month-end
                ' company rules use it through mAcumuladoTotal.
                mAcumulado = mxANUALES("DVIG").AcumuladoMensual + mxANUALES("DVAC").AcumuladoMensual + mxANUALES("SEPD").AcumuladoMensual + mxANUALES("DPEND").AcumuladoMensual
                mAcumulado = mAcumulado - (mxANUALES("DAUS").AcumuladoMensual - mxANUALES("DIASO").AcumuladoMensual)

                Dim mAcumuladoTotal As Double = mTotaDiasVales + mAcumulado
                ' Calendar days of the month in which the period starts, for example 28 or 29 for
                ' February.
                Dim mDiasMes As Integer = DateTime.DaysInMonth(Year(mxPERIODO.FechaInicial), Month(mxPERIODO.FechaInicial))
                ' Two base rates are chosen separately. mSalarioBase follows the AplicaUma string
                ' and feeds the amount cap. nSalarioBase follows the Exento_UMA flag and feeds the
                ' exempt allowance.
                Dim mSalarioBase As Double = IIf(mxCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim nSalarioBase As Double = IIf(mCONCEPTOS("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Cap on a computed amount: the base rate times 15 plus the DPEND days. A rate of
                ' 100 with 2 DPEND days caps the amount at 1700. The captured branch never applies
                ' this cap.
                Dim SalarioMinimoEx As Double = mSalarioBase * (15 + mxCONCEPTOS("DPEND").Total)
                ' Exempt allowance: 30 days of the base rate, minus exempt already accumulated
                ' this month under EX49, floored at 0. For example, 100 × 30 = 3000, and with 1200
                ' accumulated this leaves 1800.
                Dim mCalculoExento02 As Double = nSalarioBase * (30)
                mCalculoExento02 = mCalculoExento02 - mxANUALES("EX49").AcumuladoMensual
                mCalculoExento02 = IIf(mCalculoExento02 <= 0, 0, mCalculoExento02)
                mImporteVales = 0
                ' A captured amount is taken from Cap1 as is, and only its exempt split is
                ' limited.
                If mxCONCEPTOS("45").Capturado = True Then
                    If mxCONCEPTOS("45").Cap1 <> 0 Then
                        mImporteVales = mxCONCEPTOS("45").Cap1
                    Else
                        mImporteVales = 0
                    End If
                    ' The exempt part is the smaller of the amount and the remaining allowance.
                    If mImporteVales > mCalculoExento02 Then
                        mImporteExento = mCalculoExento02
                    Else
                        mImporteExento = mImporteVales
                    End If
                Else
                    '=== MONEDERO ===
                    If mxTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        ' Category "S" workers outside the five listed company keys get daily
                        ' salary × days × ValesDespensaSp. With salary 500, 15 days and a
                        ' parameter of 0.1, that is 750.
                        If (mxTRABAJADOR.ClaveCompania.Trim <> "009" And mxTRABAJADOR.ClaveCompania.Trim <> "012" And
                           mxTRABAJADOR.ClaveCompania.Trim <> "002" And mxTRABAJADOR.ClaveCompania.Trim <> "003" And
                           mxTRABAJADOR.ClaveCompania.Trim <> "006") Then
                            Dim mPorcenDespensa = gPARAMS02.ValesDespensaSp
                            mImporteVales = mxTRABAJADOR.SueldoDiario * mTotaDiasVales * mPorcenDespensa
                        Else
                            ' These Ifs are independent of each other. When none matches, for
                            ' example company "006" outside month end, the amount stays 0 and
                            ' nothing is written below.
                            If mxTRABAJADOR.ClaveCompania.Trim = "009" And mxTRABAJADOR.TipoFactor.Trim = "SPB" Then
                                ' A fixed monthly figure prorated by calendar days: 135 / 30 × 15
                                ' = 67.5 in a 30-day month.
                                mImporteVales = (135 / mDiasMes) * mTotaDiasVales
                            End If
                            If mxTRABAJADOR.ClaveCompania.Trim = "009" And mxTRABAJADOR.TipoFactor.Trim = "SNB" Then
                                mImporteVales = (350 / mDiasMes) * mTotaDiasVales
                            End If
                            If mxTRABAJADOR.ClaveCompania.Trim = "012" Then
                                ' Prorated by the period's Dias rather than the month's days, with
                                ' the DIASO days added on top of the day count.
                                mImporteVales = (gPARAMS02.ValesDespensaSc / mPERIODO.Dias) * (mTotaDiasVales + mxCONCEPTOS("DIASO").Total)
                            End If
                            If mxTRABAJADOR.ClaveCompania.Trim = "006" And mPERIODO.IsMesFin Then
                                ' At month end, the part of 250 not yet paid this month under
                                ' concept 45 is prorated over the month's days, including current
                                ' and accumulated DIASO. For example, (250 - 100) / 30 × 30 = 150.
                                mImporteVales = ((250 - mxANUALES("45").AcumuladoMensual) / mDiasMes) * (mAcumuladoTotal + (mxCONCEPTOS("DIASO").Total + mxANUALES("DIASO").AcumuladoMensual))
                            End If
                            ' Flat amounts paid at month end once month days reach the threshold.
                            ' SPA uses >= 21 and SNA uses > 21, so exactly 21 days qualifies only
                            ' SPA.
                            If mxTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And mxTRABAJADOR.TipoFactor.Trim = "SPA" And mAcumuladoTotal >= 21 Then
                                mImporteVales = 440
                            End If
                            If mxTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And mxTRABAJADOR.TipoFactor.Trim = "SNA" And mAcumuladoTotal > 21 Then
                                mImporteVales = 470
                            End If
                            If mxTRABAJADOR.ClaveCompania.Trim = "003" And mPERIODO.IsMesFin Then
                                ' For example, 530 / 30 × 20 ≈ 353.33.
                                mImporteVales = (530 / mDiasMes * mAcumuladoTotal)
                            End If
                        End If
                    Else
                        ' Other categories use daily salary × (days + DIASO) × ValesDespensaCp.
                        ' Company "009" instead uses a fixed 0.08 and leaves out DIASO, so 400 ×
                        ' 0.08 × 15 = 480.
                        If mxTRABAJADOR.ClaveCompania.Trim <> "009" Then
                            Dim mPorcenDespensa = gPARAMS02.ValesDespensaCp
                            mImporteVales = mxTRABAJADOR.SueldoDiario * (mTotaDiasVales + mxCONCEPTOS("DIASO").Total) * mPorcenDespensa
                        ElseIf mxTRABAJADOR.ClaveCompania.Trim = "009" Then
                            mImporteVales = mxTRABAJADOR.SueldoDiario * 0.08 * mTotaDiasVales
                        End If
                    End If
                    ' The cap is applied before the exempt split, so the exempt part can never
                    ' exceed the capped amount.
                    If mImporteVales > SalarioMinimoEx Then mImporteVales = SalarioMinimoEx
                    If mImporteVales > mCalculoExento02 Then
                        mImporteExento = mCalculoExento02
                    Else
                        mImporteExento = mImporteVales
                    End If
                End If
                ' Concepts 49 and EX49 both receive the exempt figure. PSGR grows by the taxable
                ' remainder, so an amount of 2000 with 1800 exempt adds 200. Because PSGR is
                ' incremented, each call adds to it again.
                If mImporteVales > 0 Then
                    mxCONCEPTOS("45").Total = mImporteVales
                    mxCONCEPTOS("45").Exento = mImporteExento
                    mxCONCEPTOS("49").Total = mImporteExento
                    mxCONCEPTOS("EX49").Total = mImporteExento

                    mxCONCEPTOS("PSGR").Total += mxCONCEPTOS("45").Total - mxCONCEPTOS("45").Exento
                End If
            End With
        Catch ex As Exception
            ' The message includes the worker's Clave so the failing record can be found.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 45A from a day count and either the captured Cap1 or, for one company and
    ''' category, a salary percentage with a cap. The whole result is treated as taxable, and it is
    ''' not added to PGR1 or PSGR here.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mxCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mxTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim mxANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mxPERIODO As CLS_PERIODO = mPERIODO

                ' Resetting first means any company, branch or category that matches no rule below
                ' ends with 45A at 0.
                mxCONCEPTOS("45A").Total = 0

                mxTRABAJADOR.LoadKardexBasico()

                Dim mTotalDiasVales, mAcumuladoVales As Double
                Dim mDiasMes As Double = DateTime.DaysInMonth(Year(mxPERIODO.FechaInicial), Month(mxPERIODO.FechaInicial))
                ' Here DAUS is subtracted in full and DIASO added back, which nets the same as in
                ' p_45_ValesDespensa. There is no hire-date adjustment. For example, 15 - 3 + 1 =
                ' 13.
                mTotalDiasVales = mxCONCEPTOS("DVIG").Total + mxCONCEPTOS("DVAC").Total + mxCONCEPTOS("SEPD").Total + mxCONCEPTOS("DPEND").Total
                mTotalDiasVales = mTotalDiasVales - mxCONCEPTOS("DAUS").Total
                mTotalDiasVales = mTotalDiasVales + mxCONCEPTOS("DIASO").Total
                mAcumuladoVales = mxANUALES("DVIG").AcumuladoMensual + mxANUALES("DVAC").AcumuladoMensual + mxANUALES("SEPD").AcumuladoMensual + mxANUALES("DPEND").AcumuladoMensual
                mAcumuladoVales = mAcumuladoVales - mxANUALES("DAUS").AcumuladoMensual
                mAcumuladoVales = mAcumuladoVales + mxANUALES("DIASO").AcumuladoMensual

                ' Cap equal to the base rate times the days. The non-captured branch computes it
                ' again with the same formula.
                Dim mMontoCPDespensa As Double = IIf(mxCONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * mTotalDiasVales

                ' A captured Cap1 is treated as a monthly amount and prorated per day. Category
                ' "C" divides by 30 and others divide by calendar days. For example, Cap1 600 over
                ' 15 days gives 300 for "C", and about 290.32 for other categories in a 31-day
                ' month.
                If mxCONCEPTOS("45A").Capturado = True Then
                    If mxTRABAJADOR.ClaveCompania.Trim = "001" Or mxTRABAJADOR.ClaveCompania.Trim = "004" Then
                        If mxTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            mxCONCEPTOS("45A").Total = (mxCONCEPTOS("45A").Cap1 / 30) * mTotalDiasVales
                        Else
                            mxCONCEPTOS("45A").Total = (mxCONCEPTOS("45A").Cap1 / mDiasMes) * mTotalDiasVales
                        End If
                    End If
                    ' For company "005", only branches "005" and "012" are prorated. Any other
                    ' branch leaves 45A at 0.
                    If mxTRABAJADOR.ClaveCompania.Trim = "005" And mxTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        If mxTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            mxCONCEPTOS("45A").Total = (mxCONCEPTOS("45A").Cap1 / 30) * mTotalDiasVales
                        Else
                            mxCONCEPTOS("45A").Total = (mxCONCEPTOS("45A").Cap1 / mDiasMes) * mTotalDiasVales
                        End If
                    End If
                    If mxTRABAJADOR.ClaveCompania.Trim = "005" And mxTRABAJADOR.ClaveSucursal.Trim = "012" Then
                        If mxTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            mxCONCEPTOS("45A").Total = (mxCONCEPTOS("45A").Cap1 / 30) * mTotalDiasVales
                        Else
                            mxCONCEPTOS("45A").Total = (mxCONCEPTOS("45A").Cap1 / mDiasMes) * mTotalDiasVales
                        End If
                    End If
                    If mxTRABAJADOR.ClaveCompania.Trim = "002" Or mxTRABAJADOR.ClaveCompania.Trim = "003" Then
                        If mxTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            mxCONCEPTOS("45A").Total = (mxCONCEPTOS("45A").Cap1 / 30) * mTotalDiasVales
                        Else
                            mxCONCEPTOS("45A").Total = (mxCONCEPTOS("45A").Cap1 / mDiasMes) * mTotalDiasVales
                        End If
                    End If
                    ' For company "006", only category "S" is prorated when captured. Category "C"
                    ' gets the computed rule only when nothing is captured.
                    If mxTRABAJADOR.ClaveCompania.Trim = "006" Then
                        If mxTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            mxCONCEPTOS("45A").Total = (mxCONCEPTOS("45A").Cap1 / mDiasMes) * mTotalDiasVales
                        End If
                    End If
                Else
                    ' The only computed case is company "006" with category "C". It pays 10% of
                    ' daily salary per day, capped at base rate × days. For example, 500 × 0.1 ×
                    ' 15 = 750 stays under a cap of 100 × 15 = 1500.
                    If mxTRABAJADOR.ClaveCompania.Trim = "006" Then
                        If mxTRABAJADOR.CategoriaFactor.Trim = "C" Then

                            mMontoCPDespensa = IIf(mxCONCEPTOS("45A").AplicaUma = "SI",
                                                   gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * mTotalDiasVales

                            mxCONCEPTOS("45A").Total = mxTRABAJADOR.SueldoDiario * 0.1 * mTotalDiasVales

                            If mxCONCEPTOS("45A").Total > mMontoCPDespensa Then
                                mxCONCEPTOS("45A").Total = mMontoCPDespensa
                            End If

                        End If
                    End If

                End If
                ' No exempt part, so Gravado always equals Total.
                mxCONCEPTOS("45A").Exento = 0
                mxCONCEPTOS("45A").Gravado = mxCONCEPTOS("45A").Total - mxCONCEPTOS("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 46 only when the Subsidio_Incap parameter is non-zero. When it is zero, the
    ''' concept is left untouched.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mxCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mxTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If gPARAMS02.Subsidio_Incap <> 0 Then

                    '=== PARAMETROS ===

                    If mxCONCEPTOS("46").Cap1 <> 0 Then
                        ' The first non-zero capture picks the formula. Cap1 counts days at 40% of
                        ' daily salary (500 × 0.4 × 3 = 600). Cap2 counts days at full salary.
                        ' Cap3 is a direct amount. With no capture, Total keeps its prior value.
                        mxCONCEPTOS("46").Total = mxTRABAJADOR.SueldoDiario * 0.4 * mxCONCEPTOS("46").Cap1
                    ElseIf mxCONCEPTOS("46").Cap2 <> 0 Then
                        mxCONCEPTOS("46").Total = mxTRABAJADOR.SueldoDiario * mxCONCEPTOS("46").Cap2
                    ElseIf mxCONCEPTOS("46").Cap3 <> 0 Then
                        mxCONCEPTOS("46").Total = mxCONCEPTOS("46").Cap3
                    End If
                    '=== CUANDO TODO ES GRAVADO ===
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        ' Parameter value 1 makes the whole amount taxable and 2 makes it all
                        ' exempt. Any other non-zero value leaves the split as it was.
                        mxCONCEPTOS("46").Exento = 0
                        mxCONCEPTOS("46").Gravado = mxCONCEPTOS("46").Total
                    End If
                    '=== CUANDO TODO ES EXENTO ===
                    If gPARAMS02.Subsidio_Incap = 2 Then
                        mxCONCEPTOS("46").Exento = mxCONCEPTOS("46").Total
                        mxCONCEPTOS("46").Gravado = 0
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 50 from the first non-zero of Cap1, Cap2 and Cap3, adds it to PGR1 so it enters
    ''' the tax base, and marks it fully taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mxCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If mxCONCEPTOS("50").Cap1 <> 0 Then
                    mxCONCEPTOS("50").Total = mxCONCEPTOS("50").Cap1
                ElseIf mxCONCEPTOS("50").Cap2 <> 0 Then
                    mxCONCEPTOS("50").Total = mxCONCEPTOS("50").Cap2
                ElseIf mxCONCEPTOS("50").Cap3 <> 0 Then
                    mxCONCEPTOS("50").Total = mxCONCEPTOS("50").Cap3
                End If
                ' PGR1 is incremented, so with all captures at zero, whatever Total 50 already
                ' held is still added.
                mxCONCEPTOS("PGR1").Total += mxCONCEPTOS("50").Total
                mxCONCEPTOS("50").Exento = 0
                mxCONCEPTOS("50").Gravado = mxCONCEPTOS("50").Total - mxCONCEPTOS("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern as p_50_AJUSTE_SUELDOS_NETOS_ for concept 56B: first non-zero
    ''' capture, added to PGR1, fully taxable.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mxCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If mxCONCEPTOS("56B").Cap1 <> 0 Then
                    mxCONCEPTOS("56B").Total = mxCONCEPTOS("56B").Cap1
                ElseIf mxCONCEPTOS("56B").Cap2 <> 0 Then
                    mxCONCEPTOS("56B").Total = mxCONCEPTOS("56B").Cap2
                ElseIf mxCONCEPTOS("56B").Cap3 <> 0 Then
                    mxCONCEPTOS("56B").Total = mxCONCEPTOS("56B").Cap3
                End If
                mxCONCEPTOS("PGR1").Total += mxCONCEPTOS("56B").Total

                mxCONCEPTOS("56B").Exento = 0
                mxCONCEPTOS("56B").Gravado = mxCONCEPTOS("56B").Total - mxCONCEPTOS("56B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies Cap1 into concept 890Z when it is captured, without touching its exempt or taxable
    ''' split or any accumulator.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mxCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If mxCONCEPTOS("890Z").Capturado = True Then
                    mxCONCEPTOS("890Z").Total = mxCONCEPTOS("890Z").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies Cap1 into concept 590Z when it is captured, without touching any other concept.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mxCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If mxCONCEPTOS("590Z").Capturado = True Then
                    mxCONCEPTOS("590Z").Total = mxCONCEPTOS("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 51B as extra tax on concepts 08A, 31 and 31A that carry Reglamento 86. Each
    ''' amount is converted to a monthly equivalent and added to a 30-day salary. The tax increase
    ''' over the salary-only tax gives a rate, and that rate is applied to the full amount. The
    ''' contributions are summed and floored at zero.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mxCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DiasMes As Integer
        Dim PTU_Sueldo_Mensual_Sin_PTU As Double
        Dim PTU_Gravado113 As Double
        Dim PTU_Gravado114 As Double
        Dim PTU_Gravado115 As Double
        Dim PTU_ConIPSTySinPTU As Double
        Dim PTU_SinIPSTyConPTU As Double
        Dim mIMPUESTOS As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim mIMPUESTOS_Ajuste As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim mIMPUESTOS_Aguinaldo As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim mxPERIODO As CLS_PERIODO = mPERIODO
        Dim mxTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

        With mCONCEPTOS

            Try

                mxCONCEPTOS = mCONCEPTOS


                DiasMes = DateTime.DaysInMonth(Year(mxPERIODO.FechaInicial), Month(mxPERIODO.FechaInicial))

                ' The monthly salary always uses 30 days, whatever the calendar month.
                Dim SueldoMensual30 As Double = mxTRABAJADOR.SueldoDiario * 30

                PTU_Sueldo_Mensual_Sin_PTU = 0
                PTU_ConIPSTySinPTU = 0
                PTU_SinIPSTyConPTU = 0

                ' Baseline tax on salary alone. Its ISPT is subtracted from each adjusted
                ' calculation below.
                mIMPUESTOS.CalculoReglamento113SinSubsEmp_(SueldoMensual30)


                ' A captured 51B returns Cap1 at once and skips every calculation below.
                If mxCONCEPTOS("51B").Capturado Then
                    mCONCEPTOS("51B").Total = mCONCEPTOS("51B").Cap1
                    Exit Function
                End If

                If mxCONCEPTOS("08A").Reglamento = 86 Then

                    ' For example, an 08A total of 36500 gives 36500 / 365 × 30.4 = 3040. If the
                    ' tax rises by 400, the rate is 400 / 3040 ≈ 0.1316, and applied to 36500 it
                    ' gives about 4802.63.
                    PTU_Gravado113 = mxCONCEPTOS("08A").Total
                    PTU_Gravado114 = (PTU_Gravado113 / 365) * 30.4
                    PTU_Gravado115 = SueldoMensual30 + PTU_Gravado114

                    mIMPUESTOS_Ajuste.CalculoReglamento113SinSubsEmp_(PTU_Gravado115)
                    PTU_ConIPSTySinPTU = mIMPUESTOS_Ajuste.ISPT - mIMPUESTOS.ISPT

                    ' The zero check avoids dividing by zero when the amount is 0.
                    If PTU_Gravado114 <> 0 Then
                        Dim TasaAjuste As Double = PTU_ConIPSTySinPTU / PTU_Gravado114
                        PTU_SinIPSTyConPTU = PTU_Gravado113 * TasaAjuste
                    Else
                        PTU_SinIPSTyConPTU = 0
                    End If
                Else
                    PTU_SinIPSTyConPTU = 0
                End If

                If mxCONCEPTOS("31").Reglamento = 86 Then
                    ' For concept 31, only the part not exempt (Total minus EX31) is used.
                    PTU_Gravado113 = mxCONCEPTOS("31").Total - mxCONCEPTOS("EX31").Total
                    PTU_Gravado114 = (PTU_Gravado113 / 365) * 30.4

                    PTU_Gravado115 = SueldoMensual30 + PTU_Gravado114

                    mIMPUESTOS_Ajuste.CalculoReglamento113SinSubsEmp_(PTU_Gravado115)

                    PTU_ConIPSTySinPTU = mIMPUESTOS_Ajuste.ISPT - mIMPUESTOS.ISPT

                    If PTU_Gravado114 <> 0 Then
                        Dim TasaAjuste As Double = PTU_ConIPSTySinPTU / PTU_Gravado114
                        ' Results for 31 and 31A accumulate in PTU_Sueldo_Mensual_Sin_PTU, while
                        ' the 08A result is held separately. Both are summed into 51B.
                        PTU_Sueldo_Mensual_Sin_PTU += (PTU_Gravado113 * TasaAjuste)
                    Else
                        PTU_Sueldo_Mensual_Sin_PTU += 0
                    End If
                Else
                    PTU_Sueldo_Mensual_Sin_PTU += 0
                End If

                If mxCONCEPTOS("31A").Reglamento = 86 Then
                    PTU_Gravado113 = mxCONCEPTOS("31A").Total
                    PTU_Gravado114 = (PTU_Gravado113 / 365) * 30.4
                    PTU_Gravado115 = SueldoMensual30 + PTU_Gravado114

                    ' The same mIMPUESTOS_Ajuste object is reused for each concept, and its ISPT
                    ' is read right after each call.
                    mIMPUESTOS_Ajuste.CalculoReglamento113SinSubsEmp_(PTU_Gravado115)

                    PTU_ConIPSTySinPTU = mIMPUESTOS_Ajuste.ISPT - mIMPUESTOS.ISPT

                    If PTU_Gravado114 <> 0 Then

                        Dim TasaAjuste As Double = PTU_ConIPSTySinPTU / PTU_Gravado114

                        PTU_Sueldo_Mensual_Sin_PTU += (PTU_Gravado113 * TasaAjuste)

                    Else
                        PTU_Sueldo_Mensual_Sin_PTU += 0
                    End If
                Else
                    PTU_Sueldo_Mensual_Sin_PTU += 0
                End If

                mCONCEPTOS("51B").Total = PTU_Sueldo_Mensual_Sin_PTU + PTU_SinIPSTyConPTU

                ' Negative rate results, where the adjusted tax falls below the baseline, never
                ' produce a negative 51B.
                If mCONCEPTOS("51B").Total < 0 Then mCONCEPTOS("51B").Total = 0

            Catch ex As Exception
                MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
            End Try
        End With

    End Function
    ''' <summary>
    ''' Delegates the table-based tax to CalculaISRNominaSegunTabla and shows any error in a message
    ''' box. It is Overridable so a derived class can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes the tax IMP1 from a bracket table, using the month's taxable income in PGR1 and
    ''' PSGR, and the credit CRED from a second table. It stores the net as 51 when positive or as
    ''' 51A when negative. At month end it also handles a refund through concept 800 when IMP1 turns
    ''' negative. Captured values override results at several points, and the captures for 51 and
    ''' 51A are applied last.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTablaISPT As CLS_TABLAS_IMPUESTOS
                Dim mTablaSubsidio As CLS_TABLAS_IMPUESTOS
                Dim mImporteISPT As Double, mImporteCred As Double, mImporteDevISR As Double
                Dim mLimInf01 As Double, mCuotaFija01 As Double, mExc01 As Double
                Dim mxTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim mxCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mxPERIODO As CLS_PERIODO = mPERIODO
                Dim mxANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mDiasProyecta As Double = gPARAMS02.DiasProyecta
                Dim mCANTIDAD_DIAS_PAGO_TRAB As Double
                Dim MontoGravado113 As Double
                Dim mACUMU_DIAS_PAGO_TRAB As Double

                ' Paid days are DVIG, SEPD, DPEND, DVAC and DIASC, minus DAUS. Unlike the voucher
                ' functions, DIASO is not counted here.
                mCANTIDAD_DIAS_PAGO_TRAB = mxCONCEPTOS("DVIG").Total + mxCONCEPTOS("SEPD").Total + mxCONCEPTOS("DPEND").Total _
                + mxCONCEPTOS("DVAC").Total + mxCONCEPTOS("DIASC").Total

                mCANTIDAD_DIAS_PAGO_TRAB -= mxCONCEPTOS("DAUS").Total


                ' Month-to-date paid days. They are used only in the projection denominator.
                mACUMU_DIAS_PAGO_TRAB = _
                 mxANUALES("DVIG").AcumuladoMensual + mxANUALES("SEPD").AcumuladoMensual + mxANUALES("DPEND").AcumuladoMensual _
                + mxANUALES("DVAC").AcumuladoMensual + mxANUALES("DIASC").AcumuladoMensual

                mACUMU_DIAS_PAGO_TRAB -= mxANUALES("DAUS").AcumuladoMensual
                ' With no positive taxable income this period, IMP1, SUBS and CRED are zeroed
                ' instead.
                If mxCONCEPTOS("PGR1").Total + mxCONCEPTOS("PSGR").Total > 0 Then
                    If (mPERIODO.IsMesFin = True) Then
                        ' At month end, the base is the whole month's taxable income. In other
                        ' periods, the taxable income is divided by the month's paid days so far and
                        ' projected to DiasProyecta. Example: 7500 over 15 days projected to 30.4
                        ' gives 15200. Zero or negative days give a base of 0.
                        MontoGravado113 = IIf(mCANTIDAD_DIAS_PAGO_TRAB > 0, mxANUALES("PGR1").AcumuladoMensual + mxCONCEPTOS("PGR1").Total + mxANUALES("PSGR").AcumuladoMensual + mxCONCEPTOS("PSGR").Total, 0)

                    Else
                        MontoGravado113 = IIf(mCANTIDAD_DIAS_PAGO_TRAB > 0, (mxANUALES("PGR1").AcumuladoMensual + mxCONCEPTOS("PGR1").Total + mxANUALES("PSGR").AcumuladoMensual + mxCONCEPTOS("PSGR").Total) / (mCANTIDAD_DIAS_PAGO_TRAB + mACUMU_DIAS_PAGO_TRAB) * mDiasProyecta, 0)
                    End If

                    ' The first non-zero PGR1 capture replaces both PGR1 and the base directly,
                    ' with no projection.
                    If mxCONCEPTOS("PGR1").Cap1 <> 0 Then
                        mxCONCEPTOS("PGR1").Total = mxCONCEPTOS("PGR1").Cap1
                        MontoGravado113 = mxCONCEPTOS("PGR1").Total
                    ElseIf mxCONCEPTOS("PGR1").Cap2 <> 0 Then
                        mxCONCEPTOS("PGR1").Total = mxCONCEPTOS("PGR1").Cap2
                        MontoGravado113 = mxCONCEPTOS("PGR1").Total
                    ElseIf mxCONCEPTOS("PGR1").Cap3 <> 0 Then
                        mxCONCEPTOS("PGR1").Total = mxCONCEPTOS("PGR1").Cap3
                        MontoGravado113 = mxCONCEPTOS("PGR1").Total
                    End If

                    ' Bracket row for the base. The subsidy row below is looked up with the same
                    ' base.
                    mTablaISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(MontoGravado113)
                    CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(MontoGravado113)
                    mTablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(MontoGravado113)

                    mLimInf01 = mTablaISPT.LimiteInferior
                    mCuotaFija01 = mTablaISPT.CuotaFija
                    ' Excedente is stored as a percentage. For example, with a base of 15200 and a
                    ' row with lower limit 10000, 21.36% and fixed fee 1000, the tax is 5200 ×
                    ' 0.2136 + 1000 = 2110.72.
                    mExc01 = mTablaISPT.Excedente / 100

                    '===== L.INFERIOR + EXEDENTE
                    mImporteISPT = (MontoGravado113 - mLimInf01) * mExc01 + mCuotaFija01
                    ' At month end, the tax already accumulated this month is subtracted, which
                    ' can leave a negative IMP1 for the refund logic below. Otherwise the
                    ' projected tax is scaled back to the period: 2110.72 / 30.4 × 15 ≈ 1041.47.
                    If (mPERIODO.IsMesFin = True) Then
                        mImporteISPT = mImporteISPT - mxANUALES("IMP1").AcumuladoMensual
                    Else
                        mImporteISPT = mImporteISPT / mDiasProyecta * mCANTIDAD_DIAS_PAGO_TRAB
                    End If


                    mxCONCEPTOS("IMP1").Total = mImporteISPT

                    ' A captured IMP1 replaces the computed tax before the net is taken.
                    If mxCONCEPTOS("IMP1").Capturado = True Then
                        mxCONCEPTOS("IMP1").Total = mxCONCEPTOS("IMP1").Cap1
                    End If

                    mxCONCEPTOS("SUBS").Total = 0

                    ' The credit comes from the subsidy row's CuotaFija. At month end, the credit
                    ' already accumulated is subtracted and the rest prorated by the period's
                    ' Dias, so (400 - 200) / 15 × 15 = 200. Otherwise it is projected: 400 / 30.4
                    ' × 15 ≈ 197.37.
                    mImporteCred = mTablaSubsidio.CuotaFija

                    If (mPERIODO.IsMesFin = True) Then
                        mImporteCred = mImporteCred - mxANUALES("CRED").AcumuladoMensual
                        mImporteCred = mImporteCred / mPERIODO.Dias * mCANTIDAD_DIAS_PAGO_TRAB
                    Else
                        mImporteCred = mImporteCred / mDiasProyecta * mCANTIDAD_DIAS_PAGO_TRAB
                    End If

                    mxCONCEPTOS("CRED").Total = mImporteCred

                    If mxCONCEPTOS("CRED").Capturado = True Then
                        mxCONCEPTOS("CRED").Total = mxCONCEPTOS("CRED").Cap1
                    End If
                Else
                    mxCONCEPTOS("IMP1").Total = 0
                    mxCONCEPTOS("SUBS").Total = 0
                    mxCONCEPTOS("CRED").Total = 0
                End If

                '== CALCULO ISR A RETENER ==

                mImporteDevISR = mxCONCEPTOS("IMP1").Total - mxCONCEPTOS("CRED").Total
                ' An exactly zero net changes neither 51 nor 51A, so they keep their earlier
                ' values.
                If mImporteDevISR > 0 Then
                    mxCONCEPTOS("51").Total = mImporteDevISR
                    mxCONCEPTOS("51A").Total = 0
                ElseIf mImporteDevISR < 0 Then
                    mxCONCEPTOS("51").Total = 0
                    mxCONCEPTOS("51A").Total = mImporteDevISR
                End If

                '== CALCULO ISR  A DEVOLVER AL FINAL DE MES ==
                If mPERIODO.IsMesFin = True And mxCONCEPTOS("PERC").Total > 0 Then

                    ' The refund step runs only at month end and only when PERC is positive.
                    Dim mDiasMes As Integer = DateTime.DaysInMonth(Year(mxPERIODO.FechaInicial), Month(mxPERIODO.FechaInicial))

                    Dim DiasProyectadosADevolver As Double = 0


                    '=== NOMINA TOTAL ===
                    DiasProyectadosADevolver +=
                        mxCONCEPTOS("DVIG").Total +
                        mxCONCEPTOS("SEPD").Total +
                        mxCONCEPTOS("DPEND").Total +
                        mxCONCEPTOS("DVAC").Total

                    ' DINCAP is subtracted as an absolute value along with DAUS, so -2 and 2 both
                    ' remove 2 days.
                    DiasProyectadosADevolver = DiasProyectadosADevolver - (mxCONCEPTOS("DAUS").Total + IIf(mxCONCEPTOS("DINCAP").Total < 0, mxCONCEPTOS("DINCAP").Total * -1, mxCONCEPTOS("DINCAP").Total))

                    DiasProyectadosADevolver +=
                       mxANUALES("DVIG").AcumuladoMensual +
                       mxANUALES("SEPD").AcumuladoMensual +
                       mxANUALES("DPEND").AcumuladoMensual +
                       mxANUALES("DVAC").AcumuladoMensual

                    DiasProyectadosADevolver = DiasProyectadosADevolver - (mxANUALES("DAUS").AcumuladoMensual + IIf(mxANUALES("DINCAP").AcumuladoMensual < 0, mxANUALES("DINCAP").AcumuladoMensual * -1, mxANUALES("DINCAP").AcumuladoMensual))

                    ' With refunds enabled and a negative IMP1, concept 800 gets the positive
                    ' amount, 51 is cleared, and 51A becomes minus the credit per calendar day
                    ' times the month's days. For example, 200 / 30 × 28 ≈ 186.67, stored
                    ' negative.
                    If mxTRABAJADOR.Aplica_Dev_ISR = True And mxCONCEPTOS("IMP1").Total < 0 Then
                        mxCONCEPTOS("800").Total = mxCONCEPTOS("IMP1").Total * -1
                        mxCONCEPTOS("51").Total = 0
                        mxCONCEPTOS("51A").Total = mxCONCEPTOS("CRED").Total / mDiasMes * DiasProyectadosADevolver * -1

                        If mxCONCEPTOS("PERC").Total <= 0 Then
                            mxCONCEPTOS("IMP1").Total = 0
                            mxCONCEPTOS("CRED").Total = 0
                            mxCONCEPTOS("800").Total = 0
                        End If
                    ElseIf mxTRABAJADOR.Aplica_Dev_ISR = False And mxCONCEPTOS("IMP1").Total < 0 Then
                        ' Without refunds, a negative tax clears IMP1, CRED, 51 and 51A.
                        mxCONCEPTOS("IMP1").Total = 0
                        mxCONCEPTOS("CRED").Total = 0
                        mxCONCEPTOS("51").Total = 0
                        mxCONCEPTOS("51A").Total = 0
                    End If
                End If

                ' Captured values are applied last and override everything above. If both 51 and
                ' 51A are captured, 51A wins because it is applied second.
                If mxCONCEPTOS("51").Capturado = True Then
                    mxCONCEPTOS("51").Total = mxCONCEPTOS("51").Cap1
                    mxCONCEPTOS("51A").Total = 0
                End If

                If mxCONCEPTOS("51A").Capturado = True Then
                    mxCONCEPTOS("51").Total = 0
                    mxCONCEPTOS("51A").Total = mxCONCEPTOS("51A").Cap1
                End If
            End With

        Catch ex As Exception
            ' The message includes the worker's Clave so the failing record can be found.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
