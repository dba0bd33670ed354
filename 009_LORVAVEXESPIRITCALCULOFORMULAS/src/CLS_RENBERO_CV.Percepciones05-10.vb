' Computes a group of payroll perception concepts for one worker and period by reading and writing
' entries of the shared concept collection, keyed by concept code: pending days (05/DPEND),
' concept 06, compensations 07, 08 and 08A, and overtime, holiday and rest-day pay (10, 11, 17,
' 18, 10C). A value captured in a concept's Cap1 overrides the automatic calculation, and each
' method ends by splitting the concept's total into exempt and taxed parts. Several methods add
' into running accumulators (PGR1, PGR2, EXEN) instead of setting them, so each should run once
' per calculation. 08A reads concept 31, which must already hold its total. Overtime rows are
' first merged by week, then each week is priced by private helpers that return amounts in a
' fixed-position array, and errors are shown in a message box and not rethrown.
Imports System.Math
Imports MinetraLogic.v5.BaseData
Imports Procnasa.v5.Common

Partial Public Class CLS_RENBERO_CV
    Implements I_FORMULARIO


    ''' <summary>
    ''' Works out the days owed from the previous period and their pay, in this priority: days
    ''' captured in DPEND, then an amount captured directly in 05, then, only when Operacion is "N",
    ''' an automatic count.
    ''' </summary>
    Public Function p_05_DiasPendientes(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, Operacion As String)
        Try
            With mCONCEPTOS
                '' RECONOCIDA
                '' ================
                '' CALCULO DE DIAS PENDIENTES DE PAGO
                '' ================
                '
                ' AQUI LE CAMBIE LO DE TOTAL A CAP1
                .Item("DPEND").Total = 0
                .Item("05").Total = 0


                ' The branches are exclusive and both totals were just reset, so a DPEND capture
                ' with Cap1 of 0 leaves both totals at 0 instead of falling through to the
                ' automatic count.
                If .Item("DPEND").Capturado Then
                    ' A captured day count is priced at the daily salary; e.g. 3 days at a daily
                    ' salary of 400 give 05 a total of 1200, and the days are copied into 05's
                    ' Cap1.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ' Here Cap1 of 05 is taken as an amount, not a day count, so it is not multiplied
                ' by the salary.
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                ElseIf Operacion.Trim = "N" Then

                    '' AQUI CALCULA AUTOMATICO
                    '' =============================
                    If (mTRABAJADOR.PercPeriodoAnt = 0) And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        ' Automatic case for a worker with no perceptions in the previous period
                        ' whose last movement, "A" or "R", fell inside that period; the unpaid
                        ' days run from that movement to the start of the current period.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' AQUI ES CALCULO AUTOMATICO
                            ' ============================
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            ' DateDiff with DayOfYear counts calendar days; e.g. a movement on the
                            ' 10th and a period starting on the 16th give 6 days. A movement after
                            ' the period start gives a negative count, which is clamped to 0.
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                            '' AQUI LE CAMBIE ESTO DE TOTAL A CAP1
                            '' EL RESULTADO DE ESTE CONCEPTO SE COLOCA SIEMPRE EN CAPTURA
                            '' PERO AQUI LO OCULTO YA QUE DE MANERA AUTOMATICA LO COLOCO
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf (mTRABAJADOR.PercPeriodoAnt = 0) And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                        '' SI EL TRABAJADOR INGRESO EN EL PERIODO ANTERIOR
                        If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            '' RECONOCIDA
                            '' ================
                            '' CALCULA LOS DIAS QUE DEBE PAGAR RESPECTO A LOS DIAS Q FALTABAN PARA EMPEZAR EL PERIODO ACTUAL

                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                            ' Same day count and clamp as the movement case, measured from the
                            ' hire date instead, for a worker with no recorded movement who was
                            ' hired within the previous period.
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0

                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario


                        End If
                    End If
                End If
                ' Whatever branch ran, all of 05 is taxed: exempt is forced to 0 and taxed equals
                ' the total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            ' Errors are only reported in a message box; the concepts keep whatever values were
            ' set before the failure.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 06 takes its captured amount when there is one and otherwise keeps the total already
    ''' in the collection; the whole total is then booked as exempt.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If

                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies a captured amount into 07, adds its total to the PGR1 accumulator and books it all as
    ''' taxed; without a capture the existing total is used.
    ''' </summary>
    Public Function p_07_CompensacionRET(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If

                ' Uses +=, so PGR1 grows each time this runs; running it twice in one calculation
                ' counts 07 twice.
                .Item("PGR1").Total += .Item("07").Total

                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same handling as 07, for concept 08.
    ''' </summary>
    Public Function p_08_CompensacionEXT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Concept 08A either takes its captured amount or tops up concept 31 to 16 daily reference
    ''' amounts, then adds the result to PGR2 and books it all as taxed.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("08A").Total = 0

                With mTRABAJADOR
                    .LoadKardexBasico()
                End With

                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else

                    Dim totalmov As Double
                    ' The daily reference is the UMA when AplicaUma is "SI" and the minimum wage
                    ' otherwise, times 16; e.g. a reference of 100 gives 1600.
                    totalmov = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16

                    ' 08A is set only when concept 31 has a total, to the gap up to that amount;
                    ' e.g. 1600 minus a 31 total of 1200 gives 400. With 31 at zero, 08A stays 0.
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = totalmov - .Item("31").Total
                    End If

                End If

                .Item("PGR2").Total += .Item("08A").Total


                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Prices overtime in two passes: it merges the input rows into one entry per week, then, week
    ''' by week, books double and triple overtime, holiday, rest-day and fixed overtime pay, drawing
    ''' exempt parts from a weekly exempt cap that each section uses up in turn.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' With no overtime rows nothing is reset or computed.
        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If
        Try

            With mPERIODO
                With mCONCEPTOS

                    ' Only 10, EX10 and 11 are reset here; the other concepts touched below are
                    ' added to on top of their current values.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0

                    .Item("11").Total = 0

                    Dim ExtraAnterior As Double = 0
                    Dim HrsDob As CLS_TIEMPoEXTRA
                    Dim HrsTribAnt As CLS_TIEMPoEXTRA
                    Dim HrsPeriodo As New CLS_TIEMPoEXTRA_COLLECTION
                    Dim Semana As Integer = 0
                    Dim RowNumAnt As Integer = 0

                    ' A new weekly accumulator starts only when the week differs from the previous
                    ' row's, so rows of one week must arrive together to be merged; RowNumAnt ends
                    ' as the number of input rows, not weeks.
                    For Each rowHrs As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                        RowNumAnt += 1
                        If rowHrs.Semana <> Semana Then
                            HrsDob = New CLS_TIEMPoEXTRA
                            HrsDob.ClaveConcepto = rowHrs.Semana.ToString
                        Else
                            HrsDob = HrsPeriodo(rowHrs.Semana.ToString)
                        End If
                        With HrsDob
                            .DescansoActuales += rowHrs.DescansoActuales
                            .DescansoAnteriores += rowHrs.DescansoAnteriores
                            .DescansoTotal += rowHrs.DescansoTotal

                            .FestivoActual += rowHrs.FestivoActual
                            .FestivoAnteriores += rowHrs.FestivoAnteriores
                            .FestivoTotal += rowHrs.FestivoTotal

                            .HorasExtraActuales += rowHrs.HorasExtraActuales
                            .HorasExtraAnteriores += rowHrs.HorasExtraAnteriores
                            .HorasExtraTotales += rowHrs.HorasExtraTotales
                            .HorasExtra_fijas += rowHrs.HorasExtra_fijas
                            ' A week counts as truncated if any of its rows is.
                            .IsSemanaTrunca = .IsSemanaTrunca Or rowHrs.IsSemanaTrunca

                            .ClavePeriodo = rowHrs.ClavePeriodo
                            .Semana = rowHrs.Semana

                        End With
                        ' The accumulator is added once, when first built; later rows of the same
                        ' week update it through the lookup above.
                        If Not HrsPeriodo.Contains(HrsDob) Then HrsPeriodo.Add(HrsDob)
                        Semana = rowHrs.Semana
                    Next

                    Semana = 0
                    Dim FestivoAnterior As Double
                    Dim TopeDiario As Double

                    Dim TopeHDobles As Integer
                    Dim NumRenglones As Double
                    ' Daily reference for the exempt cap: UMA when concept 10 is marked
                    ' Exento_UMA, otherwise the minimum wage.
                    TopeDiario = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim MultiplicaTope As Integer

                    For Each rowHrs As CLS_TIEMPoEXTRA In HrsPeriodo

                        ' The weekly exempt cap restarts for each week at 10 daily references for
                        ' a category starting with "Q", else 5; e.g. a reference of 100 gives 1000
                        ' or 500. FestivoAnterior holds what is left of it as sections A to E
                        ' consume it.
                        MultiplicaTope = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        FestivoAnterior = TopeDiario * MultiplicaTope

                        ' ExtraAnterior, the exempt amount already taken this week, is cleared
                        ' when the week changes; Semana is only updated for weeks that are not
                        ' truncated.
                        If rowHrs.Semana <> Semana Then
                            ExtraAnterior = 0
                        End If

                        NumRenglones = RowNumAnt

                        ' Current-period hours up to 18 ("Q") or 9 are paid double and the rest
                        ' triple; e.g. 12 hours in a weekly period give 9 double and 3 triple.
                        TopeHDobles = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                        rowHrs.HorasExtraDobles += IIf(rowHrs.HorasExtraActuales >= TopeHDobles, TopeHDobles, rowHrs.HorasExtraActuales)
                        rowHrs.HorasExtraTriples += IIf(rowHrs.HorasExtraActuales >= TopeHDobles, rowHrs.HorasExtraActuales - TopeHDobles, 0)
                        ''''''''''''''''''''' SECCION A ", CALCULA EXTRAS DOBLES"

                        If Not rowHrs.IsSemanaTrunca Then

                            ' Truncated weeks are skipped by the If above, so they produce no pay
                            ' here. The helper returns amount, exempt, taxed and the running
                            ' exempt total at positions 0 to 3.
                            Dim aDobles() As Double = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, rowHrs.HorasExtraDobles, 0, CInt(NumRenglones), ExtraAnterior, .Item("10").Exento_UMA)
                            .Item("10").Cap1 += rowHrs.HorasExtraDobles
                            .Item("10").Total += aDobles(0)

                            ExtraAnterior += aDobles(3)
                            Dim Exento As Double = aDobles(1)

                            ' If the exempt part reaches the remaining cap, only the cap is booked
                            ' and the cap is closed, with nothing added to PGR1; otherwise the
                            ' full exempt part is booked, the taxed part goes to PGR1 and the cap
                            ' shrinks, never below 0.
                            If Exento >= FestivoAnterior Then
                                .Item("EX10").Total += FestivoAnterior
                                .Item("10").Exento += FestivoAnterior
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                FestivoAnterior = 0
                            Else
                                .Item("EX10").Total += aDobles(1)
                                .Item("PGR1").Total += aDobles(2)

                                .Item("10").Exento += aDobles(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                FestivoAnterior -= aDobles(1)
                                FestivoAnterior = IIf(FestivoAnterior <= 0, 0, FestivoAnterior)
                            End If

                            ''''''''''''''''''''' SECCION B ", CALCULA EXTRAS TRIPLES"
                            Dim aTriples() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, rowHrs.HorasExtraTriples)

                            ' Triple hours have no exempt part; 11 gets exempt 0 each week and its
                            ' whole total is taxed and added to PGR1.
                            .Item("11").Cap1 += rowHrs.HorasExtraTriples
                            .Item("11").Total += aTriples(0)
                            .Item("PGR1").Total += aTriples(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            ''''''''''''''''''''' SECCION C ", Festivos"
                            Dim aFestivo() As Double = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, rowHrs.FestivoActual, 0, NumRenglones, ExtraAnterior, .Item("17").Exento_UMA)
                            ' Holiday pay comes from SUB_FESTIVO_, whose position 1 is used as its
                            ' exempt part and position 3 as its addition to ExtraAnterior.
                            .Item("17").Cap1 += rowHrs.FestivoActual
                            .Item("17").Total += aFestivo(0)
                            ExtraAnterior += aFestivo(3)
                            Exento = aFestivo(1)

                            ' When the cap is still open and holiday hours produced pay, the whole
                            ' exempt part returned is booked even if below the cap, and the cap is
                            ' then closed, leaving nothing for sections D and E of that week; with
                            ' the cap already at 0 only the taxed part is recomputed.
                            If (Exento >= FestivoAnterior) Or (FestivoAnterior > 0 And .Item("17").Total <> 0 And rowHrs.FestivoActual > 0) Then
                                If FestivoAnterior > 0 Then
                                    .Item("EX17").Total += aFestivo(1)
                                    .Item("17").Exento += aFestivo(1)
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    FestivoAnterior = 0
                                Else
                                    If (.Item("17").Total <> 0 And Exento > 0) Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        FestivoAnterior = 0
                                    End If
                                End If


                            Else
                                ' Otherwise a nonzero exempt part below the cap is booked and
                                ' subtracted from the cap.
                                If Exento <> 0 Then
                                    .Item("EX17").Total += Exento
                                    .Item("17").Exento += Exento
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    FestivoAnterior -= Exento
                                    FestivoAnterior = IIf(FestivoAnterior <= 0, 0, FestivoAnterior)
                                Else
                                    If (.Item("17").Total <> 0 And Exento > 0) Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        FestivoAnterior = 0
                                    End If
                                End If
                            End If

                            ''''''''''''''''''''' SECCION D ", DESCANSO"

                            Dim aDescanso() As Double = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, rowHrs.DescansoActuales, 0, NumRenglones, ExtraAnterior, .Item("18").Exento_UMA)

                            .Item("18").Cap1 += rowHrs.DescansoActuales
                            .Item("18").Total += aDescanso(0)
                            ExtraAnterior += aDescanso(3)
                            ' For rest days the comparison with the cap uses position 3 of
                            ' SUB_DESCANSO_'s result, while the amount booked in the middle branch
                            ' below is position 1.
                            Exento = aDescanso(3)

                            ' Three outcomes: the value reaches the open cap, so the cap itself is
                            ' booked and closed; it is positive and below the cap, so position 1
                            ' is booked and deducted; or neither, in which case, if 18 has a
                            ' total, only its taxed part is recomputed and the cap is closed.
                            If (Exento >= FestivoAnterior) And FestivoAnterior > 0 Then
                                .Item("EX18").Total += FestivoAnterior
                                .Item("18").Exento += FestivoAnterior
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                FestivoAnterior = 0
                            Else
                                If Exento > 0 And FestivoAnterior > 0 And Exento < FestivoAnterior Then
                                    .Item("EX18").Total += aDescanso(1)
                                    .Item("18").Exento += aDescanso(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    FestivoAnterior -= aDescanso(1)
                                    FestivoAnterior = IIf(FestivoAnterior <= 0, 0, FestivoAnterior)
                                Else
                                    If (.Item("18").Total <> 0 And Exento >= 0) Then
                                        .Item("EX18").Total += 0
                                        .Item("18").Exento += 0
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                        FestivoAnterior = 0
                                    End If
                                End If
                            End If

                            ''''''''''''''''''''' SECCION E ", HORAS EXTRAS FIJAS"
                            Dim aFijas() As Double = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, rowHrs.HorasExtra_fijas, 0, CInt(NumRenglones), ExtraAnterior, .Item("10C").Exento_UMA)
                            ' Fixed overtime is booked under 10C but its exempt part also goes to
                            ' EX10, shared with double overtime; the same three-way cap rule as
                            ' rest days applies, here with position 1 for both the comparison and
                            ' the booked amount.
                            .Item("10C").Cap1 += rowHrs.HorasExtra_fijas
                            .Item("10C").Total += aFijas(0)
                            ExtraAnterior += aFijas(1)
                            Exento = aFijas(1)


                            If (Exento >= FestivoAnterior) And FestivoAnterior > 0 Then
                                .Item("EX10").Total += FestivoAnterior
                                .Item("10C").Exento += FestivoAnterior
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                FestivoAnterior = 0
                            Else
                                If Exento > 0 And FestivoAnterior > 0 And Exento < FestivoAnterior Then

                                    .Item("EX10").Total += aFijas(1)
                                    .Item("10C").Exento += aFijas(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    FestivoAnterior -= aFijas(1)
                                    FestivoAnterior = IIf(FestivoAnterior <= 0, 0, FestivoAnterior)

                                Else

                                    If (.Item("10C").Total <> 0 And Exento >= 0) Then
                                        .Item("EX10").Total += 0
                                        .Item("10C").Exento += 0
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                        FestivoAnterior = 0
                                    End If
                                End If
                            End If

                            Semana = rowHrs.Semana
                        End If

                    Next


                    '''''''''''''''''''''''''
                    .Item("EXEN").Total += .Item("EX10").Total
                    ' The weekly exempt buckets are added to the EXEN accumulator once, after all
                    ' weeks.
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Triple overtime is the daily salary over 8 hours times 3 per hour, all taxed: e.g. 400 a day
    ''' and 2 hours give 150 per hour and 300, placed at positions 0 and 2 with position 1 left 0.
    ''' No hours returns all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR As CLS_TRABAJADORc, Horas As Double) As Double()

        Dim aMontos(3) As Double

        Try
            With mTRABAJADOR
                If Horas > 0 Then

                    aMontos(0) = mTRABAJADOR.SueldoDiario / 8 * 3 * Horas
                    aMontos(2) = aMontos(0)

                    aMontos(2) = aMontos(0)

                End If

                Return aMontos

            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices double overtime as the daily salary over 8 times 2 per hour. A worker at or below the
    ''' minimum wage gets it all exempt; otherwise half is exempt, limited to the cap of 5 or 10
    ''' ("Q") daily references, and the rest is taxed. Position 3 then carries the week's running
    ''' exempt total, starting from AcumEx.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double, MontoAnterior As Double, nExentos As Integer, AcumEx As Double, ExentoUMA As Boolean) As Double()
        Dim aMontos(4) As Double
        Dim TopeFestivo As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then

                        TopeFestivo = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim MultiplicaTope As Double
                        MultiplicaTope = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)

                        TopeFestivo *= MultiplicaTope

                        ' E.g. 400 a day and 9 hours give 900; with a reference of 100 in a weekly
                        ' period the cap is 500, so half, 450, is exempt and 450 taxed.
                        aMontos(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas

                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            aMontos(1) = aMontos(0)
                            aMontos(3) = aMontos(0)
                        Else
                            If aMontos(0) / 2 <= TopeFestivo Then
                                aMontos(1) = aMontos(0) / 2
                                aMontos(2) = aMontos(0) / 2
                                aMontos(3) = aMontos(0) / 2
                            Else
                                aMontos(1) = TopeFestivo
                                aMontos(2) = aMontos(0) - TopeFestivo
                                aMontos(3) = TopeFestivo
                            End If
                        End If

                        ' If what was already exempt this week plus this amount passes the cap,
                        ' the exempt part shrinks to what is left of the cap, at least 0, and the
                        ' running total is pinned at the cap; e.g. AcumEx 300 and 450 give exempt
                        ' 200 and a running total of 500.
                        If AcumEx + aMontos(3) > TopeFestivo Then
                            aMontos(1) = TopeFestivo - AcumEx
                            If aMontos(1) < 0 Then aMontos(1) = 0
                            aMontos(3) = TopeFestivo
                        Else
                            aMontos(3) = AcumEx + aMontos(3)
                        End If

                    End If


                    Return aMontos
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed overtime is priced on a seven-day basis, the daily salary over 7 times 2 per hour,
    ''' with the exempt half capped at 5 daily references regardless of category.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double, MontoAnterior As Double, nExentos As Integer, AcumEx As Double, ExentoUMA As Boolean) As Double()

        Dim aMontos(4) As Double
        Dim mTOPE As Double

        Try
            With mTRABAJADOR
                If Horas > 0 Then

                    '''' Se multiplica el salario minimo por 5
                    mTOPE = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5
                    ' E.g. 350 a day and 4 hours give 400; with a reference of 100 the cap is 500,
                    ' so 200 is exempt and 200 taxed.
                    aMontos(0) = mTRABAJADOR.SueldoDiario / 7 * 2 * Horas

                    ' At or below the minimum wage the whole amount is exempt and position 2 stays
                    ' 0; unlike the double-overtime helper, AcumEx does not limit the result here.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        aMontos(1) = aMontos(0)
                        aMontos(3) = aMontos(0)
                    Else
                        If aMontos(0) / 2 <= mTOPE Then
                            aMontos(1) = aMontos(0) / 2
                            aMontos(2) = aMontos(0) / 2
                            aMontos(3) = aMontos(0) / 2
                        Else
                            aMontos(1) = mTOPE
                            aMontos(2) = aMontos(0) - mTOPE
                            aMontos(3) = mTOPE
                        End If
                    End If

                End If

                Return aMontos

            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function


End Class
