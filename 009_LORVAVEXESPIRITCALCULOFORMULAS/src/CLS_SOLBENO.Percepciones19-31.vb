' Computes one worker's payroll perceptions 19 to 31 for a period: Sunday premium, vacations,
' vacation premium, productivity award, other perceptions, year-end bonus and profit sharing. Each
' method reads the captured inputs Capturado, Cap1, Cap2 and Cap3 from the concepts collection by
' string key, sets Total, and splits it into Exento and Gravado. The exempt part is copied into a
' matching "EX" concept, and in some branches the taxable excess is added to PGR1 or PGR2 and the
' exempt part to EXEN. Exempt limits are a number of days of gPARAMS02's daily UMA or daily
' minimum wage. p_21 picks one of three variants by TipoPrimaVacacional, and the proportional
' variant reads the totals of 20 and 20A, so those must be computed first.
Imports MinetraLogic
Imports MinetraCore
Imports System.Data
Imports System.Data.SqlClient

Imports LORVAVEX.ESPIRIT
Imports System.Windows.Forms

Partial Public Class CLS_SOLBENO
    Implements I_FORMULARIO
    ''' <summary>
    ''' Sunday premium: Cap2 takes precedence over Cap1, and only the Cap1 path checks the exclusion
    ''' lists and the rest day. The exempt cap is one daily limit per Sunday. Example: Cap2 = 2,
    ''' SueldoDiario = 500, PrimaDominical = 0.25 gives Total 250; with a limit of 100 the cap is
    ''' 200, so Exento is 200 and Gravado is 50. Nothing is returned; results live in mCONCEPTOS,
    ''' and an exception only shows a message box, leaving earlier assignments in place.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mSL As Double
                    ' When Capturado is True but both Cap1 and Cap2 are 0, neither inner branch
                    ' runs and Total, Exento and EX19 keep their previous values.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ' IIf evaluates both candidates and returns Object, which is converted
                            ' to Double; Exento_UMA chooses UMA over the minimum wage.
                            mSL = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The test is strict, so a Total exactly equal to the cap goes to the
                            ' Else branch, which gives the same split with Gravado 0.
                            If .Item("19").Total > mSL * .Item("19").Cap2 Then
                                .Item("EX19").Total = mSL * .Item("19").Cap2
                                .Item("19").Exento = mSL * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' The worker's key is wrapped in commas, so the parameter list must be
                            ' comma-delimited with commas at both ends: ",A,B," matches "B" but
                            ' not "AB". InStr returns 0 when the key is absent. Each exclusion
                            ' clears Capturado and exits without touching Total or EX19.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' A worker with Sunday as either rest day earns no premium through
                            ' Cap1.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            mSL = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > mSL * .Item("19").Cap1 Then
                                .Item("EX19").Total = mSL * .Item("19").Cap1
                                .Item("19").Exento = mSL * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacations, fully taxable. When captured, Cap1 is a number of days paid at SueldoDiario and
    ''' is copied into DVAC.Cap1; otherwise Cap2 is taken as the amount. When not captured,
    ''' DVAC.Total is the day count. Example: DVAC.Total = 6 and SueldoDiario = 400 give Total 2400
    ''' and Cap1 = 6.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Capturado = True Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' If DVAC.Total is 0 or negative, Total keeps its earlier value, but
                        ' Exento and Gravado below are still recomputed from it.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation premium dispatcher. A captured premium is computed here against a flat 15-day
    ''' exempt limit, with no annual accumulation and no change to PGR1 or EXEN. Otherwise
    ''' TipoPrimaVacacional selects the proportional ("P"), anniversary ("A") or captured ("C")
    ''' variant, and any other value leaves concept 21 untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mExentoTotal As Double
            With mCONCEPTOS
                ' Fifteen days of the chosen daily limit; for example, a daily UMA of 100 gives
                ' 1500.
                mExentoTotal = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        ' f_pvaca is a percentage and Cap1 a day count: 6 days × 400 × 25/100 =
                        ' 600.
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    Else
                        .Item("21").Total = 0
                    End If
                    .Item("EX21").Total = 0
                    If .Item("21").Total <> 0 Then
                        If mExentoTotal > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = mExentoTotal
                            .Item("21").Exento = mExentoTotal
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    End If
                Else
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional premium: a percentage of the vacation pay in concepts 20 and 20A, split against
    ''' what remains of the year's 15-day exemption. If Capturado is True, Cap1 (days), Cap2
    ''' (amount) or Cap3 (percentage of 20 + 20A) is used, in that order. Without an annual
    ''' collection, the whole limit applies to this payment alone.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mExentoTotal As Double
            Dim mEXENANUAL As Double
            With mCONCEPTOS
                mExentoTotal = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 <> 0 Then
                        ' Example: 20 and 20A totalling 2400 with Cap3 = 25 give 600.
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    ' Cap1 receives the combined vacation days from 20 and 20A, so it reflects the
                    ' days the premium was based on.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If
                If mCONCEPTOSANUALES IsNot Nothing Then
                    With mCONCEPTOSANUALES.Item("EX21")
                        ' At the start of the year nothing has been used yet, so the full limit is
                        ' available; after that, the year's accumulated EX21 is subtracted.
                        If mPERIODO.IsAnioInicio Then
                            mEXENANUAL = mExentoTotal
                        Else
                            ' Values are compared as strings, so only an exact textual match
                            ' yields 0; otherwise the difference is taken, and a negative result
                            ' is clamped to 0 below. Example: limit 1500 and accumulated 900 leave
                            ' 600.
                            If mExentoTotal.ToString = .AcumuladoAnual.ToString Then
                                mEXENANUAL = 0
                            Else
                                mEXENANUAL = mExentoTotal - .AcumuladoAnual
                            End If
                        End If
                    End With

                    If mEXENANUAL < 0 Then mEXENANUAL = 0
                    ' Example: 600 remaining and Total 1000 take the middle branch, giving EX21
                    ' 600, PGR1 += 400, Exento 600 and Gravado 400. If the remaining amount
                    ' exceeds Total, all of it is exempt; if nothing remains, all of it is
                    ' taxable.
                    If mEXENANUAL > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf mEXENANUAL > 0 Then
                        .Item("EX21").Total = mEXENANUAL
                        .Item("PGR1").Total += (.Item("21").Total - mEXENANUAL)
                        .Item("21").Exento = mEXENANUAL
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    If mExentoTotal > .Item("21").Total And .Item("21").Total >= 0 Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += (.Item("21").Total - mExentoTotal)
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = mExentoTotal
                        .Item("21").Exento = mExentoTotal
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' EXEN is added to rather than assigned, so this call's EX21 is added to whatever
                ' EXEN already holds.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary premium: paid only when the hire anniversary falls inside the evaluation window.
    ''' For "PA" the window is the period itself; for "IM" or "FM" it is the accumulation month, and
    ''' only the month's first or last period respectively qualifies. Days and percentage come from
    ''' the integration table row for the worker's type and seniority year.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Declared outside Try; if no table row matches, both stay 0, so Total becomes 0.
        Dim DiasVacaciones As Integer = 0
        Dim PorPrimaAniversario As Integer = 0
        Try
            Dim mEXENANUAL As Double
            With mCONCEPTOS
                Dim mExentoTotal As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                Dim miAntiguedad As Double
                ' A FechaIngreso of Date.MinValue is treated as unset, and the registration date
                ' is used instead.
                Dim mFechaIngreso As Date = IIf(mTRABAJADOR.FechaIngreso = Date.MinValue, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                ' A 29 February hire date is moved to 28 February in a non-leap year, so the
                ' anniversary string built next is a valid date.
                If Not mPERIODO.IsBisiesto And mFechaIngreso.Day.ToString = "29" And mFechaIngreso.Month.ToString = "2" Then mFechaIngreso = mFechaIngreso.AddDays(-1)
                ' Built as day/month/year text and converted implicitly to Date in the comparisons
                ' below, which relies on a day-first culture setting.
                Dim mDiaCumpleAniversario As String = mFechaIngreso.Day.ToString & "/" & mFechaIngreso.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                Dim bDiaCumple As Boolean = False

                ' With any frequency other than PA, IM or FM, bDiaCumple stays False: nothing is
                ' computed, but EXEN still receives the current EX21 total at the end.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    FechaInicial = mPERIODO.FechaInicial
                    FechaFinal = mPERIODO.FechaFinal
                    bDiaCumple = True

                End If

                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    ' First and last day of the accumulation month; Dias_Mes supplies the month's
                    ' last day.
                    FechaInicial = "1" & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                    FechaFinal = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        bDiaCumple = True
                    End If
                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        bDiaCumple = True
                    End If

                End If
                ' The worker must be hired before the window and the anniversary must lie inside
                ' it. Example: hired 15/3/2018, with a window of 1/3/2024 to 31/3/2024 in a
                ' qualifying period, so the anniversary 15/3/2024 triggers payment.
                If bDiaCumple = True And mFechaIngreso < FechaInicial And FechaInicial <= mDiaCumpleAniversario And FechaFinal >= mDiaCumpleAniversario Then

                    ' Seniority is counted up to two months before the period start, in whole
                    ' 365-day years, plus one for the year being completed. Example: 15/3/2018 to
                    ' 1/1/2024 is 2118 days, which is 5.8 years, truncated to 5 and raised to 6.
                    miAntiguedad = DateDiff(DateInterval.Day, mFechaIngreso, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                    miAntiguedad = Decimal.Truncate(miAntiguedad)
                    miAntiguedad += 1
                    ' The filter compares antiguedad as quoted text, and only the first matching
                    ' row is used.
                    Dim mRow() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim + "' AND antiguedad = '" & miAntiguedad & "'")
                    If mRow.Length > 0 Then
                        DiasVacaciones = mRow(0)("dias_vacaciones")
                        PorPrimaAniversario = mRow(0)("porcentaje_prima")
                    End If
                    ' Example: 12 days × 400 × 25/100 = 1200; Cap1 records the 12 days.
                    .Item("21").Total = DiasVacaciones * mTRABAJADOR.SueldoDiario * (PorPrimaAniversario / 100)
                    .Item("21").Cap1 = DiasVacaciones
                    ' Same remaining-annual-exemption logic as the proportional variant, with
                    ' trimmed strings in the comparison; none of these branches changes PGR1.
                    If mCONCEPTOSANUALES IsNot Nothing Then
                        With mCONCEPTOSANUALES.Item("EX21")
                            If mPERIODO.IsAnioInicio Then
                                mEXENANUAL = mExentoTotal
                            Else
                                If mExentoTotal.ToString.Trim = .AcumuladoAnual.ToString.Trim Then
                                    mEXENANUAL = 0
                                Else
                                    mEXENANUAL = mExentoTotal - .AcumuladoAnual
                                End If
                            End If
                        End With
                        If mEXENANUAL < 0 Then mEXENANUAL = 0
                        If mEXENANUAL > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf mEXENANUAL > 0 Then
                            .Item("EX21").Total = mEXENANUAL
                            .Item("21").Exento = mEXENANUAL
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf mEXENANUAL = 0 Then
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    Else
                        ' Without annual data, the excess above the 15-day limit is added to PGR1.
                        If .Item("21").Total > mExentoTotal Then
                            .Item("EX21").Total = mExentoTotal
                            .Item("PGR1").Total += (.Item("21").Total - mExentoTotal)
                            .Item("21").Exento = mExentoTotal
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured premium: with both Cap1 and Cap2 set, it is days × SueldoDiario × Cap2 percent;
    ''' otherwise Cap3 is taken as the amount. When reached from p_21, Capturado is False, so only a
    ''' nonzero Cap3 recomputes Total; otherwise the existing Total is split.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mEXENANUAL As Double
            With mCONCEPTOS
                Dim mExentoTotal As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("21").Capturado = True Or .Item("21").Cap3 <> 0 Then
                    If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If
                If mCONCEPTOSANUALES IsNot Nothing Then
                    With mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            mEXENANUAL = mExentoTotal
                        Else
                            ' There is no string-equality step here; the plain difference is
                            ' clamped to 0 on the next line.
                            mEXENANUAL = mExentoTotal - .AcumuladoAnual
                        End If
                    End With
                    If mEXENANUAL < 0 Then mEXENANUAL = 0
                    ' When the remaining exemption equals Total, the Else branch gives the same
                    ' fully exempt split.
                    If mEXENANUAL > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = mEXENANUAL
                        .Item("21").Exento = mEXENANUAL
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                Else
                    If mExentoTotal > .Item("21").Total And .Item("21").Total >= 0 Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = mExentoTotal
                        .Item("21").Exento = mExentoTotal
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If

                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Cap1 is the amount; the award is fully taxable. If not captured, the existing
    ''' Total is kept and split as all taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("22").Capturado = True Then
                    .Item("22").Total = .Item("22").Cap1
                End If
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as concept 22: Cap1 is the amount when captured, and the whole Total is taxable.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Capturado = True Then
                    .Item("29").Total = .Item("29").Cap1
                End If
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Year-end bonus, with a 30-day exempt limit reduced by the year's accumulated EX30. Even when
    ''' not captured, Total is recomputed as Cap1 days × SueldoDiario. mANUALES is used without a
    ''' Nothing check. Example: daily UMA 100 gives 3000; 1000 accumulated leaves 2000, and a Total
    ''' of 5000 gives EX30 2000 and PGR2 += 3000.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("30").Capturado = True Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            Dim mEXENTOMAX As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' An exact string match means the limit is used up; otherwise the remainder is taken,
            ' and the next line clamps negatives to 0.
            If CStr(mEXENTOMAX) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then mEXENTOMAX = 0 Else mEXENTOMAX = mEXENTOMAX - mANUALES.Item("EX30").AcumuladoAnual
            mEXENTOMAX = IIf(mEXENTOMAX <= 0, 0, mEXENTOMAX)

            If mCONCEPTOS.Item("30").Total > mEXENTOMAX Then
                mCONCEPTOS.Item("EX30").Total = mEXENTOMAX
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mEXENTOMAX
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                ' In this branch EX30 equals Total, so PGR2 is increased by zero.
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Profit sharing: when captured, the first nonzero of Cap1, Cap2 and Cap3 is the amount. The
    ''' 15-day exempt limit applies to this payment alone, with no annual accumulation. Example:
    ''' limit 1500 and Total 4000 give EX31 1500, PGR2 += 2500 and Gravado 2500.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31").Capturado = True Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                End If
                Dim mEXENTOMAX As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("31").Total > mEXENTOMAX Then
                    .Item("EX31").Total = mEXENTOMAX
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = mEXENTOMAX
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
End Class
