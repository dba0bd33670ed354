' Computes a group of payroll perception concepts for one worker: 05, 06, 07, 08, 08A, overtime
' 10/11, holiday 17, rest day 18 and fixed overtime 10C. Each one writes Total, Cap1, Exento and
' Gravado on items looked up by key in the shared mCONCEPTOS collection. A concept takes its
' captured value (Cap1 when Capturado) or derives one from the worker's daily salary, movement
' dates or the gPARAMS02 parameters. Several functions add with += into the running totals PGR1,
' PGR2 and EXEN, so results depend on what those totals already hold and on call order. p_10
' merges time rows by week and prices each week through private helpers that return Double arrays:
' index 0 is the amount, 1 the exempt part, 2 the taxed part and 3 an exemption accumulator.
Imports MinetraLogic
Imports Minetra.Model

Partial Public Class CLS_CRYSTAL_TALBEVIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Chooses between three sources in priority order: captured DPEND days, then a captured 05
    ''' amount, then an automatic day count that runs only when Operacion trimmed is "N". The
    ''' function returns no value; its results stay in the DPEND and 05 items.
    ''' </summary>
    Public Function p_05_DiasPendientes(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, Operacion As String)
        Try
            With mCONCEPTOS
                ' Both totals are reset first, so a stale amount is cleared when no branch
                ' applies, for example when the captured value is zero or the dates fall outside
                ' the window.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                If .Item("DPEND").Capturado Then
                    ' A captured zero leaves both totals at the zero set above.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1

                        ' Cap1 of 05 holds the day count and Total holds the money; for example 3
                        ' days at SueldoDiario 400 gives Cap1 3 and Total 1200.
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ' Reached only when DPEND is not captured; here Cap1 of 05 is taken as an amount
                ' and is not multiplied by the salary.
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                ElseIf Operacion.Trim = "N" Then
                    ' Automatic days apply only when PercPeriodoAnt is 0 and the last movement is
                    ' "A" or "R"; VB And/Or evaluate both sides.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        ' The movement date must lie inside the previous period, with both ends
                        ' included.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DayOfYear in DateDiff counts whole days between the dates; a
                            ' movement on the 10th with a period starting the 16th gives 6 days.
                            ' Negative results are clamped to 0 on the next line.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0

                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                        If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0

                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If

                    End If
                End If
                ' Runs for every branch, including captured ones, so 05 always ends fully taxed
                ' with Gravado equal to Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            ' The exception is shown and swallowed, so any concept values written before the
            ' failure stay as they are.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces Total; otherwise the Total already present is kept. The whole
    ''' amount is then marked exempt.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Capturado Then .Item("06").Total = .Item("06").Cap1

                ' Exento equals Total and Gravado is 0, the reverse of the split used by 05, 07
                ' and 08.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the captured amount if any and adds Total into PGR1 on every call, so calling it twice
    ''' for one worker counts the amount twice in PGR1.
    ''' </summary>
    Public Function p_07_CompensacionRET(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then .Item("07").Total = .Item("07").Cap1
                ' The addition happens whether or not the value was captured, so a Total already
                ' present is also added.
                .Item("PGR1").Total += .Item("07").Total

                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as p_07 for concept 08: the captured amount overrides Total, Total is added into
    ''' PGR1, and the whole amount is taxed.
    ''' </summary>
    Public Function p_08_CompensacionEXT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then .Item("08").Total = .Item("08").Cap1
                .Item("PGR1").Total += .Item("08").Total

                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, 08A is derived as 16 times a daily base minus the current Total of
    ''' concept 31, so concept 31 must already hold its value for the period. The result is added
    ''' into PGR2.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' la suma de 08a Compensación CCT + 31 Subsidio acreditable SPM
                ' debe ser igual a 2 veces el salario mínimo del área geográfica del trabajador

                .Item("08A").Total = 0

                ' The worker's basic kardex is loaded before the amount is computed.
                With mTRABAJADOR
                    .LoadKardexBasico()
                End With

                ' A captured 08A uses Cap1 directly and skips the derivation from concept 31.
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else


                    ' The base is UMA_Diario when AplicaUma is "SI" and SalarioMinimoDf otherwise;
                    ' for example a base of 100 gives 1600, and with 31 at 300 the value of 08A
                    ' becomes 1300.
                    Dim mOnto8a As Double = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16
                    ' When concept 31 is zero, 08A stays at the 0 set above.
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = mOnto8a - .Item("31").Total
                    End If

                End If
                ' Unlike 07 and 08, this concept feeds PGR2.
                .Item("PGR2").Total += .Item("08A").Total

                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Does nothing when mCONCEPTOSHrs is Nothing. Only the totals of 10, EX10 and 11 are reset
    ''' here; Cap1, Exento and the items 17, 18, 10C, EX17 and EX18 accumulate onto whatever they
    ''' already hold.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If Not mCONCEPTOSHrs Is Nothing Then
            Try
                With mPERIODO
                    With mCONCEPTOS
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0
                        Dim Montoacum As Double = 0
                        Dim Montox As Double
                        Dim mMontox() As Double


                        Dim Semana1 As Integer
                        Dim mHorasExtra As CLS_TIEMPoEXTRA

                        Dim mConcepto1 As CLS_TIEMPoEXTRA

                        Dim mConceptoaux As New CLS_TIEMPoEXTRA_COLLECTION

                        ' p counts every row of mCONCEPTOSHrs and is later passed to the helpers
                        ' as nExentos.
                        Dim p As Integer = 0

                        ' Merges consecutive rows that share a Semana into one aggregate keyed by
                        ' the week number as a string. A week that reappears after a different one
                        ' starts a fresh aggregate, so rows are expected to arrive grouped by
                        ' week.
                        For Each mConcepto1 In mCONCEPTOSHrs
                            p += 1

                            If mConcepto1.Semana <> Semana1 Then
                                mHorasExtra = New CLS_TIEMPoEXTRA
                                mHorasExtra.ClaveConcepto = mConcepto1.Semana.ToString
                            Else
                                ' Same week as the previous row, so the existing aggregate is
                                ' fetched and updated in place.
                                mHorasExtra = mConceptoaux.Item(mConcepto1.Semana.ToString)
                            End If

                            mHorasExtra.DescansoActuales += mConcepto1.DescansoActuales
                            mHorasExtra.DescansoAnteriores += mConcepto1.DescansoAnteriores
                            mHorasExtra.DescansoTotal += mConcepto1.DescansoTotal
                            mHorasExtra.FestivoActual += mConcepto1.FestivoActual
                            mHorasExtra.FestivoAnteriores += mConcepto1.FestivoAnteriores
                            mHorasExtra.FestivoTotal += mConcepto1.FestivoTotal
                            mHorasExtra.HorasExtraActuales += mConcepto1.HorasExtraActuales
                            mHorasExtra.HorasExtraAnteriores += mConcepto1.HorasExtraAnteriores
                            mHorasExtra.HorasExtraTotales += mConcepto1.HorasExtraTotales
                            mHorasExtra.HorasExtra_fijas += mConcepto1.HorasExtra_fijas
                            ' A single truncated row marks the whole week as truncated.
                            mHorasExtra.IsSemanaTrunca = mHorasExtra.IsSemanaTrunca Or mConcepto1.IsSemanaTrunca

                            mHorasExtra.ClavePeriodo = mConcepto1.ClavePeriodo
                            mHorasExtra.Semana = mConcepto1.Semana

                            ' Only new aggregates are added; existing ones were changed through
                            ' the reference fetched above.
                            If mConcepto1.Semana <> Semana1 Then mConceptoaux.Add(mHorasExtra)

                            Semana1 = mConcepto1.Semana

                        Next
                        Semana1 = 0
                        ' The exempt base follows the Exento_UMA flag of concept 10 and is used
                        ' for every concept priced in the loop.
                        Dim MontoExcento As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        For Each mConcepto1 In mConceptoaux
                            ' Categories whose first letter is "Q" get factor 10, all others 5;
                            ' with a base of 100 that makes a weekly exempt cap of 1000 or 500.
                            Dim FactorCategoria As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                            ' MontoExentoHE is recomputed for each week and then used up in turn
                            ' by 10, 17, 18 and 10C within that week.
                            Dim MontoExentoHE = MontoExcento * FactorCategoria
                            ' The accumulator restarts when the week differs from the last priced
                            ' week; Semana1 is updated only for non-truncated weeks.
                            If mConcepto1.Semana <> Semana1 Then Montoacum = 0
                            Dim nExentos As Double = p
                            'Calculo de Horas Extras Semanales Dobles Actuales
                            Dim Max_Gravado_HEx As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                            ' Up to Max_Gravado_HEx hours (9, or 18 for "Q") count as doubles and
                            ' the rest as triples; 12 hours in a non-Q period give 9 doubles and 3
                            ' triples.
                            mConcepto1.HorasExtraDobles += IIf(mConcepto1.HorasExtraActuales >= Max_Gravado_HEx, Max_Gravado_HEx, mConcepto1.HorasExtraActuales)
                            mConcepto1.HorasExtraTriples += IIf(mConcepto1.HorasExtraActuales >= Max_Gravado_HEx, mConcepto1.HorasExtraActuales - Max_Gravado_HEx, 0)

                            ' Truncated weeks are skipped entirely, so their hours reach neither
                            ' Cap1 nor any total.
                            If Not mConcepto1.IsSemanaTrunca Then
                                mMontox = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mConcepto1.HorasExtraDobles, 0, nExentos, Montoacum, .Item("10").Exento_UMA)
                                .Item("10").Cap1 += mConcepto1.HorasExtraDobles
                                .Item("10").Total += mMontox(0)
                                Montoacum += mMontox(3)
                                Montox = mMontox(1)
                                ' When the week's exempt part reaches the remaining cap, only the
                                ' cap is exempted and the cap is used up; otherwise the full
                                ' exempt part is taken and the cap shrinks by it.
                                If Montox >= MontoExentoHE Then
                                    .Item("EX10").Total += MontoExentoHE
                                    .Item("10").Exento += MontoExentoHE
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    MontoExentoHE = 0
                                Else
                                    .Item("EX10").Total += mMontox(1)
                                    ' PGR1 receives the taxed part of doubles only in this branch.
                                    .Item("PGR1").Total += mMontox(2)
                                    .Item("10").Exento += mMontox(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    MontoExentoHE -= mMontox(1)
                                    If MontoExentoHE <= 0 Then MontoExentoHE = 0
                                End If

                                ' Triples are fully taxed and their whole amount goes to PGR1.
                                mMontox = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mConcepto1.HorasExtraTriples)
                                .Item("11").Cap1 += mConcepto1.HorasExtraTriples
                                .Item("11").Total += mMontox(0)
                                .Item("PGR1").Total += mMontox(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                'Calculo de Festivos Trabajado Actuales
                                mMontox = SUB_FESTIVO_(mTRABAJADOR,
                                               mPERIODO,
                                               mConcepto1.FestivoActual,
                                               0,
                                               nExentos,
                                               Montoacum,
                                               .Item("17").Exento_UMA
                                               )
                                .Item("17").Cap1 += mConcepto1.FestivoActual
                                .Item("17").Total += mMontox(0)
                                Montoacum += mMontox(3)
                                Montox = mMontox(1)
                                ' The holiday exemption is limited by what is left of the week's
                                ' cap through Math.Min, and the cap is then cleared. Once the cap
                                ' is 0, later holiday amounts in the week stay fully taxed.
                                If Montox >= MontoExentoHE Or (MontoExentoHE > 0 And Not .Item("17").Total = 0 And mConcepto1.FestivoActual > 0) Then
                                    If MontoExentoHE > 0 Then
                                        .Item("EX17").Total += Math.Min(mMontox(1), MontoExentoHE)
                                        .Item("17").Exento += Math.Min(mMontox(1), MontoExentoHE)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        MontoExentoHE = 0
                                    Else
                                        If Not .Item("17").Total = 0 And Montox > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            MontoExentoHE = 0
                                        End If
                                    End If

                                ElseIf Montox = 0 Then
                                    If Not .Item("17").Total = 0 And Montox > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        MontoExentoHE = 0
                                    End If
                                Else
                                    ' Remaining case: a positive exempt amount below the remaining
                                    ' cap is exempted in full and taken off the cap.
                                    .Item("EX17").Total += Montox
                                    .Item("17").Exento += Montox
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    MontoExentoHE -= Montox
                                    If MontoExentoHE <= 0 Then MontoExentoHE = 0

                                End If

                                'Calculo de Descanso Actuales
                                mMontox = SUB_DESCANSO_(mTRABAJADOR,
                                               mPERIODO,
                                               mConcepto1.DescansoActuales,
                                               0,
                                               nExentos,
                                               Montoacum,
                                               .Item("18").Exento_UMA
                                               )
                                .Item("18").Cap1 += mConcepto1.DescansoActuales
                                .Item("18").Total += mMontox(0)
                                Montoacum += mMontox(3)
                                ' For rest days the comparison with the cap uses index 3 of the
                                ' helper result, while the partial branch adds index 1.
                                Montox = mMontox(3)
                                If Montox >= MontoExentoHE And MontoExentoHE > 0 Then
                                    .Item("EX18").Total += MontoExentoHE
                                    .Item("18").Exento += MontoExentoHE
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    MontoExentoHE = 0
                                ElseIf Montox > 0 And MontoExentoHE > 0 And Montox < MontoExentoHE Then
                                    .Item("EX18").Total += mMontox(1)
                                    .Item("18").Exento += mMontox(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    MontoExentoHE -= mMontox(1)
                                    If MontoExentoHE <= 0 Then MontoExentoHE = 0
                                ElseIf Not .Item("18").Total = 0 And Montox >= 0 Then
                                    .Item("EX18").Total += 0
                                    .Item("18").Exento += 0
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    MontoExentoHE = 0
                                End If

                                'Calculo de Horas Extras Semanales Dobles Fijas Actuales
                                mMontox = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mConcepto1.HorasExtra_fijas, 0, nExentos, Montoacum, .Item("10C").Exento_UMA)
                                .Item("10C").Cap1 += mConcepto1.HorasExtra_fijas
                                .Item("10C").Total += mMontox(0)
                                ' Here the accumulator grows by index 1, the exempt part.
                                Montoacum += mMontox(1)
                                Montox = mMontox(1)
                                If Montox >= MontoExentoHE And MontoExentoHE > 0 Then
                                    .Item("EX10").Total += MontoExentoHE
                                    .Item("10C").Exento += MontoExentoHE
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    MontoExentoHE = 0
                                ElseIf Montox > 0 And MontoExentoHE > 0 And Montox < MontoExentoHE Then
                                    .Item("EX10").Total += mMontox(1)
                                    .Item("10C").Exento += mMontox(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    MontoExentoHE -= mMontox(1)
                                    If MontoExentoHE <= 0 Then MontoExentoHE = 0
                                ElseIf Not .Item("10C").Total = 0 And Montox >= 0 Then
                                    .Item("EX10").Total += 0
                                    .Item("10C").Exento += 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    MontoExentoHE = 0
                                End If

                                ' Recording the priced week lets the next aggregate decide whether
                                ' Montoacum restarts.
                                Semana1 = mConcepto1.Semana
                            End If

                        Next

                        ' EX10, EX17 and EX18 are folded into EXEN; EX17 and EX18 are not reset in
                        ' this function, so any earlier value is included.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Prices triple overtime as SueldoDiario / 8 per hour times 3 times the hours; 400 / 8 × 3 × 2
    ''' hours gives 300. The whole amount goes in index 2 as taxed, and indexes 1 and 3 stay 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR As CLS_TRABAJADORc, Horas As Double) As Double()
        Dim Matriz_Datos(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Matriz_Datos(0) = .SueldoDiario / 8 * 3 * Horas '(Resultado)
                    Matriz_Datos(2) = Matriz_Datos(0) 'parte gravada
                    Matriz_Datos(2) = Matriz_Datos(0)
                End If
            End With
            ' For zero or negative hours the array comes back all zeros.
            Return Matriz_Datos
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns a five-element array: 0 the amount, 1 the exempt part, 2 the taxed part, 3 the
    ''' accumulated exemption after this call. AcumEx carries the exemption already granted in the
    ''' week.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double, MontoAnterior As Double, nExentos As Integer, AcumEx As Double, ExentoUMA As Boolean) As Double()
        Dim Matriz_Datos(4) As Double
        Try
            Dim Montox As Double
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then

                        Dim MontoExcento As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim FactorCategoria As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        ' Same cap as the caller's weekly cap: the UMA or minimum-wage base times
                        ' 10 for "Q" categories, otherwise 5.
                        Montox = MontoExcento * FactorCategoria
                        ' Double time at an hourly rate of SueldoDiario / 8; 400 / 8 × 2 × 5 hours
                        ' gives 500.
                        Matriz_Datos(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas
                        ' Workers at or below SalarioMinimoDf get the whole amount exempt and
                        ' index 2 stays 0.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            Matriz_Datos(1) = Matriz_Datos(0) 'parte excenta
                            Matriz_Datos(3) = Matriz_Datos(0) 'acumulador de gravados
                        Else
                            ' Above that, half is exempt up to the cap; 500 gives 250 exempt and
                            ' 250 taxed when the cap is at least 250.
                            If Matriz_Datos(0) / 2 <= Montox Then
                                Matriz_Datos(1) = Matriz_Datos(0) / 2 'parte excenta
                                Matriz_Datos(2) = Matriz_Datos(0) / 2 'parte gravada
                                Matriz_Datos(3) = Matriz_Datos(0) / 2 'acumulador de gravados
                            Else
                                Matriz_Datos(1) = Montox  'parte excenta
                                Matriz_Datos(2) = Matriz_Datos(0) - Montox  'parte gravada
                                Matriz_Datos(3) = Montox   'acumulador de gravados
                            End If
                        End If

                        ' If the exemption already granted plus this one would pass the cap, the
                        ' exemption is cut to what remains and the accumulator is pinned at the
                        ' cap. With cap 500, AcumEx 400 and a new 250, the exemption becomes 100
                        ' and the accumulator 500.
                        If AcumEx + Matriz_Datos(3) > Montox Then
                            Matriz_Datos(1) = Montox - AcumEx
                            If Matriz_Datos(1) < 0 Then Matriz_Datos(1) = 0
                            Matriz_Datos(3) = Montox
                        Else
                            Matriz_Datos(3) = AcumEx + Matriz_Datos(3)
                        End If
                    End If
                End With
            End With
            Return Matriz_Datos
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices fixed overtime at SueldoDiario / 7 per hour, doubled, with a cap of the base times 5
    ''' whatever the category. Unlike the doubles helper, it does not adjust the result for AcumEx.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double, MontoAnterior As Double, nExentos As Integer, AcumEx As Double, ExentoUMA As Boolean) As Double()
        Dim Matriz_Datos(4) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then

                    Dim Montox As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5
                    ' For example 350 / 7 × 2 × 3 hours gives 300.
                    Matriz_Datos(0) = .SueldoDiario / 7 * 2 * Horas
                    ' The same split rule as for doubles: fully exempt at or below
                    ' SalarioMinimoDf, otherwise half up to the cap and the rest taxed.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Matriz_Datos(1) = Matriz_Datos(0) 'parte excenta
                        Matriz_Datos(3) = Matriz_Datos(0) 'acumulador de gravados
                    Else
                        If Matriz_Datos(0) / 2 <= Montox Then
                            Matriz_Datos(1) = Matriz_Datos(0) / 2 'parte excenta
                            Matriz_Datos(2) = Matriz_Datos(0) / 2 'parte gravada
                            Matriz_Datos(3) = Matriz_Datos(0) / 2 'acumulador de gravados
                        Else
                            Matriz_Datos(1) = Montox  'parte excenta
                            Matriz_Datos(2) = Matriz_Datos(0) - Montox  'parte gravada
                            Matriz_Datos(3) = Montox   'acumulador de gravados
                        End If
                    End If

                End If
            End With
            ' For zero or negative hours the array comes back all zeros.
            Return Matriz_Datos
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

End Class
