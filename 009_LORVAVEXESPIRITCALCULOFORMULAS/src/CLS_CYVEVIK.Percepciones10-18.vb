' Computes the pay for overtime hours (concepts "10", "11" and "10C"), double shifts ("15"),
' worked holidays ("17") and worked rest days ("18"), and splits each into exempt and taxable
' parts. p_10_HORAS_EXTRAS_ merges the time entries by week and splits each week's hours into
' doubles and triples. It then calls private helpers that return arrays of pay, exempt part,
' taxable part and running exempt total, and draws each exempt part from a per-week budget HH.
' Every method changes the shared concepts collection in place and reads the UMA and minimum-wage
' values from gPARAMS02. p_17_ and p_18_ assign totals and the EX17/EX18 amounts outright, while
' p_10_ adds to them, so the call order decides the final values.
Partial Public Class CLS_CYVEVIK
    Implements I_FORMULARIO

    ''' <summary>
    ''' Works in two passes: it merges entries per week into hACUMULADOR, then prices each merged
    ''' week. AcumEx carries the exempt amount already used within a week from one helper call to
    ''' the next. HH holds what is left of that week's exempt budget, and each concept's exempt part
    ''' is taken from it in order: doubles, holidays, rest days, then fixed hours.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' With no time entries the method leaves every concept untouched, including the totals
        ' reset below.
        If Not mCONCEPTOSHrs Is Nothing Then
            Try
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                ' Only "10", "EX10" and "11" start from zero here. "17", "18", "10C", "EX17" and
                ' "EX18" are added onto whatever values they already hold.
                oCONCEPTOS.Item("10").Total = 0
                oCONCEPTOS.Item("EX10").Total = 0
                oCONCEPTOS.Item("11").Total = 0

                Dim AcumEx As Double = 0
                Dim hACUMULADOR As New CLS_TIEMPoEXTRA_COLLECTION

                Dim oCONCEPTOS_hrs As CLS_TIEMPoEXTRA
                Dim sHORA As CLS_TIEMPoEXTRA
                Dim S As Integer = 0

                ' Counts every input entry, not every week. The count later becomes REPARTIDO,
                ' which SUB_DESCANSO_ uses to size its exempt cap.
                Dim contador As Integer = 0

                ' Entries are merged only when they follow each other with the same Semana. Each
                ' new Semana value starts a fresh accumulator keyed by CStr(Semana).
                For Each sHORA In mCONCEPTOSHrs
                    contador = contador + 1

                    ' S holds the previous entry's week. A change starts a new object; otherwise
                    ' the existing one is fetched back by its week key so that the sums below keep
                    ' growing.
                    If sHORA.Semana <> S Then
                        oCONCEPTOS_hrs = New CLS_TIEMPoEXTRA
                        oCONCEPTOS_hrs.ClaveConcepto = CStr(sHORA.Semana)

                    Else
                        oCONCEPTOS_hrs = hACUMULADOR.Item(CStr(sHORA.Semana))

                    End If

                    oCONCEPTOS_hrs.DescansoActuales = oCONCEPTOS_hrs.DescansoActuales + sHORA.DescansoActuales
                    oCONCEPTOS_hrs.DescansoAnteriores = oCONCEPTOS_hrs.DescansoAnteriores + sHORA.DescansoAnteriores

                    oCONCEPTOS_hrs.DescansoTotal = oCONCEPTOS_hrs.DescansoTotal + sHORA.DescansoTotal
                    oCONCEPTOS_hrs.FestivoActual = oCONCEPTOS_hrs.FestivoActual + sHORA.FestivoActual
                    oCONCEPTOS_hrs.FestivoAnteriores = oCONCEPTOS_hrs.FestivoAnteriores + sHORA.FestivoAnteriores

                    oCONCEPTOS_hrs.FestivoTotal = oCONCEPTOS_hrs.FestivoTotal + sHORA.FestivoTotal
                    oCONCEPTOS_hrs.HorasExtraActuales = oCONCEPTOS_hrs.HorasExtraActuales + sHORA.HorasExtraActuales
                    oCONCEPTOS_hrs.HorasExtraAnteriores = oCONCEPTOS_hrs.HorasExtraAnteriores + sHORA.HorasExtraAnteriores

                    oCONCEPTOS_hrs.HorasExtraTotales = oCONCEPTOS_hrs.HorasExtraTotales + sHORA.HorasExtraTotales
                    oCONCEPTOS_hrs.HorasExtra_fijas = oCONCEPTOS_hrs.HorasExtra_fijas + sHORA.HorasExtra_fijas
                    ' A merged week counts as truncated if any of its entries was, and truncated
                    ' weeks are skipped entirely in the pricing pass.
                    oCONCEPTOS_hrs.IsSemanaTrunca = oCONCEPTOS_hrs.IsSemanaTrunca Or sHORA.IsSemanaTrunca

                    ' ClavePeriodo ends up as the value of the last entry merged into that week.
                    oCONCEPTOS_hrs.ClavePeriodo = sHORA.ClavePeriodo
                    oCONCEPTOS_hrs.Semana = sHORA.Semana


                    ' Added only when the object was just created, so each run of entries for one
                    ' week produces exactly one accumulator entry.
                    If sHORA.Semana <> S Then hACUMULADOR.Add(oCONCEPTOS_hrs)

                    S = sHORA.Semana

                Next

                ' S is reset so that the first priced week restarts AcumEx.
                S = 0

                Dim nExentos As Integer
                Dim nExentos_ACUM As Integer
                Dim HH As New Double
                Dim EXCEDENTE As Double
                Dim EXCEDENTE_UMA As Double
                Dim REPARTIDO As Double
                Dim oRESULT() As Double
                Dim oRESULT_DESC() As Double

                Dim oRESULT_OBTURACION_CARDIACA() As Double

                Dim ResFest() As Double

                'UMA
                EXCEDENTE_UMA = IIf(oCONCEPTOS.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ''HORAS EXTRAS DONDE EL SEXTO DIA ES HABIL
                For Each sHORA In hACUMULADOR
                    ' The weekly exempt budget HH is rebuilt for every merged week. With a
                    ' Categoria starting with "Q" it is 10 times EXCEDENTE_UMA; otherwise it is 5
                    ' times.
                    nExentos = IIf(Mid(oPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                    HH = EXCEDENTE_UMA * nExentos
                    ' AcumEx restarts only when the week changes. S is updated at the end of the
                    ' non-truncated branch, so a truncated week does not move it.
                    If sHORA.Semana <> S Then
                        AcumEx = 0
                    End If
                    ' REPARTIDO is the total entry count, not the number of weeks, and is passed
                    ' as the nExentos argument of every helper.
                    REPARTIDO = contador
                    ' The hour threshold is 18 for "Q" categories and 9 otherwise. Example: with
                    ' 12 actual hours and a non-"Q" category, HorasExtraDobles grows by 9 and
                    ' HorasExtraTriples by 3. With a "Q" category, all 12 hours are doubles.
                    nExentos_ACUM = IIf(Mid(oPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                    If sHORA.HorasExtraActuales >= nExentos_ACUM Then
                        sHORA.HorasExtraDobles += nExentos_ACUM
                    Else
                        sHORA.HorasExtraDobles += sHORA.HorasExtraActuales
                    End If
                    If sHORA.HorasExtraActuales >= nExentos_ACUM Then
                        sHORA.HorasExtraTriples += sHORA.HorasExtraActuales - nExentos_ACUM
                    Else
                        sHORA.HorasExtraTriples += 0
                    End If
                    ''''''HORAS EXTRAS DOBLES--------------------------
                    If Not sHORA.IsSemanaTrunca Then
                        ' Truncated weeks get their doubles and triples counted on the object, but
                        ' nothing is priced or posted to any concept.
                        oRESULT = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, sHORA.HorasExtraDobles, 0, REPARTIDO, AcumEx, oCONCEPTOS.Item("10").Exento_UMA)

                        oCONCEPTOS.Item("10").Cap1 += sHORA.HorasExtraDobles
                        oCONCEPTOS.Item("10").Total += oRESULT(0)

                        ' AcumEx grows by element 3 of the result, the helper's running exempt
                        ' figure, and is then passed on to the holiday and rest-day helpers.
                        AcumEx += oRESULT(3)
                        EXCEDENTE = oRESULT(1)

                        ' The exempt part is taken from the remaining budget. If it covers HH or
                        ' more, only HH is exempt and the budget is used up. Otherwise the whole
                        ' part is exempt and HH shrinks, never below 0. Gravado is always
                        ' recomputed as Total minus Exento.
                        If EXCEDENTE >= HH Then
                            oCONCEPTOS.Item("EX10").Total += HH
                            oCONCEPTOS.Item("10").Exento += HH
                            oCONCEPTOS.Item("10").Gravado = oCONCEPTOS.Item("10").Total - oCONCEPTOS.Item("10").Exento
                            HH = 0
                        Else
                            oCONCEPTOS.Item("EX10").Total += oRESULT(1)
                            oCONCEPTOS.Item("10").Exento += oRESULT(1)
                            oCONCEPTOS.Item("10").Gravado = oCONCEPTOS.Item("10").Total - oCONCEPTOS.Item("10").Exento
                            HH -= oRESULT(1)
                            HH = IIf(HH <= 0, 0, HH)
                        End If
                        ''''''HORAS EXTRAS TRIPLES --------------------
                        oRESULT_DESC = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, sHORA.HorasExtraTriples)

                        ' Triple hours are fully taxable: Exento for "11" is forced to 0 on each
                        ' pass, so Gravado equals the accumulated Total.
                        oCONCEPTOS.Item("11").Cap1 += sHORA.HorasExtraTriples
                        oCONCEPTOS.Item("11").Total += oRESULT_DESC(0)
                        oCONCEPTOS.Item("11").Exento = 0
                        oCONCEPTOS.Item("11").Gravado = oCONCEPTOS.Item("11").Total - oCONCEPTOS.Item("11").Exento
                        ''''''FESTIVOS ACTUALES
                        ResFest = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, sHORA.FestivoActual, 0, REPARTIDO, AcumEx, oCONCEPTOS.Item("17").Exento_UMA)

                        ' Holiday days are priced by SUB_FESTIVO_, whose exempt cap depends on the
                        ' day count rather than on the category letter.
                        oCONCEPTOS.Item("17").Cap1 += sHORA.FestivoActual
                        oCONCEPTOS.Item("17").Total += ResFest(0)

                        ' Unlike the doubles, AcumEx is replaced by the helper's running figure
                        ' here, and only when there were holiday days.
                        If sHORA.FestivoActual > 0 Then AcumEx = ResFest(3)
                        EXCEDENTE = ResFest(1)

                        ' When the exempt part reaches the budget, HH is exempted only if some
                        ' budget remains. With the budget already at 0, Gravado is simply
                        ' recomputed so that the whole new total stays taxable.
                        If EXCEDENTE >= HH Then
                            If HH > 0 Then
                                oCONCEPTOS.Item("EX17").Total += HH
                                oCONCEPTOS.Item("17").Exento += HH
                                oCONCEPTOS.Item("17").Gravado = oCONCEPTOS.Item("17").Total - oCONCEPTOS.Item("17").Exento
                                HH = 0
                            ElseIf oCONCEPTOS.Item("17").Total <> 0 Then
                                oCONCEPTOS.Item("EX17").Total += 0
                                oCONCEPTOS.Item("17").Exento += 0
                                oCONCEPTOS.Item("17").Gravado = oCONCEPTOS.Item("17").Total - oCONCEPTOS.Item("17").Exento
                                HH = 0
                            End If

                        ElseIf EXCEDENTE <> 0 Then
                            ' A nonzero exempt part smaller than the budget is exempted in full
                            ' and consumes that much budget, floored at 0.
                            oCONCEPTOS.Item("EX17").Total += EXCEDENTE
                            oCONCEPTOS.Item("17").Exento += EXCEDENTE
                            oCONCEPTOS.Item("17").Gravado = oCONCEPTOS.Item("17").Total - oCONCEPTOS.Item("17").Exento

                            HH = HH - EXCEDENTE
                            HH = IIf(HH <= 0, 0, HH)

                        ElseIf oCONCEPTOS.Item("17").Total <> 0 And EXCEDENTE > 0 Then

                            oCONCEPTOS.Item("EX17").Total += 0
                            oCONCEPTOS.Item("17").Exento += 0
                            oCONCEPTOS.Item("17").Gravado = oCONCEPTOS.Item("17").Total - oCONCEPTOS.Item("17").Exento
                            HH = 0

                        End If
                        ''''''DESCANSOS ACTUALES
                        ResFest = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, sHORA.DescansoActuales, 0, REPARTIDO, AcumEx, oCONCEPTOS.Item("18").Exento_UMA)

                        'SUMACION DE TOTALES
                        oCONCEPTOS.Item("18").Cap1 += sHORA.DescansoActuales
                        ' Rest-day pay goes to "18". Its exempt cap inside SUB_DESCANSO_ is 5 ×
                        ' daily base × REPARTIDO, so it grows with the number of input entries.
                        oCONCEPTOS.Item("18").Total += ResFest(0)

                        ' As with holidays, AcumEx is replaced by the helper's running figure only
                        ' when rest days exist.
                        If sHORA.DescansoActuales > 0 Then AcumEx = ResFest(3)
                        EXCEDENTE = ResFest(1)

                        ' The same budget rule as for the doubles: exempt up to what remains of
                        ' HH, then recompute Gravado.
                        If EXCEDENTE >= HH Then
                            oCONCEPTOS.Item("EX18").Total += HH
                            oCONCEPTOS.Item("18").Exento += HH
                            oCONCEPTOS.Item("18").Gravado = oCONCEPTOS.Item("18").Total - oCONCEPTOS.Item("18").Exento
                            HH = 0
                        Else
                            oCONCEPTOS.Item("EX18").Total += ResFest(1)
                            oCONCEPTOS.Item("18").Exento += ResFest(1)
                            oCONCEPTOS.Item("18").Gravado = oCONCEPTOS.Item("18").Total - oCONCEPTOS.Item("18").Exento
                            HH -= ResFest(1)
                            HH = IIf(HH <= 0, 0, HH)
                        End If
                        ''''''OBTURACION CARDIACA (FIJAS)
                        oRESULT_OBTURACION_CARDIACA = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, sHORA.HorasExtra_fijas, 0, REPARTIDO, AcumEx, oCONCEPTOS.Item("10C").Exento_UMA)

                        ' Fixed hours go to "10C", but their exempt amount is added to "EX10", so
                        ' "EX10" covers both "10" and "10C".
                        oCONCEPTOS.Item("10C").Cap1 += sHORA.HorasExtra_fijas
                        oCONCEPTOS.Item("10C").Total += oRESULT_OBTURACION_CARDIACA(0)

                        ' AcumEx grows by the exempt part itself, because
                        ' SUB_HORAS_EXTRAS_FIJAS_P_ returns no running total.
                        AcumEx += oRESULT_OBTURACION_CARDIACA(1)
                        EXCEDENTE = oRESULT_OBTURACION_CARDIACA(1)

                        ' Exemption applies only while budget remains. A part at or above the
                        ' budget takes all of it; a smaller positive part takes only its own
                        ' amount.
                        If EXCEDENTE >= HH And HH > 0 Then
                            oCONCEPTOS.Item("EX10").Total += HH
                            oCONCEPTOS.Item("10C").Exento += HH
                            oCONCEPTOS.Item("10C").Gravado = oCONCEPTOS.Item("10C").Total - oCONCEPTOS.Item("10C").Exento
                            HH = 0
                        ElseIf EXCEDENTE > 0 And HH > 0 And EXCEDENTE < HH Then
                            oCONCEPTOS.Item("EX10").Total += oRESULT_OBTURACION_CARDIACA(1)
                            oCONCEPTOS.Item("10C").Exento += oRESULT_OBTURACION_CARDIACA(1)
                            oCONCEPTOS.Item("10C").Gravado = oCONCEPTOS.Item("10C").Total - oCONCEPTOS.Item("10C").Exento
                            HH -= oRESULT_OBTURACION_CARDIACA(1)
                            HH = IIf(HH <= 0, 0, HH)
                        ElseIf oCONCEPTOS.Item("10C").Total <> 0 And EXCEDENTE >= 0 Then

                            ' With no budget or no exempt part, only Gravado is refreshed for a
                            ' nonzero total, and HH is cleared.
                            oCONCEPTOS.Item("EX10").Total += 0
                            oCONCEPTOS.Item("10C").Exento += 0
                            oCONCEPTOS.Item("10C").Gravado = oCONCEPTOS.Item("10C").Total - oCONCEPTOS.Item("10C").Exento
                            HH = 0

                        End If

                        ' The week marker moves only here, so only a priced week prevents the next
                        ' one from resetting AcumEx.
                        S = sHORA.Semana
                    End If
                Next

                ' "EXEN" is added to, not set, so it accumulates across calls. "EX10" already
                ' includes the "10C" exemptions.
                oCONCEPTOS.Item("EXEN").Total += oCONCEPTOS.Item("EX10").Total
                oCONCEPTOS.Item("EXEN").Total += oCONCEPTOS.Item("EX17").Total
                oCONCEPTOS.Item("EXEN").Total += oCONCEPTOS.Item("EX18").Total

            Catch ex As Exception
                ' On any error the message is shown and the method ends, leaving whatever concepts
                ' were already updated as they are.
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Returns [pay, exempt, taxable, running exempt total]; all elements stay 0 when Horas is 0 or
    ''' less. Example with a daily wage of 400, a daily base of 100, a non-"Q" category and 9 hours:
    ''' pay = 400/8*2*9 = 900 and HH = 500. Half the pay, 450, fits, so 450 is exempt, 450 is
    ''' taxable and element 3 is 450. With AcumEx 100, 100+450 exceeds 500, so the exempt part
    ''' becomes 400 and element 3 becomes 500. After a caught error the function returns Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal Horas As Double,
                                                ByVal MontoAnterior As Double,
                                                ByVal nExentos As Integer,
                                                ByVal AcumEx As Double,
                                                ByVal ExentoUMA As Boolean) As Double()
        Dim HH As Double
        Dim RESULT(4) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Dim SAL_EXENTO_UMA As Double = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim diasEXE As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                    HH = SAL_EXENTO_UMA * diasEXE

                    ' The hourly rate is the daily wage over 8, paid double.
                    RESULT(0) = (.SueldoDiario / 8 * 2) * Horas

                    ' At or below the minimum wage, the whole pay is exempt and the taxable
                    ' element stays 0. Above it, half the pay is exempt, limited to HH.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        RESULT(1) = RESULT(0)
                        RESULT(3) = RESULT(0)

                    ElseIf RESULT(0) / 2 <= HH Then
                        RESULT(1) = RESULT(0) / 2
                        RESULT(2) = RESULT(0) / 2
                        RESULT(3) = RESULT(0) / 2

                    Else
                        RESULT(1) = HH
                        RESULT(2) = RESULT(0) - HH
                        RESULT(3) = HH

                    End If

                    ' This limits the week's running exemption to HH: the exempt part shrinks to
                    ' whatever HH leaves after AcumEx, never below 0. Element 2 is not recomputed
                    ' by this step.
                    If AcumEx + RESULT(3) > HH Then
                        RESULT(1) = HH - AcumEx
                        If RESULT(1) < 0 Then
                            RESULT(1) = 0
                        End If
                        RESULT(3) = HH
                    Else
                        RESULT(3) = AcumEx + RESULT(3)
                    End If

                End If

                Return RESULT

            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Triple-hour pay is the daily wage over 8, times 3 per hour, and all of it is placed in the
    ''' taxable element 2. Example: a daily wage of 400 and 3 hours give 450. Elements 1 and 3 stay
    ''' 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal Horas As Double) As Double()
        Dim RESULT(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    RESULT(0) = (.SueldoDiario / 8 * 3) * Horas
                    RESULT(2) = RESULT(0)
                    RESULT(2) = RESULT(0)
                End If

                Return RESULT

            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holiday pay is twice the daily wage per day, with the same [pay, exempt, taxable, running
    ''' exempt] layout and the same AcumEx limit as the doubles helper.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim HH As Double
        Dim RESULT(4) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then

                    Dim SAL_EXENTO_UMA As Double = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The incoming nExentos is replaced by the day count rounded up. Example: 1.5
                    ' days gives 2 and 2 days gives 2, so the cap is 5 × daily base for each
                    ' started day.
                    nExentos = IIf(((Dias - Decimal.Truncate(Dias)) > 0), Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))

                    HH = SAL_EXENTO_UMA * 5 * nExentos

                    RESULT(0) = (.SueldoDiario * 2) * Dias

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        RESULT(1) = RESULT(0)
                        RESULT(3) = RESULT(0)
                    ElseIf RESULT(0) / 2 <= HH Then
                        RESULT(1) = RESULT(0) / 2
                        RESULT(2) = RESULT(0) / 2
                        RESULT(3) = RESULT(0) / 2
                    Else
                        RESULT(1) = HH
                        RESULT(2) = RESULT(0) - HH
                        RESULT(3) = HH
                    End If

                    ' If AcumEx plus this exemption exceeds HH, the exempt part is cut to HH −
                    ' AcumEx (at least 0) and the running total is fixed at HH.
                    If AcumEx + RESULT(3) > HH Then
                        RESULT(1) = HH - AcumEx
                        If RESULT(1) < 0 Then RESULT(1) = 0
                        RESULT(3) = HH
                    Else
                        RESULT(3) = AcumEx + RESULT(3)
                    End If

                End If

                Return RESULT

            End With
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest-day pay is twice the daily wage per day. Unlike SUB_FESTIVO_, the cap multiplier comes
    ''' from the nExentos argument as passed. Example: a daily base of 100 and nExentos 3 give HH =
    ''' 1500.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim HH As Double
        Dim RESULT(4) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then

                    Dim SAL_EXENTO_UMA As Double = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    HH = SAL_EXENTO_UMA * 5 * nExentos

                    RESULT(0) = (.SueldoDiario * 2) * Dias

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        RESULT(1) = RESULT(0)
                        RESULT(3) = RESULT(0)
                    ElseIf RESULT(0) / 2 <= HH Then
                        RESULT(1) = RESULT(0) / 2
                        RESULT(2) = RESULT(0) / 2
                        RESULT(3) = RESULT(0) / 2

                    Else
                        RESULT(1) = HH
                        RESULT(2) = RESULT(0) - HH
                        RESULT(3) = HH
                    End If

                    ' The same running-total limit as in SUB_FESTIVO_.
                    If AcumEx + RESULT(3) > HH Then
                        RESULT(1) = HH - AcumEx
                        If RESULT(1) < 0 Then RESULT(1) = 0
                        RESULT(3) = HH
                    Else
                        RESULT(3) = AcumEx + RESULT(3)
                    End If

                End If

                Return RESULT

            End With
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed-hour pay uses the daily wage over 7, paid double per hour, and a fixed cap of 5 ×
    ''' daily base. Example: a daily wage of 350 and 2 hours give 200; above the minimum wage, 100
    ''' is exempt. No AcumEx limit is applied, and element 3 is just this call's exempt part.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal Horas As Double,
                                                ByVal MontoAnterior As Double,
                                                ByVal nExentos As Integer,
                                                ByVal AcumEx As Double,
                                                ByVal ExentoUMA As Boolean) As Double()
        Dim HH As Double
        Dim RESULT(4) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Dim SAL_EXENTO_UMA As Double = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    HH = SAL_EXENTO_UMA * 5

                    RESULT(0) = (.SueldoDiario / 7 * 2) * Horas

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        RESULT(1) = RESULT(0)
                        RESULT(3) = RESULT(0)
                    ElseIf RESULT(0) / 2 <= HH Then
                        RESULT(1) = RESULT(0) / 2
                        RESULT(2) = RESULT(0) / 2
                        RESULT(3) = RESULT(0) / 2
                    Else
                        RESULT(1) = HH
                        RESULT(2) = RESULT(0) - HH
                        RESULT(3) = HH
                    End If
                End If
                Return RESULT
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured concept uses Cap1 as a number of shifts at twice the daily wage, or else Cap2 as
    ''' a direct amount, or else 0. An uncaptured concept always uses Cap1 × 2 × daily wage. The
    ''' result is fully taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    ElseIf .Item("15").Cap2 <> 0 Then
                        .Item("15").Total = .Item("15").Cap2
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is Cap1 days at twice the daily wage plus the Cap2 amount. Exempt is half the total,
    ''' limited to 5 daily bases when Cap1 is below 2 and to 10 otherwise. Example: with Cap1 1, a
    ''' daily wage of 400 and a base of 100, Total = 800 and the cap is 500, so 400 is exempt.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The base is UMA_Diario only when AplicaUma is exactly "SI"; any other value
                    ' falls back to SalarioMinimoDf.
                    Dim UMA_VALOR As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    ' "PGR1" is added to rather than set, so repeated calls add the holiday total
                    ' again.
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > UMA_VALOR * 5 Then
                            .Item("17").Exento = UMA_VALOR * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If (.Item("17").Total / 2) > (UMA_VALOR * 10) Then
                            .Item("17").Exento = UMA_VALOR * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    ' "EX17" is assigned, replacing any amount p_10_HORAS_EXTRAS_ added to it
                    ' earlier.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is recomputed only when the concept is captured; otherwise the existing Total, such as
    ''' one built by p_10_HORAS_EXTRAS_, is kept. The exempt rule then matches
    ''' p_17_FESTIVOTRABAJADO_. Example: Cap1 2.5 uses the 10-base cap.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim UMA_VALOR As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If .Item("18").Capturado = True Then
                        If .Item("18").Cap1 <> 0 Then
                            .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2
                        ElseIf .Item("18").Cap2 <> 0 Then
                            .Item("18").Total = .Item("18").Cap2
                        Else
                            .Item("18").Total = 0
                        End If
                    End If
                    .Item("18").Exento = 0
                    ' The threshold compares Cap1 even when the total came from Cap2, so with a
                    ' Cap2 amount and Cap1 0 the 5-base cap applies.
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > UMA_VALOR * 5 Then
                            .Item("18").Exento = UMA_VALOR * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If (.Item("18").Total / 2) > (UMA_VALOR * 10) Then
                            .Item("18").Exento = UMA_VALOR * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                    ' Assigning "EX18" replaces any exempt amount accumulated for it by
                    ' p_10_HORAS_EXTRAS_.
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

End Class
