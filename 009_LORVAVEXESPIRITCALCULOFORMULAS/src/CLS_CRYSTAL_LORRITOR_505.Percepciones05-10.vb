' Computes several payroll earning concepts into one shared concept collection keyed by code:
' pending days, a fully exempt refund, three compensations, and weekly overtime with its holiday,
' rest-day and fixed-hour companions. Every method reads and writes items of mCONCEPTOS in place,
' and several add to running totals (PGR1, PGR2, EXEN), so each should run once per calculation
' and after the concepts it reads, such as 31 for 08A. The overtime method first merges the time
' records into one record per week. It then spends a per-week exempt cap (the UMA or minimum daily
' wage times 5 or 10) in a fixed order: double hours, holiday, rest days, fixed hours. The private
' helpers return small arrays of amount, exempt, taxable and running exempt total. Failures are
' reported in a message box instead of being raised to the caller.
#Region "Imports"

Imports System
Imports System.Math
Imports ESPIRIT.LORVAVEX.ESPIRIT.FUNCIONES_PANEL
Imports System.Data.SqlClient
Imports LORVAVEX.BASEDATOS.LORVAVEX.PROCNOMLogic
Imports System.Windows.Forms

#End Region

Partial Public Class CLS_CRYSTAL_LORRITOR_505
    Implements I_FORMULARIO

