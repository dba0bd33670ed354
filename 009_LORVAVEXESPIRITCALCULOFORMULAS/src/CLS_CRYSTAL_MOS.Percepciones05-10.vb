' Computes one worker's payroll earning concepts by reading and updating entries of a shared
' concepts collection keyed by codes such as "05", "06", "07", "08", "08A", "10", "11", "17", "18"
' and "10C". Each public routine first lets a captured value (Capturado with Cap1) replace the
' computed amount, then sets Total, Exento and Gravado, with Gravado kept as Total minus Exento.
' Several routines add into running entries "PGR1", "PGR2" and "EXEN", so each call adds again to
' what those already hold. The overtime routine groups time records by week and spreads a weekly
' exemption cap across concepts 10, 17, 18 and 10C, using private helpers that return amount
' arrays. Errors are caught and shown in a message box rather than passed to the caller.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_MOS
    Implements I_FORMULARIO

    ''' <summary>
    ''' A captured DPEND day count wins, then a captured 05 amount; only for operation "N" are
    ''' pending days derived from dates. Example: last movement Jan 1, period start Feb 8, daily
    ''' wage 300 gives 38 days and 05 = 11,400.
    ''' </summary>
    Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try

            With mCONCEPTOS
                ' Both totals are reset first so a rerun keeps no stale amount; if no branch
                ' applies, 05 ends at zero.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                If .Item("DPEND").Capturado Then
                    ' A captured DPEND with Cap1 = 0 leaves both concepts at zero and does not
                    ' fall through to the 05 capture.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        ' 05 keeps the day count in Cap1 and the money amount in Total.
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                    End If
                ' Here Cap1 is taken as a money amount, not as days.
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                ElseIf Operacion.Trim = "N" Then
                    ' Applies only when the worker had no earnings in the previous period and the
                    ' last movement is "A" or "R". The movement code is compared untrimmed here,
                    ' while the blank check below trims it.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        ' The movement date must fall inside the previous period, bounds included.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff with DayOfYear counts whole days, so this is the gap from
                            ' the movement date to the current period start.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)     '8 de febrero - 1 de enero
                            ' A movement dated after the period start would give a negative count,
                            ' so it is clamped to zero.
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                        End If
                    ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                        ' With no movement code, the hire date is used instead, under the same
                        ' previous-period window.
                        If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)   '4 de abril - 1 de enero
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                        End If
                    End If
                End If

                ' The whole 05 amount is taxed.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured amount replaces Total; otherwise the Total already on the entry is kept. Either
    ''' way, the whole amount is exempt and nothing is taxed.
    ''' </summary>
    Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("06").Capturado Then .Item("06").Total = .Item("06").Cap1
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture rule as concept 06, but the amount is fully taxed and also added to PGR1.
    ''' </summary>
    Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("07").Capturado Then .Item("07").Total = .Item("07").Cap1
                ' The addition is cumulative, so calling this twice for one worker adds 07 to PGR1
                ' twice.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors concept 07 for concept 08: an optional capture override, an addition to PGR1, and
    ''' full taxation.
    ''' </summary>
    Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("08").Capturado Then .Item("08").Total = .Item("08").Cap1
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture, the amount is 16 days of the selected daily base minus the concept 31
    ''' total, and it is computed only when 31 is nonzero. Example: base 100 gives 1,600; with 31 =
    ''' 1,200 the amount is 400. The result is not clamped, so a 31 total above the base gives a
    ''' negative amount.
    ''' </summary>
    Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                .Item("08A").Total = 0
                With mTRABAJADOR
                    ' The worker's kardex is loaded before any amount is computed, even when the
                    ' capture path is taken.
                    .LoadKardexBasico()
                End With

                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    Dim aux As Double
                    ' IIf evaluates both parameters and returns Object, so CDbl converts the
                    ' chosen base; AplicaUma must be exactly "SI" to pick the UMA value.
                    aux = CDbl(IIf(mCONCEPTOS.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = aux - .Item("31").Total
                    End If
                End If

                ' This concept accumulates into PGR2 rather than PGR1.
                .Item("PGR2").Total = .Item("PGR2").Total + .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Does nothing when no overtime collection is given. The first pass merges records into one
    ''' entry per week. The second pass pays double, triple, holiday, rest-day and fixed hours for
    ''' each non-truncated week and draws exempt amounts from a weekly cap.
    ''' </summary>
    Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs IsNot Nothing Then
            Try
                With mPERIODO
                    With mCONCEPTOS
                        ' Only these three totals are reset here. Cap1, Exento and Gravado of 10,
                        ' and the 17, 18, 10C, EX17 and EX18 entries, are added to as they stand.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0

                        .Item("11").Total = 0
                        Dim MontoAnterior As Double = 0
                        Dim Horas10 As CLS_TIEMPoEXTRA
                        Dim Horas10Collection As New CLS_TIEMPoEXTRA_COLLECTION
                        Dim nExentos As Integer
                        Dim aux As CLS_TIEMPoEXTRA
                        Dim SemanaAnt As Integer = 0
                        ' nExentos counts raw records, not merged weeks, and is handed to the
                        ' helpers as NumExentos.
                        nExentos = 0
                        For Each aux In mCONCEPTOSHrs
                            nExentos = nExentos + 1
                            ' Grouping compares only with the previous record's week, so records
                            ' for one week must arrive one after another to merge into one entry.
                            If aux.Semana <> SemanaAnt Then
                                Horas10 = New CLS_TIEMPoEXTRA
                                Horas10.ClaveConcepto = aux.Semana.ToString
                            Else
                                ' Later records of the same week update the entry already in the
                                ' collection in place.
                                Horas10 = Horas10Collection(aux.Semana.ToString)
                            End If
                            Horas10.DescansoActuales = Horas10.DescansoActuales + aux.DescansoActuales
                            Horas10.DescansoAnteriores = Horas10.DescansoAnteriores + aux.DescansoAnteriores
                            Horas10.DescansoTotal = Horas10.DescansoTotal + aux.DescansoTotal

                            Horas10.FestivoActual = Horas10.FestivoActual + aux.FestivoActual
                            Horas10.FestivoAnteriores = Horas10.FestivoAnteriores + aux.FestivoAnteriores
                            Horas10.FestivoTotal = Horas10.FestivoTotal + aux.FestivoTotal

                            Horas10.HorasExtraActuales = Horas10.HorasExtraActuales + aux.HorasExtraActuales
                            Horas10.HorasExtraAnteriores = Horas10.HorasExtraAnteriores + aux.HorasExtraAnteriores
                            Horas10.HorasExtraTotales = Horas10.HorasExtraTotales + aux.HorasExtraTotales

                            Horas10.HorasExtra_fijas = Horas10.HorasExtra_fijas + aux.HorasExtra_fijas
                            ' One truncated record is enough to mark the whole week as truncated.
                            Horas10.IsSemanaTrunca = Horas10.IsSemanaTrunca Or aux.IsSemanaTrunca

                            Horas10.ClavePeriodo = aux.ClavePeriodo
                            Horas10.Semana = aux.Semana

                            ' The entry is added only when it is created; later updates reach it
                            ' through the shared reference.
                            If aux.Semana <> SemanaAnt Then Horas10Collection.Add(Horas10)

                            SemanaAnt = aux.Semana

                        Next
                        SemanaAnt = 0
                        'Exencion Global para 10 Horas Extras
                        Dim Exento10 As Double
                        ' The daily base for the weekly cap is the UMA value or the minimum wage,
                        ' chosen by the concept 10 flag.
                        Exento10 = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim Horas As Integer

                        For Each aux In Horas10Collection
                            ' The cap is the base times 10 hours for categories starting with "Q",
                            ' otherwise 5. Example: base 100 in a non-Q period gives a weekly cap
                            ' of 500.
                            Horas = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            Dim Exentos As Double = Exento10 * Horas

                            ' The running exempt amount restarts whenever a new week begins.
                            If aux.Semana <> SemanaAnt Then
                                MontoAnterior = 0
                            End If

                            Dim NumExentos As Double = nExentos

                            Dim exento As Double
                            Dim Triples As Integer
                            ' Hours up to the threshold (9, or 18 for "Q") are paid double, and
                            ' the rest triple. Example: 12 hours in a non-Q week give 9 double and
                            ' 3 triple hours. Both are added to any values already on the entry.
                            Triples = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                            aux.HorasExtraDobles = aux.HorasExtraDobles + IIf(aux.HorasExtraActuales >= Triples, Triples, aux.HorasExtraActuales)
                            aux.HorasExtraTriples = aux.HorasExtraTriples + IIf(aux.HorasExtraActuales >= Triples, aux.HorasExtraActuales - Triples, 0)
                            ' Truncated weeks are skipped, so they get no pay from this routine.
                            If Not aux.IsSemanaTrunca Then
                                Dim Res10 As Double()
                                ' The result is read as index 0 amount, 1 exempt, 2 taxed and 3
                                ' running exempt amount for the week.
                                Res10 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, aux.HorasExtraDobles, 0, NumExentos, MontoAnterior, .Item("10").Exento_UMA)
                                .Item("10").Cap1 = .Item("10").Cap1 + aux.HorasExtraDobles
                                .Item("10").Total = .Item("10").Total + Res10(0)

                                'Suma del acumulado
                                MontoAnterior = MontoAnterior + Res10(3)

                                exento = Res10(1)
                                ' If the helper's exempt amount reaches the remaining cap, only
                                ' the cap is counted as exempt and the cap is used up. Otherwise
                                ' the helper's exempt part is counted, its taxed part goes to
                                ' PGR1, and the cap shrinks but never below zero.
                                If exento >= Exentos Then
                                    .Item("EX10").Total = .Item("EX10").Total + Exentos
                                    .Item("10").Exento = .Item("10").Exento + Exentos
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    Exentos = 0
                                Else
                                    .Item("EX10").Total = .Item("EX10").Total + Res10(1)
                                    .Item("PGR1").Total = .Item("PGR1").Total + Res10(2)

                                    .Item("10").Exento = .Item("10").Exento + Res10(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    Exentos = Exentos - Res10(1)

                                    Exentos = IIf(Exentos <= 0, 0, Exentos)
                                End If

                                Dim Res11 As Double()
                                ' Triple hours are fully taxed, and their whole amount goes to
                                ' PGR1.
                                Res11 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, aux.HorasExtraTriples)
                                .Item("11").Cap1 = .Item("11").Cap1 + aux.HorasExtraTriples
                                .Item("11").Total = .Item("11").Total + Res11(0)
                                .Item("PGR1").Total = .Item("PGR1").Total + Res11(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento


                                Dim Res17 As Double()
                                Res17 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, aux.FestivoActual, 0, NumExentos, MontoAnterior, .Item("17").Exento_UMA)
                                .Item("17").Cap1 = .Item("17").Cap1 + aux.FestivoActual
                                .Item("17").Total = .Item("17").Total + Res17(0)
                                'Suma del acumulado
                                MontoAnterior = MontoAnterior + Res17(3)

                                exento = Res17(1)
                                ' VB's Or and And evaluate every operand. The branch runs when the
                                ' exempt amount covers the cap, or when a cap remains and this
                                ' week has holiday hours with a nonzero total.
                                If exento >= Exentos Or (Exentos > 0 And .Item("17").Total <> 0 And aux.FestivoActual > 0) Then
                                    ' While any cap remains, the full holiday exempt amount is
                                    ' counted and the cap is then cleared.
                                    If Exentos > 0 Then

                                        .Item("EX17").Total = .Item("EX17").Total + Res17(1)
                                        .Item("17").Exento = .Item("17").Exento + Res17(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        Exentos = 0
                                    ' These branches add zero exempt; they only refresh Gravado
                                    ' and clear the cap.
                                    ElseIf .Item("17").Total <> 0 And exento > 0 Then
                                        .Item("EX17").Total = .Item("EX17").Total + 0
                                        .Item("17").Exento = .Item("17").Exento + 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        Exentos = 0
                                    End If

                                Else

                                    ' A nonzero holiday exempt amount below the cap is counted and
                                    ' subtracted from the cap, floored at zero.
                                    If exento <> 0 Then
                                        .Item("EX17").Total = .Item("EX17").Total + exento
                                        .Item("17").Exento = .Item("17").Exento + exento
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        Exentos = Exentos - exento

                                        Exentos = IIf(Exentos <= 0, 0, Exentos)
                                    ElseIf .Item("17").Total <> 0 And exento > 0 Then
                                        .Item("EX17").Total = .Item("EX17").Total + 0
                                        .Item("17").Exento = .Item("17").Exento + 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        Exentos = 0
                                    End If

                                End If


                                Dim Res18 As Double()
                                Res18 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, aux.DescansoActuales, 0, NumExentos, MontoAnterior, .Item("18").Exento_UMA)
                                .Item("18").Cap1 = .Item("18").Cap1 + aux.DescansoActuales
                                .Item("18").Total = .Item("18").Total + Res18(0)
                                'Suma del acumulado
                                MontoAnterior = MontoAnterior + Res18(3)

                                ' There are three cases. When the result covers a positive cap,
                                ' the cap is counted as exempt. When it is positive but smaller,
                                ' the helper's exempt amount is counted and the cap shrinks.
                                ' Otherwise no exempt amount is added and the cap is cleared.
                                exento = Res18(3)
                                If exento >= Exentos And Exentos > 0 Then

                                    .Item("EX18").Total = .Item("EX18").Total + Exentos
                                    .Item("18").Exento = .Item("18").Exento + Exentos
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    Exentos = 0
                                ElseIf exento > 0 And Exentos > 0 And exento < Exentos Then


                                    .Item("EX18").Total = .Item("EX18").Total + Res18(1)
                                    .Item("18").Exento = .Item("18").Exento + Res18(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    Exentos = Exentos - Res18(1)

                                    Exentos = IIf(Exentos <= 0, 0, Exentos)
                                ElseIf .Item("18").Total <> 0 And exento >= 0 Then
                                    .Item("EX18").Total = .Item("EX18").Total + 0
                                    .Item("18").Exento = .Item("18").Exento + 0
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    Exentos = 0
                                End If

                                ' Fijas

                                Dim Res10Fija As Double()
                                ' Fixed hours draw on the same remaining cap, and their exempt
                                ' part is added to EX10, the same entry used for concept 10.
                                Res10Fija = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, aux.HorasExtra_fijas, 0, NumExentos, MontoAnterior, .Item("10C").Exento_UMA)
                                .Item("10C").Cap1 = .Item("10C").Cap1 + aux.HorasExtra_fijas
                                .Item("10C").Total = .Item("10C").Total + Res10Fija(0)
                                'Suma del acumulado
                                MontoAnterior = MontoAnterior + Res10Fija(1)

                                exento = Res10Fija(1)
                                ' The same three-case rule as for concept 18 applies here to
                                ' concept 10C.
                                If exento >= Exentos And Exentos > 0 Then

                                    .Item("EX10").Total = .Item("EX10").Total + Exentos
                                    .Item("10C").Exento = .Item("10C").Exento + Exentos
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    Exentos = 0
                                ElseIf exento > 0 And Exentos > 0 And exento < Exentos Then


                                    .Item("EX10").Total = .Item("EX10").Total + Res10Fija(1)
                                    .Item("10C").Exento = .Item("10C").Exento + Res10Fija(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    Exentos = Exentos - Res10Fija(1)

                                    Exentos = IIf(Exentos <= 0, 0, Exentos)
                                ElseIf .Item("10C").Total <> 0 And exento >= 0 Then
                                    .Item("EX10").Total = .Item("EX10").Total + 0
                                    .Item("10C").Exento = .Item("10C").Exento + 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    Exentos = 0
                                End If

                                ' SemanaAnt is updated only for weeks that were processed.
                                SemanaAnt = aux.Semana
                            End If
                        Next


                        ' EXEN is added to, not replaced, and EX17 and EX18 were not reset by this
                        ' routine, so their earlier amounts are included.
                        .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX10").Total
                        .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX17").Total
                        .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX18").Total

                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " + ex.Message)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Triple hours are paid at three times an eighth of the daily wage. Example: daily 400 and 3
    ''' hours give 50 × 3 × 3 = 450. Index 2 repeats the amount as taxed, and index 1 stays 0, so
    ''' nothing is exempt.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim mTRAB As CLS_TRABAJADORc
        Dim Res(3) As Double
        Try
            mTRAB = mTRABAJADOR
            If Horas > 0 Then
                Res(0) = (mTRAB.SueldoDiario / 8) * 3 * Horas
                Res(2) = Res(0)
                Res(2) = Res(0)
            End If
            ' With zero or negative hours, every slot stays 0. After a caught exception the
            ' function returns Nothing.
            Return Res
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double hours are paid at two times an eighth of the daily wage. At or below the minimum wage
    ''' the whole amount is exempt; above it, half is exempt up to the weekly cap. The cap is then
    ''' shared with AcumEx, the amount already exempted this week.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mTRAB As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim ExentosSemana As Double
        Dim Res(4) As Double
        Try
            mTRAB = mTRABAJADOR
            mPER = mPERIODO
            If Horas > 0 Then
                Dim exen As Double

                exen = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim hrs As Double
                ' The cap hours follow the caller's rule: 10 for "Q" categories, otherwise 5.
                hrs = IIf(Mid(mPER.Categoria, 1, 1) = "Q", 10, 5)
                ExentosSemana = exen * hrs

                Res(0) = (mTRAB.SueldoDiario / 8) * 2 * Horas
                ' In this case the taxed slot, index 2, stays 0.
                If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Res(1) = Res(0)
                    Res(3) = Res(0)
                Else
                    ' Example: daily 400 and 4 hours give 400. With a base of 100 the cap is 500,
                    ' so 200 is exempt and 200 is taxed.
                    If (Res(0) / 2) <= ExentosSemana Then
                        Res(1) = Res(0) / 2
                        Res(2) = Res(0) / 2
                        Res(3) = Res(0) / 2
                    Else
                        Res(1) = ExentosSemana
                        Res(2) = Res(0) - ExentosSemana
                        Res(3) = ExentosSemana
                    End If
                End If

                ' Example: with AcumEx 400 and a running 200, the total 600 exceeds 500. The
                ' exempt amount drops to 100 and index 3 becomes 500. With AcumEx 0, index 3 would
                ' be 200.
                If AcumEx + Res(3) > ExentosSemana Then
                    Res(1) = ExentosSemana - AcumEx
                    If Res(1) < 0 Then Res(1) = 0
                    Res(3) = ExentosSemana
                Else
                    Res(3) = AcumEx + Res(3)
                End If

            End If
            Return Res
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed hours are paid at two times a seventh of the daily wage, and the cap is always 5 times
    ''' the base, whatever the category. Unlike the double-hour helper, this one does not limit the
    ''' result by the amount already exempted. Example: daily 350 and 2 hours give 200, of which 100
    ''' is exempt.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mTRAB As CLS_TRABAJADORc
        Dim ExentosSemana As Double
        Dim Res(4) As Double
        Try
            mTRAB = mTRABAJADOR
            If Horas > 0 Then
                Dim exen As Double

                exen = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ExentosSemana = exen * 5
                Res(0) = (mTRAB.SueldoDiario / 7) * 2 * Horas


                If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Res(1) = Res(0)
                    Res(3) = Res(0)
                Else
                    If (Res(0) / 2) <= ExentosSemana Then
                        Res(1) = Res(0) / 2
                        Res(2) = Res(0) / 2
                        Res(3) = Res(0) / 2
                    Else
                        Res(1) = ExentosSemana
                        Res(2) = Res(0) - ExentosSemana
                        Res(3) = ExentosSemana
                    End If
                End If

            End If
            ' With no hours every slot is 0; after a caught exception the function returns
            ' Nothing.
            Return Res

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " + ex.Message)
        End Try
    End Function

End Class
