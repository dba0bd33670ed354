' Computes overtime, worked-holiday, worked-rest-day and double-shift pay, splitting each into
' exempt and taxed parts stored on entries of a concept collection keyed by codes such as "10",
' "11", "17", "18" and "10C", plus the "EX…" and "EXEN" exempt totals. p_10_HORAS_EXTRAS_ first
' folds the time records into one aggregate per week. For each week it then spends one shared
' exempt budget, in order, on double overtime, holidays, rest days and fixed overtime. Each of
' these is priced by a private helper that returns a Double array of total, exempt, taxed and
' running exempt amounts. Triple overtime has its own helper and is fully taxed. p_17 and p_18
' assign Exento and EX17/EX18 outright, while p_10_HORAS_EXTRAS_ adds to them, so whichever runs
' later decides those values.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_TORTANOR_523
    Implements I_FORMULARIO

    ''' <summary>
    ''' Fills concepts "10", "11", "17", "18", "10C" and their exempt counterparts from the weekly
    ''' time records, then adds the exempt totals into "EXEN". It does nothing when mCONCEPTOSHrs is
    ''' Nothing. Weeks flagged as truncated are skipped entirely in the pricing pass. Any exception
    ''' is shown in a message box instead of being raised. No value is assigned as the function
    ''' result, so callers get Nothing.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If Not mCONCEPTOSHrs Is Nothing Then
            Try
                With mPERIODO
                    With mCONCEPTOS

                        ' Only these three entries are reset; "17", "18", "10C", "EX17", "EX18"
                        ' and "EXEN" are added onto whatever values they already hold when this
                        ' runs.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0
                        ' Running exempt amount handed to each helper as AcumEx so that helpers
                        ' with a second validation can cap against what earlier concepts of the
                        ' same week already used.
                        Dim AcumTGrav As Double = 0
                        Dim mTIEMPoEXNUEVO As CLS_TIEMPoEXTRA
                        Dim mTIEMPoEXTOTALES As New CLS_TIEMPoEXTRA_COLLECTION
                        Dim arr() As Double
                        Dim arrExT() As Double
                        Dim arrFest() As Double
                        Dim arrDesc() As Double
                        Dim arrExF() As Double
                        Dim MontoExSem As Double
                        ' Week of the previous record; starting at 0 means a first record whose
                        ' week is 0 takes the lookup branch instead of creating a new aggregate.
                        Dim SemAnt As Integer = 0
                        ' Counts raw records, not weeks; it later reaches SUB_DESCANSO_ as
                        ' nExentos, where it multiplies the rest-day cap (3 records with a rate of
                        ' 100 give 100 × 5 × 3 = 1500).
                        Dim iContadorRegistros As Integer = 0


                        For Each mTIEMPos As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                            iContadorRegistros = iContadorRegistros + 1
                            ' Grouping compares only with the immediately preceding record, so
                            ' records of one week must be contiguous to land in a single
                            ' aggregate.
                            If mTIEMPos.Semana <> SemAnt Then
                                mTIEMPoEXNUEVO = New CLS_TIEMPoEXTRA
                                mTIEMPoEXNUEVO.ClaveConcepto = mTIEMPos.Semana.ToString
                            Else
                                ' Aggregates are looked up by the week number as a string, the
                                ' same key stored in ClaveConcepto when the aggregate was created.
                                mTIEMPoEXNUEVO = mTIEMPoEXTOTALES.Item(mTIEMPos.Semana.ToString)
                            End If
                            mTIEMPoEXNUEVO.DescansoActuales = mTIEMPoEXNUEVO.DescansoActuales + mTIEMPos.DescansoActuales
                            mTIEMPoEXNUEVO.DescansoAnteriores = mTIEMPoEXNUEVO.DescansoAnteriores + mTIEMPos.DescansoAnteriores
                            mTIEMPoEXNUEVO.DescansoTotal = mTIEMPoEXNUEVO.DescansoTotal + mTIEMPos.DescansoTotal

                            mTIEMPoEXNUEVO.FestivoActual = mTIEMPoEXNUEVO.FestivoActual + mTIEMPos.FestivoActual
                            mTIEMPoEXNUEVO.FestivoAnteriores = mTIEMPoEXNUEVO.FestivoAnteriores + mTIEMPos.FestivoAnteriores
                            mTIEMPoEXNUEVO.FestivoTotal = mTIEMPoEXNUEVO.FestivoTotal + mTIEMPos.FestivoTotal

                            mTIEMPoEXNUEVO.HorasExtraActuales = mTIEMPoEXNUEVO.HorasExtraActuales + mTIEMPos.HorasExtraActuales
                            mTIEMPoEXNUEVO.HorasExtraAnteriores = mTIEMPoEXNUEVO.HorasExtraAnteriores + mTIEMPos.HorasExtraAnteriores
                            mTIEMPoEXNUEVO.HorasExtraTotales = mTIEMPoEXNUEVO.HorasExtraTotales + mTIEMPos.HorasExtraTotales

                            mTIEMPoEXNUEVO.HorasExtra_fijas = mTIEMPoEXNUEVO.HorasExtra_fijas + mTIEMPos.HorasExtra_fijas
                            ' A week counts as truncated if any one of its records is.
                            mTIEMPoEXNUEVO.IsSemanaTrunca = mTIEMPoEXNUEVO.IsSemanaTrunca Or mTIEMPos.IsSemanaTrunca

                            ' Period key and week are overwritten per record, so the aggregate
                            ' keeps the values of its last record.
                            mTIEMPoEXNUEVO.ClavePeriodo = mTIEMPos.ClavePeriodo
                            mTIEMPoEXNUEVO.Semana = mTIEMPos.Semana

                            ' A new aggregate is added only after its first record has been summed
                            ' in; later records of the same week update it through the lookup
                            ' above.
                            If mTIEMPos.Semana <> SemAnt Then mTIEMPoEXTOTALES.Add(mTIEMPoEXNUEVO)
                            SemAnt = mTIEMPos.Semana
                        Next
                        ' Reset so the pricing pass below starts with no previous week.
                        SemAnt = 0
                        'ACUMULADOR DE MONTO EXENTO POR UMA  O SMMDF
                        Dim MontoEx As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        'COMIENZA EL CONTEO
                        For Each mTIEMPos As CLS_TIEMPoEXTRA In mTIEMPoEXTOTALES
                            'calculo del importe 1 semana = 5 salarios minimos
                            Dim Cont5xSem As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            ' acumulador que indica el total maximo que puede estar exento a la semana de las horas extras
                            Dim ExTopeMax As Double = MontoEx * Cont5xSem
                            ' AcumTGrav restarts when the week changes; the exempt budget
                            ' ExTopeMax is re-created on every pass regardless, at 5 daily rates,
                            ' or 10 when the period category starts with "Q".
                            If mTIEMPos.Semana <> SemAnt Then
                                AcumTGrav = 0
                            End If
                            ' Total raw record count, passed as the nExentos argument of every
                            ' helper below.
                            Dim acum As Double = iContadorRegistros
                            ' Hours up to 36 are paid double and the excess triple: 40 hours gives
                            ' 36 double and 4 triple, 20 hours gives 20 double and 0 triple. Both
                            ' are added to whatever the aggregate already holds.
                            Dim nExentos5 As Integer = 36
                            mTIEMPos.HorasExtraDobles += IIf(mTIEMPos.HorasExtraActuales >= nExentos5, nExentos5, mTIEMPos.HorasExtraActuales)
                            mTIEMPos.HorasExtraTriples += IIf(mTIEMPos.HorasExtraActuales >= nExentos5, mTIEMPos.HorasExtraActuales - nExentos5, 0)

                            ' The flag is read from the current week, so each week decides for
                            ' itself. SemAnt is only updated inside this block.
                            If Not mTIEMPos.IsSemanaTrunca Then
                                ' Prices the double hours; arr(0) is the pay, arr(1) the exempt
                                ' part after the helper's weekly cap, arr(3) the helper's running
                                ' exempt amount.
                                arr = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mTIEMPos.HorasExtraDobles, 0, acum, AcumTGrav, .Item("10").Exento_UMA)
                                .Item("10").Cap1 += mTIEMPos.HorasExtraDobles
                                .Item("10").Total += arr(0)
                                ' arr(3) already comes back as AcumEx plus this call's exempt
                                ' amount (or the cap), and that whole value is added to AcumTGrav.
                                AcumTGrav += arr(3)
                                MontoExSem = arr(1)

                                ' Books at most the remaining weekly budget. With a rate of 100
                                ' the budget is 500; an exempt amount of 450 books 450 and leaves
                                ' 50, while 600 books 500 and leaves 0.
                                If MontoExSem >= ExTopeMax Then
                                    .Item("EX10").Total += ExTopeMax
                                    .Item("10").Exento += ExTopeMax
                                    ' Gravado is recomputed from the accumulated Total and Exento
                                    ' across all weeks processed so far, not from this week alone.
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    ExTopeMax = 0
                                Else
                                    .Item("EX10").Total += arr(1)
                                    .Item("10").Exento += arr(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    ExTopeMax = ExTopeMax - arr(1)
                                    ExTopeMax = IIf(ExTopeMax <= 0, 0, ExTopeMax)
                                End If

                                ' Triple hours are priced by their own helper and booked with no
                                ' exempt part at all.
                                arrExT = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mTIEMPos.HorasExtraTriples)
                                .Item("11").Cap1 += mTIEMPos.HorasExtraTriples
                                .Item("11").Total += arrExT(0)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                ' Holidays use the "17" entry's own UMA flag for the helper, while
                                ' the budget ExTopeMax still comes from the "10" flag.
                                arrFest = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mTIEMPos.FestivoActual, 0, acum, AcumTGrav, .Item("17").Exento_UMA)
                                .Item("17").Cap1 += mTIEMPos.FestivoActual
                                .Item("17").Total += arrFest(0)
                                AcumTGrav += arrFest(3)

                                MontoExSem = arrFest(1)

                                ' While budget remains, the exempt amount from SUB_FESTIVO_, up to
                                ' the remaining budget, is booked and the budget is then closed. The zero-adding
                                ' branches only recompute Gravado and close the budget.
                                If MontoExSem >= ExTopeMax Or (ExTopeMax > 0 And Not .Item("17").Total = 0 And mTIEMPos.FestivoActual > 0) Then
                                    ' Example: with 50 left in the budget and a holiday exempt
                                    ' amount of 30, 30 is booked and the budget drops to 0, not to
                                    ' 20. With 50 left and 80 exempt, 50 is booked.
                                    If ExTopeMax > 0 Then
                                        'exento
                                        .Item("EX17").Total += Math.Min(arrFest(1), ExTopeMax)
                                        .Item("17").Exento += Math.Min(arrFest(1), ExTopeMax)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        ExTopeMax = 0
                                    ElseIf Not .Item("17").Total = 0 And MontoExSem > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        ExTopeMax = 0
                                    End If
                                Else
                                    ' Reached when the exempt amount is below the budget and the
                                    ' second clause above fails, which happens when the budget is
                                    ' already 0, "17" has no total or no holiday days were
                                    ' recorded. A nonzero exempt amount is then booked and the
                                    ' budget reduced. With zero holiday days the helper returns
                                    ' all zeros and nothing changes here.
                                    If MontoExSem <> 0 Then
                                        .Item("EX17").Total += MontoExSem
                                        .Item("17").Exento += MontoExSem
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        ExTopeMax = ExTopeMax - MontoExSem
                                        ExTopeMax = IIf(ExTopeMax <= 0, 0, ExTopeMax)
                                    ElseIf Not .Item("17").Total = 0 And MontoExSem > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        ExTopeMax = 0
                                    End If
                                End If

                                ' Rest days pass the raw record count as nExentos, which sizes
                                ' SUB_DESCANSO_'s internal cap.
                                arrDesc = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mTIEMPos.DescansoActuales, 0, acum, AcumTGrav, .Item("18").Exento_UMA)
                                .Item("18").Cap1 += mTIEMPos.DescansoActuales
                                .Item("18").Total += arrDesc(0)
                                AcumTGrav += arrDesc(3)
                                MontoExSem = arrDesc(1)


                                ' Takes the rest of the budget when the exempt amount reaches it,
                                ' for example budget 200 and exempt 300 books 200.
                                If MontoExSem >= ExTopeMax And ExTopeMax > 0 Then
                                    .Item("EX18").Total += ExTopeMax
                                    .Item("18").Exento += ExTopeMax
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    ExTopeMax = 0
                                ElseIf MontoExSem > 0 And ExTopeMax > 0 And MontoExSem < ExTopeMax Then
                                    .Item("EX18").Total += arrDesc(1)
                                    .Item("18").Exento += arrDesc(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    ExTopeMax = ExTopeMax - arrDesc(1)
                                    ExTopeMax = IIf(ExTopeMax <= 0, 0, ExTopeMax)
                                ElseIf Not .Item("18").Total = 0 And MontoExSem >= 0 Then
                                    .Item("EX18").Total += 0
                                    .Item("18").Exento += 0
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    ExTopeMax = 0
                                End If


                                ' Fixed overtime is the last claimant on the week's budget, so it
                                ' receives only what double overtime, holidays and rest days left.
                                arrExF = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mTIEMPos.HorasExtra_fijas, 0, acum, AcumTGrav, .Item("10C").Exento_UMA)
                                .Item("10C").Cap1 += mTIEMPos.HorasExtra_fijas
                                .Item("10C").Total += arrExF(0)
                                ' Here the exempt amount arrExF(1), not arrExF(3), is added to the
                                ' running accumulator.
                                AcumTGrav += arrExF(1)
                                MontoExSem = arrExF(1)

                                If MontoExSem >= ExTopeMax And ExTopeMax > 0 Then
                                    ' Exempt fixed overtime is booked into "EX10", the same total
                                    ' used for double overtime, while Exento goes to "10C".
                                    .Item("EX10").Total += ExTopeMax
                                    .Item("10C").Exento += ExTopeMax
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    ExTopeMax = 0
                                ElseIf MontoExSem > 0 And ExTopeMax > 0 And MontoExSem < ExTopeMax Then
                                    .Item("EX10").Total += arrExF(1)
                                    .Item("10C").Exento += arrExF(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    ExTopeMax = ExTopeMax - arrExF(1)
                                    ExTopeMax = IIf(ExTopeMax <= 0, 0, ExTopeMax)
                                ElseIf Not .Item("10C").Total = 0 And MontoExSem >= 0 Then
                                    .Item("EX10").Total += 0
                                    .Item("10C").Exento += 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    ExTopeMax = 0
                                End If

                                ' SemAnt advances only for weeks that were priced, because this
                                ' assignment sits inside the non-truncated block.
                                SemAnt = mTIEMPos.Semana
                            End If
                        Next
                        ' Adds the three exempt totals onto "EXEN" without resetting it, so
                        ' repeated calls keep increasing it.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total
                    End With
                End With
            Catch ex As Exception
                ' The error is reported and swallowed; concept values already changed before the
                ' failure stay as they are.
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " + ex.Message)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Prices double overtime at twice the hourly wage, taken as SueldoDiario / 8. It returns
    ''' arr(0) pay, arr(1) exempt, arr(2) taxed and arr(3) running exempt capped at the weekly
    ''' limit. It returns an all-zero array when Horas is not positive.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            With mTRABAJADOR
                With mPERIODO
                    Dim arr(4) As Double
                    If Horas > 0 Then
                        Dim TopeMaxEx As Double
                        Dim ExentoPorSalariosMinimos As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Categories starting with "Q" allow 10 daily rates a week, all others 5.
                        Dim SalarioMinimosPorSemana As Double = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)
                        TopeMaxEx = ExentoPorSalariosMinimos * SalarioMinimosPorSemana

                        ' Example: SueldoDiario 400 and 9 hours gives 400 / 8 × 2 × 9 = 900.
                        arr(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas
                        ' At or below the minimum wage the whole amount is exempt and arr(2) stays
                        ' 0.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            arr(1) = arr(0)
                            arr(3) = arr(0)
                        Else
                            ' Above the minimum wage half is exempt up to the cap: 900 gives 450
                            ' exempt when the cap is 500, but a pay of 1200 gives 500 exempt and
                            ' 700 taxed.
                            If arr(0) / 2 <= TopeMaxEx Then
                                arr(1) = arr(0) / 2
                                arr(2) = arr(0) / 2
                                arr(3) = arr(0) / 2
                            Else
                                arr(1) = TopeMaxEx
                                arr(2) = arr(0) - TopeMaxEx
                                arr(3) = TopeMaxEx
                            End If
                        End If

                        'segunda validación para que no exceda el total de la semana
                        If AcumEx + arr(3) > TopeMaxEx Then
                            ' Example: cap 500, AcumEx 300 and arr(3) 450 exceed the cap, so
                            ' exempt becomes 500 - 300 = 200, never below 0, and arr(3) becomes
                            ' 500.
                            arr(1) = TopeMaxEx - AcumEx
                            If arr(1) < 0 Then arr(1) = 0
                            arr(3) = TopeMaxEx
                        Else
                            ' Otherwise arr(3) becomes the running total, AcumEx plus this call's
                            ' exempt part.
                            arr(3) = AcumEx + arr(3)
                        End If
                    End If

                    Return arr
                End With
            End With
        Catch ex As Exception
            ' After the message the function reaches its end without a Return and yields Nothing.
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices triple overtime at three times SueldoDiario / 8 per hour. arr(0) and arr(2) hold the
    ''' pay and arr(1) stays 0, so nothing is exempt. Non-positive hours give zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Try
            With mTRABAJADOR
                Dim arr(3) As Double
                If Horas > 0 Then
                    ' Example: SueldoDiario 400 and 4 hours gives 400 / 8 × 3 × 4 = 600.
                    arr(0) = mTRABAJADOR.SueldoDiario / 8 * 3 * Horas
                    arr(2) = arr(0)
                    arr(2) = arr(0)
                End If

                Return arr
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices worked holidays at double the daily wage per day. It uses a cap that scales with the
    ''' days rounded up and the same second validation against AcumEx as the double-overtime helper.
    ''' It returns zeros when Dias is not positive.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            With mTRABAJADOR
                Dim arr(4) As Double
                If Dias > 0 Then
                    Dim DiasExentos As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Replaces the incoming nExentos with the day count rounded up: 1.5 days gives
                    ' 2, 2 days stays 2.
                    nExentos = (IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + Decimal.One, Decimal.Truncate(Dias)))
                    ' Example: rate 100 and 1.5 days gives a cap of 100 × 5 × 2 = 1000.
                    Dim TopeMaxEx As Double = DiasExentos * 5 * nExentos

                    ' Example: SueldoDiario 400 and 1.5 days gives 1200, whose half of 600 fits
                    ' under a 1000 cap and is fully exempt.
                    arr(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        arr(1) = arr(0)
                        arr(3) = arr(0)
                    Else
                        If arr(0) / 2 <= TopeMaxEx Then
                            arr(1) = arr(0) / 2
                            arr(2) = arr(0) / 2
                            arr(3) = arr(0) / 2
                        Else
                            arr(1) = TopeMaxEx
                            arr(2) = arr(0) - TopeMaxEx
                            arr(3) = TopeMaxEx
                        End If

                    End If

                    'segunda validación para que no exceda el total de la semana
                    If AcumEx + arr(3) > TopeMaxEx Then
                        ' Trims the exempt part to whatever the cap leaves after AcumEx and pins
                        ' the running value at the cap.
                        arr(1) = TopeMaxEx - AcumEx
                        If arr(1) < 0 Then arr(1) = 0
                        arr(3) = TopeMaxEx
                    Else
                        arr(3) = AcumEx + arr(3)
                    End If

                End If
                Return arr
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices worked rest days at double the daily wage per day, with half exempt up to a cap of 5
    ''' daily rates times nExentos. It has no second validation, so arr(3) is only this call's
    ''' exempt amount and AcumEx does not affect the result.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            With mTRABAJADOR
                Dim arr(4) As Double
                If Dias > 0 Then
                    ' The cap depends on the caller's nExentos; from p_10_HORAS_EXTRAS_ that is
                    ' the raw record count, and a value of 0 makes the cap 0.
                    Dim TopeMaxEx As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos

                    ' Example: SueldoDiario 400 and 1 day gives 800; with a cap of 1500 the exempt
                    ' part is 400.
                    arr(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        arr(1) = arr(0)
                        arr(3) = arr(0)
                    Else
                        If arr(0) / 2 <= TopeMaxEx Then
                            arr(1) = arr(0) / 2
                            arr(2) = arr(0) / 2
                            arr(3) = arr(0) / 2
                        Else
                            arr(1) = TopeMaxEx
                            arr(2) = arr(0) - TopeMaxEx
                            arr(3) = TopeMaxEx
                        End If
                    End If
                End If
                ' Non-positive days return an all-zero array.
                Return arr
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices fixed overtime with SueldoDiario / 7 as the hourly base, doubled, and half exempt up
    ''' to a fixed cap. AcumEx does not change the result.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            With mTRABAJADOR
                With mPERIODO
                    Dim arr(4) As Double
                    If Horas > 0 Then
                        ' Always 5 daily rates, with no "Q" category distinction as in the
                        ' double-overtime helper.
                        Dim TopeMaxEx As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5

                        ' Example: SueldoDiario 350 and 3 hours gives 350 / 7 × 2 × 3 = 300.
                        arr(0) = mTRABAJADOR.SueldoDiario / 7 * 2 * Horas
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            arr(1) = arr(0)
                            arr(3) = arr(0)
                        Else
                            If arr(0) / 2 <= TopeMaxEx Then
                                arr(1) = arr(0) / 2
                                arr(2) = arr(0) / 2
                                arr(3) = arr(0) / 2
                            Else
                                arr(1) = TopeMaxEx
                                arr(2) = arr(0) - TopeMaxEx
                                arr(3) = TopeMaxEx
                            End If
                        End If
                    End If
                    Return arr
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double shifts pay twice the daily wage per captured unit and are fully taxed.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    ' When captured, a quantity in Cap1 takes priority; otherwise Cap2 is used as
                    ' a ready-made amount. Example: Cap1 2 and SueldoDiario 400 gives 1600.
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    ElseIf .Item("15").Cap2 <> 0 Then
                        .Item("15").Total = .Item("15").Cap2
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    ' Uncaptured entries still compute from Cap1, giving 0 when Cap1 is 0.
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worked holidays: the total is Cap1 days at double wage plus the amount in Cap2. Half is
    ''' exempt up to 5 daily rates when Cap1 is below 2, and up to 10 otherwise. The rate is the UMA
    ''' only when AplicaUma is "SI".
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim VALOR_UMA As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    ' PGR1 accumulates, so each call adds this total again.
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0
                    If .Item("17").Cap1 < 2 Then
                        ' Example: Cap1 1, SueldoDiario 400, Cap2 0 and rate 100 gives 800, whose
                        ' half of 400 is under the 500 cap, so 400 is exempt and 400 taxed.
                        If .Item("17").Total / 2 > VALOR_UMA * 5 Then
                            .Item("17").Exento = VALOR_UMA * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > VALOR_UMA * 10 Then
                            .Item("17").Exento = VALOR_UMA * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    ' EX17 is assigned, replacing any exempt amount p_10_HORAS_EXTRAS_ added
                    ' earlier.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Worked rest days: same exempt rule as p_17_FESTIVOTRABAJADO_. Here the total is recomputed
    ''' only for captured entries, with Cap1 days taking priority over a Cap2 amount.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim VALOR_UMA As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    If .Item("18").Capturado Then
                        If .Item("18").Cap1 <> 0 Then
                            .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2
                        ElseIf .Item("18").Cap2 <> 0 Then
                            .Item("18").Total = .Item("18").Cap2
                        Else
                            .Item("18").Total = 0
                        End If
                    End If
                    ' For uncaptured entries the existing Total is kept, and Exento is still
                    ' recomputed from it.
                    .Item("18").Exento = 0
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > VALOR_UMA * 5 Then
                            .Item("18").Exento = VALOR_UMA * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > VALOR_UMA * 10 Then
                            .Item("18").Exento = VALOR_UMA * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                    ' EX18 is assigned outright, overwriting what p_10_HORAS_EXTRAS_ may have
                    ' added.
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " + ex.Message)
        End Try
    End Function

End Class
