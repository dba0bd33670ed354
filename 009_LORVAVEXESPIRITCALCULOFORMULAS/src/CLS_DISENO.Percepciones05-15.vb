' Computes several pay concepts for one worker in one period and writes each concept's Total,
' Cap1, Exento and Gravado onto the entries of mCONCEPTOS, which are looked up by string key. Most
' amounts come from the worker's SueldoDiario, and each method recomputes only its own keys.
' p_10_HORAS_EXTRAS_ first merges the overtime entries by week. For each week it then calls the
' doubles, triples, holiday, rest-day and fixed-hours helpers in that order, and they draw on one
' exempt cap built from gPARAMS02.UMA_Diario or gPARAMS02.SalarioMinimoDf. Every method catches
' its own exceptions and shows them in a MessageBox labelled with its name instead of rethrowing.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_DISENO
    Implements I_FORMULARIO
    ''' <summary>
    ''' Fills concept "05" from one of three sources in priority order: a captured "DPEND" day
    ''' count, then a captured "05" amount, then days derived from the worker's last movement. A
    ''' captured "DPEND" blocks the other two even when its Cap1 is zero, and in that case "05"
    ''' stays at zero.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' Both totals are zeroed first, so a branch that sets nothing leaves a zero total
                ' rather than the value from a previous run.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        ' The captured days are scaled by 1.1666 before anything else, and 05.Cap1
                        ' receives the scaled figure. For example, Cap1 6 gives 6.9996, and with
                        ' SueldoDiario 300 that yields 05.Total 2099.88.
                        .Item("DPEND").Total = .Item("DPEND").Cap1 * 1.1666
                        .Item("05").Cap1 = .Item("DPEND").Total
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If

                ' A captured "05" amount is copied as-is. If its Cap1 is zero, the total stays
                ' zero.
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                Else
                    ' The fallback applies only when the worker had no perception in the previous
                    ' period (PercPeriodoAnt 0), the last movement is "A" or "R", and that
                    ' movement falls inside the previous period's date range. VB's And/Or evaluate
                    ' every operand here.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff with DayOfYear counts whole days from the movement date to
                            ' the current period start. A movement 10 days before the start gives
                            ' 10.
                            .Item("DPEND").Total = DateAndTime.DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1)
                            ' A movement dated after the period start would give a negative count,
                            ' so it is clamped to zero.
                            If .Item("DPEND").Total < 0 Then
                                .Item("DPEND").Total = 0
                            End If
                            ' Here Cap1 keeps the raw day count. The 1.1666 factor is applied only
                            ' to the money amount, and only when the period category starts with
                            ' "S". For example, 10 days at SueldoDiario 200 gives 2333.2 under "S"
                            ' and 2000 otherwise.
                            .Item("05").Cap1 = .Item("DPEND").Total
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario * 1.1666
                            Else
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If
                End If
                ' Concept "05" is always fully taxable: Exento is forced to zero, so Gravado
                ' equals Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "06" is treated as fully exempt. A captured Cap1 replaces the total; otherwise
    ''' whatever Total the entry already held is kept and then marked exempt.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Nothing happens when mCONCEPTOSHrs is Nothing. Totals for "17", "18", "10C", "EX17", "EX18"
    ''' and "EXEN", and Cap1/Exento of every concept touched, are added to with += and are not reset
    ''' here. They therefore build on the values they held on entry.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        If Not mCONCEPTOSHrs Is Nothing Then
            Try
                With mPERIODO
                    With mCONCEPTOS

                        ' Only these three totals are reset before the weekly loop.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0

                        Dim AcumEx As Double = 0

                        ' ConcepHrs holds one merged entry per week, keyed by the week number as a
                        ' string. nExentos counts the raw entries, not the weeks.
                        Dim ConcepHrs As New CLS_TIEMPoEXTRA_COLLECTION
                        Dim nExentos As Integer = 0
                        Dim SemanaLast As Integer
                        Dim cc As CLS_TIEMPoEXTRA
                        For Each conc As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                            nExentos += 1
                            ' Entries merge only when they follow each other with the same Semana,
                            ' so the input must already be ordered by week. SemanaLast starts at
                            ' the Integer default of zero.
                            If conc.Semana <> SemanaLast Then
                                cc = New CLS_TIEMPoEXTRA
                                cc.ClaveConcepto = conc.Semana.ToString
                            Else
                                cc = ConcepHrs.Item(conc.Semana.ToString)
                            End If
                            cc.DescansoActuales += conc.DescansoActuales
                            cc.DescansoAnteriores += conc.DescansoAnteriores
                            cc.DescansoTotal += conc.DescansoTotal
                            cc.FestivoActual += conc.FestivoActual
                            cc.FestivoAnteriores += conc.FestivoAnteriores
                            cc.FestivoTotal += conc.FestivoTotal
                            cc.HorasExtraActuales += conc.HorasExtraActuales
                            cc.HorasExtraAnteriores += conc.HorasExtraAnteriores
                            cc.HorasExtraTotales += conc.HorasExtraTotales
                            cc.HorasExtra_fijas += conc.HorasExtra_fijas

                            cc.ClavePeriodo = conc.ClavePeriodo
                            cc.Semana = conc.Semana
                            ' A week counts as truncated if any of its merged entries was flagged
                            ' truncated. ClavePeriodo is taken from the last entry merged.
                            cc.IsSemanaTrunca = cc.IsSemanaTrunca Or conc.IsSemanaTrunca

                            ' The aggregate is added only when it was created in this pass. On
                            ' later entries of the same week it is already in the collection and
                            ' is updated in place.
                            If conc.Semana <> SemanaLast Then ConcepHrs.Add(cc)
                            SemanaLast = conc.Semana
                        Next

                        SemanaLast = 0
                        Dim ChecaMonto As Double
                        Dim MontoExento As Double
                        Dim D_Base As Double
                        Dim CuentaExentos As Double
                        Dim HorasP As Integer

                        ' The exempt base is the daily UMA when concept "10" is flagged
                        ' Exento_UMA, otherwise the general minimum wage. This base is used only
                        ' for the weekly cap in this method; each helper picks its own base from
                        ' its own concept's flag.
                        D_Base = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim D_Nexentos As Integer

                        For Each conc As CLS_TIEMPoEXTRA In ConcepHrs
                            ' Each week starts with a fresh exempt cap of base × 10 for "Q"
                            ' periods or base × 5 otherwise. For example, base 100 in a "Q" period
                            ' gives 1000.
                            D_Nexentos = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            ChecaMonto = D_Base * D_Nexentos

                            ' AcumEx, the exempt amount already counted for the current week,
                            ' restarts when the week changes. SemanaLast is updated only at the
                            ' end of a non-truncated week.
                            If conc.Semana <> SemanaLast Then AcumEx = 0

                            ' The raw entry count is passed to the helpers. Only SUB_DESCANSO_
                            ' uses it as a multiplier of its cap.
                            CuentaExentos = nExentos

                            '=========== 10 EX-10

                            'SUB_HORAS_EXTRAS_DOBLES_P_: ---------------------
                            HorasP = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                            ' Hours up to the limit (18 for "Q", 9 otherwise) become doubles, and
                            ' the rest become triples. For example, 12 hours in an "S" period
                            ' split into 9 doubles and 3 triples.
                            conc.HorasExtraDobles += IIf(conc.HorasExtraActuales >= HorasP, HorasP, conc.HorasExtraActuales)
                            conc.HorasExtraTriples += IIf(conc.HorasExtraActuales >= HorasP, conc.HorasExtraActuales - HorasP, 0)

                            ' Truncated weeks still get the double/triple split above, but they
                            ' add nothing to any concept and do not advance SemanaLast.
                            If conc.IsSemanaTrunca = False Then

                                Dim Calculo_HorasExtrasDobles_P As Double()
                                ' Result(0) is the double-pay amount, Result(1) is the exempt
                                ' part, and Result(3) is the running exempt figure for the week.
                                Calculo_HorasExtrasDobles_P = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, conc.HorasExtraDobles, 0, CuentaExentos, AcumEx, .Item("10").Exento_UMA)
                                .Item("10").Cap1 += conc.HorasExtraDobles
                                .Item("10").Total += Calculo_HorasExtrasDobles_P(0)

                                AcumEx += Calculo_HorasExtrasDobles_P(3)
                                ' The exempt part is limited by what remains of this week's cap.
                                ' For example, with a cap of 1000 and 600 exempt, EX10 gets 600
                                ' and 400 is left for the holiday, rest-day and fixed-hours steps
                                ' that follow. Order matters, because doubles draw on the cap
                                ' first.
                                MontoExento = Calculo_HorasExtrasDobles_P(1)
                                'Asignación de pagadas como Exentas ...
                                If MontoExento >= ChecaMonto Then
                                    .Item("EX10").Total += ChecaMonto
                                    .Item("10").Exento += ChecaMonto
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    ChecaMonto = 0
                                Else
                                    .Item("EX10").Total += Calculo_HorasExtrasDobles_P(1)
                                    .Item("10").Exento += Calculo_HorasExtrasDobles_P(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    ChecaMonto -= Calculo_HorasExtrasDobles_P(1)
                                    ChecaMonto = IIf(ChecaMonto <= 0, 0, ChecaMonto)
                                End If


                                'SUB_HORAS_EXTRAS_TRIPLES_: --------------------
                                Dim Calculo_HorasExtrasTriples As Double()
                                ' Triple hours carry no exempt part, so "11" is fully taxable.
                                ' Only Result(0) is read.
                                Calculo_HorasExtrasTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, conc.HorasExtraTriples)
                                .Item("11").Cap1 += conc.HorasExtraTriples
                                .Item("11").Total += Calculo_HorasExtrasTriples(0)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                'SUB_FESTIVO: -----------------------
                                Dim Calculo_Festivo As Double()
                                ' Holiday days draw on the cap left after doubles, using concept
                                ' "17"'s own Exento_UMA flag for its base.
                                Calculo_Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, conc.FestivoActual, 0, CuentaExentos, AcumEx, .Item("17").Exento_UMA)
                                .Item("17").Cap1 += conc.FestivoActual
                                .Item("17").Total += Calculo_Festivo(0)
                                AcumEx += Calculo_Festivo(3)
                                MontoExento = Calculo_Festivo(1)
                                ' When the helper's exempt amount covers the remaining cap, only
                                ' the remaining cap is exempted. If the cap is already zero, only
                                ' Gravado is recomputed, and only when "17" has a total.
                                If MontoExento >= ChecaMonto Then
                                    If ChecaMonto > 0 Then
                                        .Item("EX17").Total += ChecaMonto
                                        .Item("17").Exento += ChecaMonto
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        ChecaMonto = 0
                                    ElseIf .Item("17").Total <> 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        ChecaMonto = 0
                                    End If
                                Else
                                    ' When the exempt amount is below the remaining cap and is
                                    ' zero, neither Exento nor Gravado of "17" is touched in this
                                    ' pass.
                                    If MontoExento <> 0 Then
                                        .Item("EX17").Total += MontoExento
                                        .Item("17").Exento += MontoExento
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        ChecaMonto -= MontoExento
                                        ChecaMonto = IIf(ChecaMonto <= 0, 0, ChecaMonto)
                                    ElseIf (.Item("17").Total <> 0 And MontoExento > 0) Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        ChecaMonto = 0
                                    End If

                                End If


                                'SUB_DESCANSO: ----------------------------------
                                Dim Calculo_Descanso As Double()
                                ' Rest days follow the same cap-sharing rule as doubles, with the
                                ' remainder after holidays. Their exempt part is recorded in
                                ' "EX18".
                                Calculo_Descanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, conc.DescansoActuales, 0, CuentaExentos, AcumEx, .Item("18").Exento_UMA)
                                .Item("18").Cap1 += conc.DescansoActuales
                                .Item("18").Total += Calculo_Descanso(0)
                                AcumEx += Calculo_Descanso(3)
                                MontoExento = Calculo_Descanso(1)
                                If (MontoExento >= ChecaMonto) Then
                                    .Item("EX18").Total += ChecaMonto
                                    .Item("18").Exento += ChecaMonto
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    ChecaMonto = 0
                                Else
                                    .Item("EX18").Total += Calculo_Descanso(1)
                                    .Item("18").Exento += Calculo_Descanso(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    ChecaMonto -= Calculo_Descanso(1)
                                    ChecaMonto = IIf(ChecaMonto <= 0, 0, ChecaMonto)
                                End If

                                ' 10C ----------------------------
                                Dim Calculo_HorasExtrasFijas_P As Double()
                                ' Fixed overtime hours go to concept "10C", but their exempt part
                                ' is added to "EX10", not to a key of its own.
                                Calculo_HorasExtrasFijas_P = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, conc.HorasExtra_fijas, 0, CuentaExentos, AcumEx, .Item("10C").Exento_UMA)
                                .Item("10C").Cap1 += conc.HorasExtra_fijas
                                .Item("10C").Total += Calculo_HorasExtrasFijas_P(0)
                                ' Unlike the other helpers, this one's Result(3) is not a running
                                ' figure, so AcumEx is advanced by Result(1), the exempt part of
                                ' this call.
                                AcumEx += Calculo_HorasExtrasFijas_P(1)
                                MontoExento = Calculo_HorasExtrasFijas_P(1)
                                ' Exempt amounts are assigned only while cap remains. Once the cap
                                ' is spent, the last branch just recomputes Gravado, which leaves
                                ' any fixed-hours amount fully taxable.
                                If (MontoExento >= ChecaMonto And ChecaMonto > 0) Then
                                    .Item("EX10").Total += ChecaMonto
                                    .Item("10C").Exento += ChecaMonto
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    ChecaMonto = 0
                                ElseIf (MontoExento > 0 And ChecaMonto > 0 And MontoExento < ChecaMonto) Then
                                    .Item("EX10").Total += Calculo_HorasExtrasFijas_P(1)
                                    .Item("10C").Exento += Calculo_HorasExtrasFijas_P(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    ChecaMonto -= Calculo_HorasExtrasFijas_P(1)
                                    ChecaMonto = IIf(ChecaMonto <= 0, 0, ChecaMonto)
                                ElseIf (.Item("10C").Total <> 0 And MontoExento >= 0) Then
                                    .Item("EX10").Total += 0
                                    .Item("10C").Exento += 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    ChecaMonto = 0
                                End If

                                ' Recorded only for processed weeks, so the next week's AcumEx
                                ' reset compares against the last non-truncated week.
                                SemanaLast = conc.Semana
                            End If
                        Next

                        ' The overall exempt total "EXEN" is increased by the three exempt
                        ' concepts after all weeks are done.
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
    ''' Returns a five-slot array. Slot 0 is pay at twice the hourly rate (SueldoDiario / 8). Slot 1
    ''' is the exempt part, which the caller adds to Exento, despite the slot comment. Slot 2 is the
    ''' remainder above the cap, and slot 3 is the week's running exempt amount including AcumEx.
    ''' Zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, AcumEx As Double, ExentoUMA As Boolean) As Double()
        'Formula actualizada para la 10 y EX10
        Dim Result(4) As Double 'Total, montogravado, montoexento, nExentos/Acumulados
        Try

            With mTRABAJADOR

                Dim ChecaMonto As Double
                Dim D_Base As Double
                If Horas > 0 Then
                    D_Base = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim D_Nexentos As Double
                    D_Nexentos = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                    ChecaMonto = D_Base * D_Nexentos

                    ' For example, SueldoDiario 400 and 9 hours give 50 × 2 × 9 = 900.
                    Result(0) = ((.SueldoDiario / 8) * 2) * Horas

                    ' A worker earning at most the minimum wage has the whole amount exempt and
                    ' nothing in slot 2. Otherwise half is exempt, up to the cap. With a cap of
                    ' 500, 900 gives 450 exempt and 450 in slot 2.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Result(1) = Result(0)
                        Result(3) = Result(0)
                    ElseIf Result(0) / 2 <= ChecaMonto Then
                        Result(1) = Result(0) / 2
                        Result(2) = Result(0) / 2
                        Result(3) = Result(0) / 2
                    Else
                        Result(1) = ChecaMonto
                        Result(2) = Result(0) - ChecaMonto
                        Result(3) = ChecaMonto
                    End If

                    ' The week's running total may not pass the cap. With AcumEx 200, 450 exempt
                    ' and cap 500, the exempt part shrinks to 300 and slot 3 becomes 500. Slot 2
                    ' keeps the value computed above.
                    If AcumEx + Result(3) > ChecaMonto Then
                        Result(1) = ChecaMonto - AcumEx
                        If Result(1) < 0 Then Result(1) = 0
                        Result(3) = ChecaMonto
                    Else
                        Result(3) = AcumEx + Result(3)
                    End If
                End If
                Return Result

            End With
        Catch ex As Exception
            ' After an exception the function ends without a Return, so the caller receives
            ' Nothing.
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns pay at three times the hourly rate (SueldoDiario / 8) in slot 0, with the same
    ''' amount in slot 2 and slot 1 left at zero. For example, SueldoDiario 400 and 2 hours give
    ''' 300. Zero or negative hours return zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        'Formula actualizada para la 11 
        Dim Result(3) As Double 'Total, montogravado, montoexento
        Try

            With mTRABAJADOR
                If Horas > 0 Then
                    Result(0) = ((.SueldoDiario / 8) * 3) * Horas
                    Result(2) = Result(0)
                    Result(2) = Result(0)
                End If
                Return Result
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Holiday pay is double the daily wage per day. Its cap scales with the number of holiday
    ''' days, and the same half-exempt and running-cap rules as the doubles helper apply.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, AcumEx As Double, ExentoUMA As Boolean) As Double()
        'Formula actualizada para la 17 
        Dim Result(4) As Double 'Total, montogravado, montoexento, nExentos, añoant

        Try

            With mTRABAJADOR
                If Dias > 0 Then
                    Dim D_Base As Double
                    D_Base = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The incoming nExentos is replaced by the day count rounded up for positive
                    ' fractions: 1.5 gives 2, and 2 stays 2.
                    nExentos = IIf(Dias - Convert.ToDouble(Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    ' For example, base 100 and 2 rounded days give a cap of 1000. With
                    ' SueldoDiario 400 and 1.5 days the pay is 1200, so 600 is exempt.
                    Dim ChecaMonto As Double = D_Base * 5 * nExentos
                    Result(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Result(1) = Result(0)
                        Result(3) = Result(0)
                    ElseIf Result(0) / 2 <= ChecaMonto Then
                        Result(1) = Result(0) / 2
                        Result(2) = Result(0) / 2
                        Result(3) = Result(0) / 2
                    Else
                        Result(1) = ChecaMonto
                        Result(2) = Result(0) - ChecaMonto
                        Result(3) = ChecaMonto
                    End If
                    ' AcumEx is checked against this helper's own cap, not the weekly cap the
                    ' caller holds.
                    If AcumEx + Result(3) > ChecaMonto Then
                        Result(1) = ChecaMonto - AcumEx
                        If Result(1) < 0 Then Result(1) = 0
                        Result(3) = ChecaMonto
                    Else
                        Result(3) = AcumEx + Result(3)
                    End If
                End If
                Return Result
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rest-day pay is double the daily wage per day. It uses the same exemption rules as the
    ''' holiday helper, except that the cap is base × 5 × nExentos.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, AcumEx As Double, ExentoUMA As Boolean) As Double()
        'Formula actualizada para la 18
        Dim Result(4) As Double 'Total, montogravado, montoexento, nExentos, añoant
        Try

            With mTRABAJADOR
                If Dias > 0 Then
                    ' nExentos comes from the caller's raw entry count. For example, 3 entries and
                    ' base 100 give a cap of 1500.
                    Dim ChecaMonto As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos
                    Result(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Result(1) = Result(0)
                        Result(3) = Result(0)
                    ElseIf Result(0) / 2 <= ChecaMonto Then
                        Result(1) = Result(0) / 2
                        Result(2) = Result(0) / 2
                        Result(3) = Result(0) / 2
                    Else
                        Result(1) = ChecaMonto
                        Result(2) = Result(0) - ChecaMonto
                        Result(3) = ChecaMonto
                    End If
                    If AcumEx + Result(3) > ChecaMonto Then
                        Result(1) = ChecaMonto - AcumEx
                        If Result(1) < 0 Then Result(1) = 0
                        Result(3) = ChecaMonto
                    Else
                        Result(3) = AcumEx + Result(3)
                    End If
                End If

                Return Result

            End With
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fixed overtime is paid at twice SueldoDiario / 7 per hour. Its cap is a flat base × 5, and
    ''' AcumEx is not applied, so slot 3 holds only this call's exempt part.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, AcumEx As Double, ExentoUMA As Boolean) As Double()
        'Formula actualizada para la 10C, 10g
        Dim Result(4) As Double 'Total, montogravado, montoexento, nExentos, añoant
        Try

            With mTRABAJADOR
                If Horas > 0 Then
                    Dim ChecaMonto As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5
                    ' For example, SueldoDiario 350 and 2 hours give 50 × 2 × 2 = 200. Above the
                    ' minimum wage, 100 of that is exempt if the cap allows.
                    Result(0) = (.SueldoDiario / 7 * 2) * Horas
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Result(1) = Result(0)
                        Result(3) = Result(0)
                    ElseIf Result(0) / 2 <= ChecaMonto Then
                        Result(1) = Result(0) / 2
                        Result(2) = Result(0) / 2
                        Result(3) = Result(0) / 2
                    Else
                        Result(1) = ChecaMonto
                        Result(2) = Result(0) - ChecaMonto
                        Result(3) = ChecaMonto
                    End If
                End If
                Return Result
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Double shifts pay twice the daily wage per shift and are always fully taxable. For example,
    ''' 3 shifts at SueldoDiario 400 give 2400.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Captured data prefers a count in Cap1 and then a fixed amount in Cap2. With
                ' neither, the total is zero.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then   'Por cantidad
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    ElseIf .Item("15").Cap2 <> 0 Then    'Por importe
                        .Item("15").Total = .Item("15").Cap2
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    ' Without capture, the total is still computed from whatever count Cap1 holds,
                    ' and Cap2 is ignored.
                    .Item("15").Total = (.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2))
                End If
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_ : " & ex.Message)
        End Try
    End Function

End Class