#Region "Implementacion"

    ''' <summary>
    ''' Sets the pending-days concept DPEND and its money concept 05. Captured days win over a
    ''' captured amount, and the automatic count runs only when Operacion is "N". The result is paid
    ''' at the worker's daily salary and is fully taxable.
    ''' </summary>
    Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, Operacion As String)

        Try
            With mCONCEPTOS
                ' Both totals start at zero, so when no branch applies, 05 ends with zero total
                ' and zero taxable.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                ' A captured DPEND with zero days is ignored, and a captured 05 is then not
                ' checked, because the branches are exclusive.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        ' Days times daily salary, e.g. 3 days at 250.00 gives 750.00; 05.Cap1
                        ' keeps the day count for display.
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap1 <> 0 Then
                        ' Here Cap1 is taken as an amount, not as days, and DPEND stays at zero.
                        .Item("05").Total = .Item("05").Cap1
                    End If
                ElseIf Operacion.Trim = "N" Then

                    ' Applies only when nothing was paid in the previous period and the last
                    ' movement is "A" or "R" dated inside the previous period's range.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' Counts calendar days from the movement date to the current period
                            ' start, e.g. movement on the 10th and period starting on the 16th
                            ' gives 6 pending days.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            ' A movement after the period start would give a negative count; it is
                            ' floored at zero so no negative pay is produced.
                            If .Item("DPEND").Total < 0 Then
                                .Item("DPEND").Total = 0
                            End If
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                        ' Same calculation for a worker with no recorded movement, using the hire
                        ' date as the starting day.
                        If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                            If .Item("DPEND").Total < 0 Then
                                .Item("DPEND").Total = 0
                            End If
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If
                ' Pending days have no exempt share: everything computed above is taxable.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With
        Catch ex As Exception
            ' The error is only shown; any concept values written before the failure remain in the
            ' collection.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 06 is wholly exempt. A captured Cap1 replaces the total; otherwise the total already
    ''' in the item is kept and classified.
    ''' </summary>
    Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                ' Exempt equals the total, and taxable is forced to zero whatever the amount.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 07 takes its captured amount when present, adds it to the PGR1 running total and
    ''' treats it as fully taxable.
    ''' </summary>
    Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                ' PGR1 is only added to here, so calling this method twice in one run counts
                ' concept 07 twice.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same handling as concept 07, for concept 08: captured amount, added to PGR1, fully taxable.
    ''' </summary>
    Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 08A tops concept 31 up to a reference of 16 daily wages, unless an amount was
    ''' captured. The result feeds PGR2 and is fully taxable.
    ''' </summary>
    Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim SalarioMinReferencia As Double
                ' Cleared first, so when nothing is captured and concept 31 is zero, 08A
                ' contributes nothing to PGR2.
                .Item("08A").Total = 0
                Call mTRABAJADOR.LoadKardexBasico()
                If .Item("08A").Capturado = True Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else

                    ' The reference is 16 daily units, taken from UMA when the concept says "SI"
                    ' and otherwise from the minimum wage; e.g. 200.00 gives 3200.00.
                    SalarioMinReferencia = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16

                    ' Concept 31 must already be computed; with 3200.00 as the reference and
                    ' 2500.00 in 31, 08A becomes 700.00. A 31 above the reference gives a negative
                    ' result, as nothing clamps it.
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = SalarioMinReferencia - .Item("31").Total
                    End If

                End If
                ' Added, not assigned, so PGR2 keeps whatever other concepts put there before.
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes double hours (10), triple hours (11), holiday (17), rest days (18) and fixed hours
    ''' (10C) per week. One weekly exempt cap is shared among them, and the exempt parts are
    ''' accumulated in EX10, EX17, EX18 and finally EXEN.
    ''' </summary>
    Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' With no time records the method does nothing and leaves every concept untouched.
        If Not mCONCEPTOSHrs Is Nothing Then
            Try
                With mPERIODO
                    With mCONCEPTOS
                        ' Only these three totals are cleared; 17, 18, 10C, EX17, EX18 and all
                        ' Cap1 and Exento values are only added to below, so they must start from
                        ' the caller's values.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0
                        Dim AcumEx10 = 0.0
                        Dim Horas As CLS_TIEMPoEXTRA
                        Dim Horas_Anterior As CLS_TIEMPoEXTRA
                        Dim Temp_Result_10() As Double
                        Dim Temp_Result_11() As Double
                        Dim Temp_Result_17() As Double
                        Dim Temp_Result_18() As Double

                        Dim Semana As Integer = 0
                        Dim Contador As Integer
                        Dim Exento As Double

                        Dim MaxEx10 As Integer
                        Dim Temp_Concepto_10C() As Double
                        Dim _tiemposExtra As New CLS_TIEMPoEXTRA_COLLECTION
                        Dim cambioSemAcumEx10 As Double
                        Contador = 0
                        ' Merges the records into one record per week, summing every hour and day
                        ' field. Merging relies on records of the same week being adjacent: a week
                        ' that reappears after another starts a fresh record.
                        For Each Horas In mCONCEPTOSHrs

                            Contador += 1
                            ' Semana starts at 0, so the first record always opens a new week
                            ' record.
                            If Horas.Semana <> Semana Then
                                Horas_Anterior = New CLS_TIEMPoEXTRA
                                Horas_Anterior.ClaveConcepto = Horas.Semana.ToString()
                            Else
                                Horas_Anterior = _tiemposExtra.Item(Horas.Semana.ToString)
                            End If

                            Horas_Anterior.DescansoActuales += Horas.DescansoActuales
                            Horas_Anterior.DescansoAnteriores += Horas.DescansoAnteriores
                            Horas_Anterior.DescansoTotal += Horas.DescansoTotal
                            Horas_Anterior.FestivoActual += Horas.FestivoActual
                            Horas_Anterior.FestivoAnteriores += Horas.FestivoAnteriores
                            Horas_Anterior.FestivoTotal += Horas.FestivoTotal
                            Horas_Anterior.HorasExtraActuales += Horas.HorasExtraActuales
                            Horas_Anterior.HorasExtraAnteriores += Horas.HorasExtraAnteriores
                            Horas_Anterior.HorasExtraTotales += Horas.HorasExtraTotales
                            Horas_Anterior.HorasExtra_fijas += Horas.HorasExtra_fijas
                            ' A week counts as truncated if any of its merged records is.
                            Horas_Anterior.IsSemanaTrunca = Horas_Anterior.IsSemanaTrunca Or Horas.IsSemanaTrunca
                            Horas_Anterior.ClavePeriodo = Horas.ClavePeriodo
                            Horas_Anterior.Semana = Horas.Semana
                            ' Only the record that opened the week is added; later records of that
                            ' week were summed into it by reference.
                            If Horas.Semana <> Semana Then _tiemposExtra.Add(Horas_Anterior)
                            Semana = Horas.Semana

                        Next
                        Semana = 0
                        ' The daily base for the exempt cap comes from concept 10's UMA flag and
                        ' is used for the whole period.
                        Dim MontoBasePerc As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim diasSemana As Integer
                        Dim montoDiasSemana As Double

                        ' Each merged week gets its own exempt cap, spent in order by doubles,
                        ' holiday, rest days and fixed hours.
                        For Each Horas In _tiemposExtra

                            ' Period categories starting with "Q" allow 10 days, others 5; e.g. a
                            ' base of 100.00 gives a weekly cap of 500.00 or 1000.00.
                            diasSemana = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            montoDiasSemana = MontoBasePerc * diasSemana

                            ' The running exempt total restarts whenever the week number changes.
                            If Horas.Semana <> Semana Then
                                AcumEx10 = 0
                            End If
                            cambioSemAcumEx10 = Contador
                            MaxEx10 = 36
                            ' Only current overtime hours are split: up to 36 hours are doubles
                            ' and the rest triples, e.g. 40 hours gives 36 doubles and 4 triples,
                            ' while 20 hours gives 20 doubles.
                            Horas.HorasExtraDobles += IIf(Horas.HorasExtraActuales >= MaxEx10, MaxEx10, Horas.HorasExtraActuales)
                            Horas.HorasExtraTriples += IIf(Horas.HorasExtraActuales >= MaxEx10, Horas.HorasExtraActuales - MaxEx10, 0)


                            ' Weeks flagged as truncated produce no pay here at all and do not
                            ' update Semana.
                            If Horas.IsSemanaTrunca = False Then
                                ' The helper returns amount, exempt, taxable and the new running
                                ' exempt total for this week.
                                Temp_Result_10 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas.HorasExtraDobles, 0, cambioSemAcumEx10, AcumEx10, .Item("10").Exento_UMA)
                                .Item("10").Cap1 += Horas.HorasExtraDobles
                                .Item("10").Total += Temp_Result_10(0)
                                AcumEx10 = Temp_Result_10(3)
                                Exento = Temp_Result_10(1)
                                ' When the doubles' exempt share reaches the remaining cap, only
                                ' the cap is exempt and the cap is used up. In this branch nothing
                                ' is added to PGR1.
                                If Exento >= montoDiasSemana Then
                                    .Item("EX10").Total += montoDiasSemana
                                    .Item("10").Exento += montoDiasSemana
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    montoDiasSemana = 0
                                Else
                                    ' Otherwise the full exempt share is exempt, the helper's
                                    ' taxable part goes to PGR1, and the cap shrinks by the exempt
                                    ' amount, floored at zero.
                                    .Item("EX10").Total += Temp_Result_10(1)
                                    .Item("PGR1").Total += Temp_Result_10(2)
                                    .Item("10").Exento += Temp_Result_10(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    montoDiasSemana = montoDiasSemana - Temp_Result_10(1)
                                    montoDiasSemana = IIf(montoDiasSemana <= 0, 0, montoDiasSemana)
                                End If

                                ' Triple hours are fully taxable and do not touch the weekly cap.
                                Temp_Result_11 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas.HorasExtraTriples)
                                .Item("11").Cap1 += Horas.HorasExtraTriples
                                .Item("11").Total += Temp_Result_11(0)
                                .Item("PGR1").Total += Temp_Result_11(2)
                                ' Exento is assigned rather than added, keeping 11's taxable equal
                                ' to its whole total.
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento


                                ' The holiday helper's fourth slot is added to the week's running
                                ' exempt total before rest days are computed.
                                Temp_Result_17 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Horas.FestivoActual, 0, cambioSemAcumEx10, AcumEx10, .Item("17").Exento_UMA)
                                .Item("17").Cap1 += Horas.FestivoActual
                                .Item("17").Total += Temp_Result_17(0)
                                AcumEx10 = AcumEx10 + Temp_Result_17(3)
                                Exento = Temp_Result_17(1)
                                ' While any cap remains, the holiday's exempt share is taken up to
                                ' that cap and the cap is then closed for rest days and fixed hours. The
                                ' branches that add zero also close the cap when there is holiday
                                ' pay.
                                If Exento >= montoDiasSemana Or (montoDiasSemana > 0 And .Item("17").Total <> 0 And Horas.FestivoActual > 0) Then
                                    If montoDiasSemana > 0 Then
                                        .Item("EX17").Total += Min(Exento, montoDiasSemana)
                                        .Item("17").Exento += Min(Exento, montoDiasSemana)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        montoDiasSemana = 0
                                    ElseIf .Item("17").Total <> 0 And Exento > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        montoDiasSemana = 0
                                    End If
                                Else
                                    ' With an exempt share below the remaining cap, the whole
                                    ' share is exempt and the cap shrinks by it.
                                    If Exento <> 0 Then
                                        .Item("EX17").Total += Exento
                                        .Item("17").Exento += Exento
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        montoDiasSemana = montoDiasSemana - Exento
                                        montoDiasSemana = IIf(montoDiasSemana <= 0, 0, montoDiasSemana)
                                    ElseIf .Item("17").Total <> 0 And Exento > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        montoDiasSemana = 0

                                    End If

                                End If

                                ' Rest days follow the holiday and use whatever cap is left.
                                Temp_Result_18 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Horas.DescansoActuales, 0, cambioSemAcumEx10, AcumEx10, .Item("18").Exento_UMA)


                                .Item("18").Cap1 += Horas.DescansoActuales
                                .Item("18").Total += Temp_Result_18(0)
                                AcumEx10 = AcumEx10 + Temp_Result_18(3)
                                Exento = Temp_Result_18(1)
                                ' Exempt is limited to the remaining cap and the cap closes; e.g.
                                ' 150.00 exempt with 100.00 left exempts 100.00.
                                If Exento >= montoDiasSemana And montoDiasSemana > 0 Then
                                    .Item("EX18").Total += montoDiasSemana
                                    .Item("18").Exento += montoDiasSemana
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    montoDiasSemana = 0
                                ElseIf Exento > 0 And montoDiasSemana > 0 And Exento < montoDiasSemana Then
                                    .Item("EX18").Total += Temp_Result_18(1)
                                    .Item("18").Exento += Temp_Result_18(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    montoDiasSemana = montoDiasSemana - Temp_Result_18(1)
                                    montoDiasSemana = IIf(montoDiasSemana <= 0, 0, montoDiasSemana)
                                Else
                                    ' With no cap left or no exempt share, nothing more is exempt.
                                    ' Any rest-day pay still closes the cap, so fixed hours of
                                    ' this week get no exemption.
                                    If .Item("18").Total <> 0 And Exento >= 0 Then
                                        .Item("EX18").Total += 0
                                        .Item("18").Exento += 0
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                        montoDiasSemana = 0

                                    End If

                                End If

                                ' Fixed hours come last and get only what the earlier concepts
                                ' left of the cap.
                                Temp_Concepto_10C = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, Horas.HorasExtra_fijas, 0, cambioSemAcumEx10, AcumEx10, .Item("10C").Exento_UMA)
                                .Item("10C").Cap1 += Horas.HorasExtra_fijas
                                .Item("10C").Total += Temp_Concepto_10C(0)
                                ' The running total grows by the exempt slot, not the helper's
                                ' fourth slot.
                                AcumEx10 += Temp_Concepto_10C(1)
                                Exento = Temp_Concepto_10C(1)
                                If Exento >= montoDiasSemana And montoDiasSemana > 0 Then
                                    ' The exempt share of fixed hours is recorded in EX10 together
                                    ' with the double hours, as there is no separate exempt total
                                    ' for 10C.
                                    .Item("EX10").Total += montoDiasSemana
                                    .Item("10C").Exento += montoDiasSemana
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    montoDiasSemana = 0
                                ElseIf Exento > 0 And montoDiasSemana > 0 And Exento < montoDiasSemana Then
                                    .Item("EX10").Total += Temp_Concepto_10C(1)
                                    .Item("10C").Exento += Temp_Concepto_10C(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    montoDiasSemana = montoDiasSemana - Temp_Concepto_10C(1)
                                    montoDiasSemana = IIf(montoDiasSemana <= 0, 0, montoDiasSemana)

                                Else
                                    If .Item("10C").Total <> 0 And Exento >= 0 Then
                                        .Item("EX10").Total += 0
                                        .Item("10C").Exento += 0
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                        montoDiasSemana = 0

                                    End If

                                End If

                                ' Marks this week as processed so a following record of the same
                                ' week keeps its running exempt total.
                                Semana = Horas.Semana
                            End If

                        Next

                        ' The per-concept exempt totals are rolled into EXEN once, after all
                        ' weeks; EX17 and EX18 carry any value they had on entry.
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
    ''' Prices triple hours at three times the hourly rate, with the hourly rate being the daily
    ''' salary over 8, and all of it taxable. Slot 0 is the amount and slot 2 the taxable part;
    ''' slots 1 and 3 stay zero.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()

        Dim SUB_HORAS_EXTRAS_TRIPLES(3) As Double

        Try
            With mTRABAJADOR
                ' Horas Triples
                If Horas > 0 Then
                    ' E.g. a daily salary of 240.00 and 4 hours gives 240 / 8 * 3 * 4 = 360.00.
                    SUB_HORAS_EXTRAS_TRIPLES(0) = .SueldoDiario / 8 * 3 * Horas
                    SUB_HORAS_EXTRAS_TRIPLES(2) = SUB_HORAS_EXTRAS_TRIPLES(0)
                    SUB_HORAS_EXTRAS_TRIPLES(2) = SUB_HORAS_EXTRAS_TRIPLES(0)
                End If
            End With
            ' Zero or negative hours return an all-zero array. On an exception the message is
            ' shown and the function returns Nothing.
            Return SUB_HORAS_EXTRAS_TRIPLES
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices double hours and splits them into exempt and taxable parts under the weekly cap. The
    ''' result array holds amount, exempt, taxable and running exempt total; MontoAnterior and
    ''' nExentos are not read.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim SUB_HORAS_EXTRAS_DOBLES(4) As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    'Aplicacion de Monto Correspondiente en Horas Extras Dobles Patron
                    ' Horas Dobles
                    If Horas > 0 Then
                        Dim MontoBasePerc As Double
                        Dim numdias As Double
                        ' The cap uses UMA or the minimum wage, but the low-wage test below always
                        ' compares against the minimum wage.
                        MontoBasePerc = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        numdias = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5) '  'Verificar el tipo de nomina semanal=5  quincenal=10
                        Dim montoDiasSem = MontoBasePerc * numdias


                        ' Double rate on an 8-hour day, e.g. a daily salary of 400.00 and 10 hours
                        ' gives 400 / 8 * 2 * 10 = 1000.00.
                        SUB_HORAS_EXTRAS_DOBLES(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas
                        ' Workers at or below the minimum wage get the whole amount exempt and
                        ' nothing taxable.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            SUB_HORAS_EXTRAS_DOBLES(1) = SUB_HORAS_EXTRAS_DOBLES(0)
                            SUB_HORAS_EXTRAS_DOBLES(3) = SUB_HORAS_EXTRAS_DOBLES(0)
                        Else
                            ' Otherwise half is exempt up to the cap: with 1000.00 and a 500.00
                            ' cap, 500.00 is exempt and 500.00 taxable. With 1200.00, 500.00 is
                            ' exempt and 700.00 taxable.
                            If SUB_HORAS_EXTRAS_DOBLES(0) / 2 <= montoDiasSem Then
                                SUB_HORAS_EXTRAS_DOBLES(1) = SUB_HORAS_EXTRAS_DOBLES(0) / 2
                                SUB_HORAS_EXTRAS_DOBLES(2) = SUB_HORAS_EXTRAS_DOBLES(0) / 2
                                SUB_HORAS_EXTRAS_DOBLES(3) = SUB_HORAS_EXTRAS_DOBLES(0) / 2
                            Else
                                SUB_HORAS_EXTRAS_DOBLES(1) = montoDiasSem
                                SUB_HORAS_EXTRAS_DOBLES(2) = SUB_HORAS_EXTRAS_DOBLES(0) - montoDiasSem
                                SUB_HORAS_EXTRAS_DOBLES(3) = montoDiasSem
                            End If

                        End If

                        ' Caps the week's running total: with 300.00 already exempt, 500.00 more
                        ' and a 500.00 cap, only 200.00 stays exempt and the running total becomes
                        ' 500.00.
                        If (AcumEx + SUB_HORAS_EXTRAS_DOBLES(3)) > montoDiasSem Then
                            SUB_HORAS_EXTRAS_DOBLES(1) = montoDiasSem - AcumEx
                            If SUB_HORAS_EXTRAS_DOBLES(1) < 0 Then
                                SUB_HORAS_EXTRAS_DOBLES(1) = 0
                            End If
                            SUB_HORAS_EXTRAS_DOBLES(3) = montoDiasSem
                        Else
                            SUB_HORAS_EXTRAS_DOBLES(3) = AcumEx + SUB_HORAS_EXTRAS_DOBLES(3)
                        End If

                    End If
                End With
            End With
            Return SUB_HORAS_EXTRAS_DOBLES
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices fixed overtime and splits it like double hours, but the array's last slot is never
    ''' combined with AcumEx. MontoAnterior, nExentos, AcumEx and mPERIODO are not read.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim SUB_HORAS_EXTRAS_FIJAS(4) As Double

        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    ' The cap here is always five daily units, whatever the period category.
                    Dim montoDiasSem As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5

                    ' Uses the daily salary over 7 instead of 8, e.g. 350.00 and 3 hours gives 350
                    ' / 7 * 2 * 3 = 300.00.
                    SUB_HORAS_EXTRAS_FIJAS(0) = .SueldoDiario / 7 * 2 * Horas
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        SUB_HORAS_EXTRAS_FIJAS(1) = SUB_HORAS_EXTRAS_FIJAS(0)
                        SUB_HORAS_EXTRAS_FIJAS(3) = SUB_HORAS_EXTRAS_FIJAS(0)
                    Else
                        If SUB_HORAS_EXTRAS_FIJAS(0) / 2 <= montoDiasSem Then
                            SUB_HORAS_EXTRAS_FIJAS(1) = SUB_HORAS_EXTRAS_FIJAS(0) / 2
                            SUB_HORAS_EXTRAS_FIJAS(2) = SUB_HORAS_EXTRAS_FIJAS(0) / 2
                            SUB_HORAS_EXTRAS_FIJAS(3) = SUB_HORAS_EXTRAS_FIJAS(0) / 2
                        Else
                            SUB_HORAS_EXTRAS_FIJAS(1) = montoDiasSem
                            SUB_HORAS_EXTRAS_FIJAS(2) = SUB_HORAS_EXTRAS_FIJAS(0) - montoDiasSem
                            SUB_HORAS_EXTRAS_FIJAS(3) = montoDiasSem
                        End If

                    End If

                End If

            End With

            ' Zero or negative hours return zeros; on an exception the message is shown and
            ' Nothing is returned.
            Return SUB_HORAS_EXTRAS_FIJAS
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function

#End Region

End Class
