' Payroll formulas for several income concepts, each reading and writing entries of mCONCEPTOS
' looked up by string code. Every formula uses the captured amount (Cap1) when the concept is
' flagged Capturado and otherwise computes or keeps a Total, then splits Total into Exento and
' Gravado. Several formulas also add onto the shared accumulators PGR1, PGR2 and EXEN without
' resetting them, so calling a formula twice counts its amount twice. p_10_HORAS_EXTRAS_ groups
' time records by week and passes each week's hours through private helpers that return Double
' arrays: index 0 is the amount, 1 the exempt part, 2 the taxable part and 3 the exempt total
' accumulated so far. p_08A_CompensacionCCT reads concept 31's Total, so that value has to be set
' before it runs. Exceptions are caught and shown in a message box and are not rethrown.
Option Explicit On
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_DRATAVO_518
    Implements I_FORMULARIO
    ''' <summary>
    ''' Fills concept 05 from pending days (DPEND) times SueldoDiario. A captured DPEND day count
    ''' takes precedence, then a captured 05 amount. Otherwise, only when Operacion is "N", the days
    ''' are computed from the last movement or the hire date. For example, a qualifying date 10 days
    ''' before mPERIODO.FechaInicial with SueldoDiario 300 gives DPEND 10 and a 05 Total of 3000.
    ''' </summary>
    Public Function p_05_DiasPendientes(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        mSALDOS As CLS_SALDOS_COLLECTION, _
                                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                        Operacion As String) As Object
        ' Any exception ends the method after a message box, and values written before the failure
        ' stay in the collection.
        Try
            With mCONCEPTOS
                ' Both totals are cleared first, so that when no branch below applies they end at
                ' zero instead of keeping an earlier run's values.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                ' A captured DPEND with Cap1 of zero leaves both totals at zero and does not fall
                ' through to the 05 or computed branches.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        ' The day count is copied into 05.Cap1, so concept 05 carries the quantity
                        ' as well as the amount.
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ' A captured 05 Cap1 is taken as the amount itself and is not multiplied by the
                ' daily wage.
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                ElseIf Operacion.Trim = "N" Then
                    ' This applies only when PercPeriodoAnt is zero and the last movement is "A"
                    ' or "R". Here UltimoMovimiento is compared untrimmed, while the next branch
                    ' trims it.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And _
                       (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then

                        ' The movement date must fall inside the previous period, inclusive at
                        ' both ends.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And _
                           mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateInterval.DayOfYear counts whole calendar days from the movement
                            ' date to the start of the current period.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            ' Negative counts, which occur when the movement date is later than
                            ' the current period's start, are clamped to zero.
                            If .Item("DPEND").Total < 0 Then
                                .Item("DPEND").Total = 0
                            End If
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And _
                           (mTRABAJADOR.UltimoMovimiento.Trim = "") Then
                        ' When no movement code is recorded, the hire date takes the movement
                        ' date's place, under the same previous-period window and the same day
                        ' arithmetic.
                        If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And _
                           mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                            If .Item("DPEND").Total < 0 Then
                                .Item("DPEND").Total = 0
                            End If
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If
                ' Concept 05 is fully taxable: Exento is forced to 0, so Gravado equals Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 06 uses the captured Cap1 when present. Otherwise it keeps whatever Total it already
    ''' holds, because nothing here resets it.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, _
                                           mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           mSALDOS As CLS_SALDOS_COLLECTION, _
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                ' The whole amount is treated as exempt and none of it as taxable.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 07 takes Cap1 when captured and otherwise keeps its existing Total. The result is
    ''' added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_07_CompensacionRET(mTRABAJADOR As CLS_TRABAJADORc, _
                                           mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           mSALDOS As CLS_SALDOS_COLLECTION, _
                                             mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                ' PGR1 is accumulated, not assigned, so it sums every concept added to it during
                ' the run.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern as p_07_CompensacionRET, applied to concept 08: a captured or
    ''' existing Total is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(mTRABAJADOR As CLS_TRABAJADORc, _
                                         mPERIODO As CLS_PERIODO, _
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         mSALDOS As CLS_SALDOS_COLLECTION, _
                                             mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
            System.Windows.Forms.MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 08A as 16 times a daily base, minus concept 31's Total. A captured Cap1
    ''' replaces the computation. For example, a base of 100 gives 1600, and with 31 at 1200 the
    ''' result is 400. Nothing clamps the result, so a 31 Total above 1600 makes 08A negative.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(mTRABAJADOR As CLS_TRABAJADORc, _
                                          mPERIODO As CLS_PERIODO, _
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          mSALDOS As CLS_SALDOS_COLLECTION, _
                                            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim cTrabajador As CLS_TRABAJADORc
            With mCONCEPTOS : cTrabajador = mTRABAJADOR
                ' The Total is reset first, so the uncaptured path leaves 08A at zero whenever
                ' concept 31 is zero.
                .Item("08A").Total = 0
                cTrabajador.LoadKardexBasico()
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    Dim Compensacion As Double
                    ' The base is gPARAMS02.UMA_Diario only when AplicaUma is exactly "SI"; any
                    ' other value selects gPARAMS02.SalarioMinimoDf. IIf evaluates both operands
                    ' before choosing.
                    Compensacion = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 16
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = Compensacion - .Item("31").Total
                    End If
                End If
                ' Unlike 07 and 08, this concept accumulates into PGR2.
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes double hours (10), triple hours (11), holidays (17), rest days (18) and fixed
    ''' overtime (10C) from weekly time records. Each week's exemptions draw down one shared money
    ''' cap, HorasMaximas. When mCONCEPTOSHrs is Nothing, nothing is changed.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, _
                                         mPERIODO As CLS_PERIODO, _
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object


        If Not mCONCEPTOSHrs Is Nothing Then
            Try


                Dim mTIEMPoEXTRA As CLS_TIEMPoEXTRA
                Dim Tiempo As CLS_TIEMPoEXTRA
                Dim mCOLLEC As CLS_TIEMPoEXTRA_COLLECTION
                Dim HorasExentas As Double
                Dim HorasMaximas As Double
                Dim hrExtras As Double
                Dim Mapeo As Double()
                Dim SemAnterior As Integer
                Dim AcumulaEx As Double
                Dim nHrsExentas As Double
                Dim SemAct As Integer

                With mPERIODO : With mCONCEPTOS
                        ' The 10, EX10 and 11 figures are reset. The 17, 18, 10C,
                        ' EX17 and EX18 figures add onto whatever they already held.
                        .Item("10").Total = 0
                        .Item("10").Cap1 = 0
                        .Item("10").Exento = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0
                        .Item("11").Cap1 = 0

                        AcumulaEx = 0
                        ' The first loop merges records into one accumulator per week, keyed by
                        ' the week number as text. This depends on a week's records being
                        ' adjacent: a week that reappears after a different week starts a new
                        ' accumulator under the same key.
                        mCOLLEC = New CLS_TIEMPoEXTRA_COLLECTION
                        For Each Tiempo In mCONCEPTOSHrs
                            If Tiempo.Semana <> SemAnterior Then
                                mTIEMPoEXTRA = New CLS_TIEMPoEXTRA
                                mTIEMPoEXTRA.ClaveConcepto = Tiempo.Semana.ToString
                            Else
                                ' A later record of the same week is summed into the accumulator
                                ' that was already added to mCOLLEC.
                                mTIEMPoEXTRA = mCOLLEC.Item(Tiempo.Semana.ToString)
                            End If
                            mTIEMPoEXTRA.DescansoActuales += Tiempo.DescansoActuales
                            mTIEMPoEXTRA.DescansoAnteriores += Tiempo.DescansoAnteriores
                            mTIEMPoEXTRA.DescansoTotal += Tiempo.DescansoTotal
                            mTIEMPoEXTRA.FestivoActual += Tiempo.FestivoActual
                            mTIEMPoEXTRA.FestivoAnteriores += Tiempo.FestivoAnteriores
                            mTIEMPoEXTRA.FestivoTotal += Tiempo.FestivoTotal
                            mTIEMPoEXTRA.HorasExtraActuales += Tiempo.HorasExtraActuales
                            mTIEMPoEXTRA.HorasExtraAnteriores += Tiempo.HorasExtraAnteriores
                            mTIEMPoEXTRA.HorasExtraTotales += Tiempo.HorasExtraTotales
                            mTIEMPoEXTRA.HorasExtra_fijas += Tiempo.HorasExtra_fijas
                            mTIEMPoEXTRA.IsSemanaTrunca = mTIEMPoEXTRA.IsSemanaTrunca Or Tiempo.IsSemanaTrunca
                            mTIEMPoEXTRA.ClavePeriodo = Tiempo.ClavePeriodo
                            mTIEMPoEXTRA.Semana = Tiempo.Semana
                            ' A week is added once, when its first record starts it; a week is
                            ' truncated if any of its records is.
                            If Tiempo.Semana <> SemAnterior Then mCOLLEC.Add(mTIEMPoEXTRA)
                            SemAnterior = Tiempo.Semana
                        Next
                        ' SemAnterior is reused by the second loop, so it is cleared here.
                        SemAnterior = 0
                        HorasExentas = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        For Each Tiempo In mCOLLEC
                            ' HorasMaximas is a money cap, not an hour count. It is 10 times the
                            ' daily base when the period category starts with "Q", and 5 times
                            ' otherwise. With a base of 100, a non-Q period allows 500 exempt per
                            ' week.
                            nHrsExentas = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            HorasMaximas = HorasExentas * nHrsExentas
                            ' The running exempt total (AcumulaEx) restarts whenever the week
                            ' changes. Because every mCOLLEC entry is a separate week, this
                            ' normally happens on each pass.
                            If Tiempo.Semana <> SemAnterior Then
                                AcumulaEx = 0
                            End If
                            ' SemAct is passed as nExentos. Only SUB_DESCANSO_ uses that argument,
                            ' as a multiplier on its cap.
                            SemAct = 1
                            Dim HEFijos As Double
                            ' The first 36 current overtime hours are paid double and the rest
                            ' triple. For example, 40 hours gives 36 double hours and 4 triple
                            ' hours.
                            HEFijos = 36
                            Tiempo.HorasExtraDobles += IIf(Tiempo.HorasExtraActuales >= HEFijos, HEFijos, Tiempo.HorasExtraActuales)
                            Tiempo.HorasExtraTriples += IIf(Tiempo.HorasExtraActuales >= HEFijos, Tiempo.HorasExtraActuales - HEFijos, 0)


                            ' Truncated weeks are skipped entirely, including the update of
                            ' SemAnterior at the end of the block.
                            If Tiempo.IsSemanaTrunca = False Then
                                Mapeo = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Tiempo.HorasExtraDobles, 0, SemAct, AcumulaEx, .Item("10").Exento_UMA)
                                .Item("10").Cap1 += Tiempo.HorasExtraDobles
                                .Item("10").Total += Mapeo(0)
                                AcumulaEx += Mapeo(3)
                                hrExtras = Mapeo(1)
                                ' When the exempt part reaches the remaining cap, exactly the cap
                                ' is recorded as exempt and the cap is used up. In this branch
                                ' nothing is added to PGR1.
                                If hrExtras >= HorasMaximas Then
                                    .Item("EX10").Total += HorasMaximas
                                    .Item("10").Exento += HorasMaximas
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    HorasMaximas = 0
                                Else
                                    ' Below the cap, the helper's exempt part is recorded in full,
                                    ' its taxable part goes to PGR1, and the cap shrinks by the
                                    ' exempt amount, never below zero.
                                    .Item("EX10").Total += Mapeo(1)
                                    .Item("PGR1").Total += Mapeo(2)
                                    .Item("10").Exento += Mapeo(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    HorasMaximas -= Mapeo(1)
                                    HorasMaximas = IIf(HorasMaximas <= 0, 0, HorasMaximas)
                                End If
                                ' Triple hours carry no exemption: Mapeo(2) equals the full
                                ' amount, and all of it goes to PGR1.
                                Mapeo = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Tiempo.HorasExtraTriples)
                                .Item("11").Cap1 += Tiempo.HorasExtraTriples
                                .Item("11").Total += Mapeo(0)
                                .Item("PGR1").Total += Mapeo(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                                Mapeo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Tiempo.FestivoActual, 0, SemAct, AcumulaEx, .Item("17").Exento_UMA) 'FESTIVOS
                                .Item("17").Cap1 += Tiempo.FestivoActual
                                .Item("17").Total += Mapeo(0)
                                AcumulaEx += Mapeo(3)
                                hrExtras = Mapeo(1)
                                ' This branch is taken when the holiday exemption reaches the cap,
                                ' or when cap remains and holiday hours were paid. With cap left,
                                ' the whole exempt part is recorded even if it exceeds the cap,
                                ' and the cap is then zeroed.
                                If hrExtras >= HorasMaximas Or _
                                    (HorasMaximas > 0 And .Item("17").Total <> 0 And Tiempo.FestivoActual > 0) Then
                                    If HorasMaximas > 0 Then
                                        .Item("EX17").Total += Mapeo(1)
                                        .Item("17").Exento += Mapeo(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        HorasMaximas = 0
                                    ' With no cap left, no exemption is added; only Gravado is
                                    ' refreshed and the cap stays at zero.
                                    ElseIf .Item("17").Total <> 0 And hrExtras > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        HorasMaximas = 0
                                    End If
                                Else
                                    ' Here the holiday exempt part is below the remaining cap, so
                                    ' it is recorded and subtracted from the cap.
                                    If hrExtras <> 0 Then
                                        .Item("EX17").Total += hrExtras
                                        .Item("17").Exento += hrExtras
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        HorasMaximas -= hrExtras
                                        HorasMaximas = IIf(HorasMaximas <= 0, 0, HorasMaximas)
                                    ElseIf .Item("17").Total <> 0 And hrExtras > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        HorasMaximas = 0
                                    End If
                                End If
                                ' The rest-day exemption draws on whatever cap is left after
                                ' doubles and holidays, and its taxable part goes to PGR1.
                                Mapeo = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Tiempo.DescansoActuales, 0, SemAct, AcumulaEx, .Item("18").Exento_UMA) 'DESCANSO
                                .Item("18").Cap1 += Tiempo.DescansoActuales
                                .Item("18").Total += Mapeo(0)
                                AcumulaEx += Mapeo(3)
                                hrExtras = Mapeo(1)
                                If hrExtras >= HorasMaximas Then
                                    .Item("EX18").Total += HorasMaximas
                                    .Item("18").Exento += HorasMaximas
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    HorasMaximas = 0
                                Else
                                    .Item("EX18").Total += Mapeo(1)
                                    .Item("PGR1").Total += Mapeo(2)
                                    .Item("18").Exento += Mapeo(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    HorasMaximas -= Mapeo(1)
                                    HorasMaximas = IIf(HorasMaximas <= 0, 0, HorasMaximas)
                                End If
                                ' Fixed overtime uses its own helper, and its exempt part is
                                ' reported under EX10 rather than under a separate bucket.
                                ' AcumulaEx grows by Mapeo(1), because this helper's index 3 is
                                ' not a running total.
                                Mapeo = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, Tiempo.HorasExtra_fijas, 0, SemAct, AcumulaEx, .Item("10C").Exento_UMA) 'HORAS EXTRAS FIJAS - 10c
                                .Item("10C").Cap1 += Tiempo.HorasExtra_fijas
                                .Item("10C").Total += Mapeo(0)
                                AcumulaEx += Mapeo(1)
                                hrExtras = Mapeo(1)
                                ' There are three cases: the exemption reaches the remaining cap,
                                ' so the cap is used up; the exemption fits under the cap, so it
                                ' is recorded and subtracted; or no cap remains, so nothing is
                                ' exempt and only Gravado is refreshed.
                                If hrExtras >= HorasMaximas And HorasMaximas > 0 Then
                                    .Item("EX10").Total += HorasMaximas
                                    .Item("10C").Exento += HorasMaximas
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    HorasMaximas = 0
                                ElseIf hrExtras > 0 And HorasMaximas > 0 And hrExtras < HorasMaximas Then
                                    .Item("EX10").Total += Mapeo(1)
                                    .Item("10C").Exento += Mapeo(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    HorasMaximas -= Mapeo(1)
                                    HorasMaximas = IIf(HorasMaximas <= 0, 0, HorasMaximas)
                                ElseIf .Item("10C").Total <> 0 And hrExtras >= 0 Then
                                    .Item("EX10").Total += 0
                                    .Item("10C").Exento += 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    HorasMaximas = 0
                                End If
                                ' The week marker advances only after a non-truncated week has
                                ' been fully processed.
                                SemAnterior = Tiempo.Semana
                            End If

                        Next
                        ' EXEN adds the full EX totals. EX17 and EX18 were not reset above, so any
                        ' amounts they held before this call are added again.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total
                    End With
                End With
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If

    End Function
    ''' <summary>
    ''' Prices triple hours at three times the hourly wage, where the hourly wage is SueldoDiario
    ''' divided by 8. Indexes 1 and 3 stay zero, and index 2 repeats the full amount as taxable. For
    ''' example, SueldoDiario 400 and 4 hours give 600. Zero or negative hours return an all-zero
    ''' array.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR As CLS_TRABAJADORc, Horas As Double) As Double()
        Try
            Dim cTrabajador As CLS_TRABAJADORc
            Dim Resp As Double() = New Double(3) {}
            With mTRABAJADOR : cTrabajador = mTRABAJADOR
                If Horas > 0 Then
                    Resp(0) = ((cTrabajador.SueldoDiario / 8) * 3) * Horas
                    Resp(2) = Resp(0)
                    Resp(2) = Resp(0)
                End If
                Return Resp
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices double hours at twice SueldoDiario divided by 8. Half of the amount is exempt, up to
    ''' a cap of 5 or 10 daily bases depending on the period category. The exemption is then limited
    ''' so that the running total AcumEx never passes that cap. Zero or negative hours return an
    ''' all-zero array.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc, _
                                              mPERIODO As CLS_PERIODO, _
                                              Horas As Double, _
                                              MontoAnterior As Double, _
                                              nExentos As Integer, _
                                              AcumEx As Double, _
                                              ExentoUMA As Boolean) As Double()
        Try
            Dim cTrabajador As CLS_TRABAJADORc
            Dim cPeriodo As CLS_PERIODO
            Dim ExentoDoble As Double
            Dim Exento As Double
            Dim Resp As Double() = New Double(4) {}
            With mTRABAJADOR : cTrabajador = mTRABAJADOR
                With mPERIODO : cPeriodo = mPERIODO
                    If Horas > 0 Then
                        ExentoDoble = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim numExento As Integer = IIf(Mid(cPeriodo.Categoria, 1, 1) = "Q", 10, 5)
                        Exento = ExentoDoble * numExento
                        Resp(0) = ((cTrabajador.SueldoDiario / 8) * 2) * Horas
                        ' At or below gPARAMS02.SalarioMinimoDf, the whole amount is exempt and
                        ' index 2 stays zero, whichever base ExentoUMA selects for the cap.
                        If cTrabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            Resp(1) = Resp(0)
                            Resp(3) = Resp(0)
                        Else
                            If (Resp(0) / 2) <= Exento Then
                                Resp(1) = Resp(0) / 2
                                Resp(2) = Resp(0) / 2
                                Resp(3) = Resp(0) / 2
                            Else
                                Resp(1) = Exento
                                Resp(2) = Resp(0) - Exento
                                Resp(3) = Exento
                            End If
                        End If
                        ' This cap is applied after the split and changes only indexes 1 and 3.
                        ' For example, SueldoDiario 400 and 8 hours give 800, so 400 exempt and
                        ' 400 taxable against a cap of 500. With AcumEx at 200, index 1 drops to
                        ' 300 and index 3 becomes 500, while index 2 stays 400.
                        If AcumEx + Resp(3) > Exento Then
                            Resp(1) = Exento - AcumEx
                            If Resp(1) < 0 Then
                                Resp(1) = 0
                            End If
                            Resp(3) = Exento
                        Else
                            Resp(3) = AcumEx + Resp(3)
                        End If
                    End If
                    Return Resp
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices fixed overtime hours at twice SueldoDiario divided by 7. Half of the amount is
    ''' exempt, up to 5 daily bases regardless of the period category. For example, SueldoDiario 350
    ''' and 3 hours give 300, of which 150 is exempt. Index 3 holds only this call's exempt part,
    ''' since AcumEx is not consulted.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR As CLS_TRABAJADORc, _
                                               mPERIODO As CLS_PERIODO, _
                                               Horas As Double, _
                                               MontoAnterior As Double, _
                                               nExentos As Integer, _
                                               AcumEx As Double, _
                                               ExentoUMA As Boolean) As Double()
        Try
            Dim cTrabajador As CLS_TRABAJADORc
            Dim Exento As Double
            Dim Resp As Double() = New Double(4) {}
            With mTRABAJADOR : cTrabajador = mTRABAJADOR
                If Horas > 0 Then
                    Exento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5
                    Resp(0) = ((cTrabajador.SueldoDiario / 7) * 2) * Horas
                    If cTrabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Resp(1) = Resp(0)
                        Resp(3) = Resp(0)
                    Else
                        If (Resp(0) / 2) <= Exento Then
                            Resp(1) = Resp(0) / 2
                            Resp(2) = Resp(0) / 2
                            Resp(3) = Resp(0) / 2
                        Else
                            Resp(1) = Exento
                            Resp(2) = Resp(0) - Exento
                            Resp(3) = Exento
                        End If
                    End If
                End If
                Return Resp
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices rest days at twice SueldoDiario per day, with half exempt up to 5 daily bases times
    ''' nExentos. The exemption is then limited against AcumEx in the same way as for double hours.
    ''' For example, SueldoDiario 400 and one day give 800; with a base of 100 and nExentos 1, 400
    ''' is exempt.
    ''' </summary>
    Private Function SUB_DESCANSO_(mTRABAJADOR As CLS_TRABAJADORc, _
                                   mPERIODO As CLS_PERIODO, _
                                   Dias As Double, _
                                   MontoAnterior As Double, _
                                   nExentos As Double, _
                                   AcumEx As Double, _
                                   ExentoUMA As Boolean) As Double()
        Try
            Dim cTrabajador As CLS_TRABAJADORc
            Dim Exento As Double
            Dim Resp As Double() = New Double(4) {}
            With mTRABAJADOR : cTrabajador = mTRABAJADOR
                If Dias > 0 Then
                    ' nExentos scales the cap directly, so passing 0 makes the cap 0. Above the
                    ' minimum wage, that leaves the whole amount taxable.
                    Exento = (IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5) * nExentos
                    Resp(0) = (cTrabajador.SueldoDiario * 2) * Dias
                    If cTrabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Resp(1) = Resp(0)
                        Resp(3) = Resp(0)
                    Else
                        If (Resp(0) / 2) <= Exento Then
                            Resp(1) = Resp(0) / 2
                            Resp(2) = Resp(0) / 2
                            Resp(3) = Resp(0) / 2
                        Else
                            Resp(1) = Exento
                            Resp(2) = Resp(0) - Exento
                            Resp(3) = Exento
                        End If
                    End If
                    ' When the accumulated exemption would pass the cap, index 1 is cut to the
                    ' remaining room, never below zero, and index 3 is pinned at the cap.
                    If AcumEx + Resp(3) > Exento Then
                        Resp(1) = Exento - AcumEx
                        If Resp(1) < 0 Then
                            Resp(1) = 0
                        End If
                        Resp(3) = Exento
                    Else
                        Resp(3) = AcumEx + Resp(3)
                    End If
                End If
                Return Resp
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
End Class
