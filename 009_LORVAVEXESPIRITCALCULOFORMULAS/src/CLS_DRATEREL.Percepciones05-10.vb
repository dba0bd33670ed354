' Computes several payroll perception concepts for one worker by writing into the shared concept
' collection: pending days, a reimbursement, three compensations and an overtime block split into
' exempt and taxed parts. Each public function reads and overwrites entries keyed by concept code,
' so later concepts see what earlier ones stored (08A reads concept 31's total), and the PGR1,
' PGR2 and EXEN accumulators are only ever added to here. A captured entry (Capturado with Cap1)
' takes priority over the computed amount wherever the code checks for one. The overtime function
' first merges hour rows per week. It then spends a per-week exempt pool across double, holiday,
' rest-day and fixed hours through helpers that return amount arrays. Errors are shown in a
' message box rather than raised, and the public functions return nothing; their results live in
' the collection.
Imports System.Windows.Forms
Partial Public Class CLS_DRATEREL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Pays pending days at the daily wage into concept 05 and keeps the day count in DPEND and in
    ''' 05's Cap1. The order of priority is captured DPEND days, then a captured 05 amount, then a
    ''' computed count that applies only when Operacion is "N". The result is always fully taxed.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            With mCONCEPTOS
                ' Both totals start at zero, so 05 ends at zero when no branch applies instead of
                ' keeping an earlier value.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0


                ' A captured DPEND with a Cap1 of zero still takes this branch and leaves both
                ' totals at zero; it does not fall through to a captured 05 or to the computed
                ' case.
                If .Item("DPEND").Capturado = True Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ' In this branch Cap1 holds an amount, not days, so it is copied without applying
                ' the daily wage, and 05's Cap1 keeps its captured value.
                ElseIf .Item("05").Capturado = True Then
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                Else

                    If Operacion.Trim = "N" Then
                        ' Only a worker with no perceptions in the previous period and a last
                        ' movement of A or R qualifies, and the movement date must also fall
                        ' within the previous period's dates.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' DateDiff by DayOfYear counts calendar days from the movement to
                                ' the start of this period. For example, a movement 6 days before
                                ' the start gives 6 days, and at a daily wage of 300 concept 05
                                ' becomes 1800.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                ' The clamp keeps a movement dated after this period's start from
                                ' producing negative days.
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
                End If

                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            ' The error is reported and swallowed, so the caller continues with whatever entries
            ' were already changed.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 06 is booked fully exempt. Without a capture its total is not reset, so it keeps
    ''' whatever value it already had in the collection.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Capturado Then .Item("06").Total = .Item("06").Cap1
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Concept 07 uses a captured Cap1 when present and its existing total otherwise, adds that
    ''' amount to the PGR1 accumulator and is booked fully taxed.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then .Item("07").Total = .Item("07").Cap1
                ' PGR1 is only added to here, so a second call in the same run counts the amount
                ' twice.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works the same way as p_07_CompensacionRET, but for concept 08, which also feeds PGR1.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' When concept 31 falls below a floor of 16 daily base amounts, the shortfall is booked as
    ''' concept 08A, fully taxed, and added to PGR2.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("08A").Total = 0
                ' This runs on every call, including captured ones, before the amount is decided.
                mTRABAJADOR.LoadKardexBasico()
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    Dim SalMinDia As Double
                    ' IIf returns Object, hence CDbl. The base is the daily UMA when AplicaUma is
                    ' exactly "SI" and the minimum wage parameter otherwise.
                    SalMinDia = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16

                    ' Concept 31 must be computed before this runs. Example: a base of 200 gives a
                    ' floor of 3200, so a 31 total of 2500 yields 700. A 31 total of zero, or of
                    ' 3200 or more, leaves 08A at zero.
                    If .Item("31").Total <> 0 And .Item("31").Total < SalMinDia Then
                        .Item("08A").Total = SalMinDia - .Item("31").Total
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
    ''' Splits each week's overtime into double and triple hours. It then computes the amounts and
    ''' exempt parts for doubles (10), triples (11), holiday (17), rest days (18) and fixed hours
    ''' (10C), and adds the exempt subtotals to EXEN.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' A missing hour collection leaves every concept untouched, because the exit comes before
        ' any reset.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try
            With mPERIODO
                '====================================================
                Dim Periodos As CLS_COLLECTION_CONCEPTOS

                Periodos = mCONCEPTOS
                ' Only these three totals are zeroed. The Cap1 fields and the 17, 18, 10C, EX17
                ' and EX18 amounts are added to below, so they start from whatever they held on
                ' entry.
                Periodos("10").Total = 0
                Periodos("EX10").Total = 0
                Periodos("11").Total = 0

                Dim Horas_XTRA As CLS_TIEMPoEXTRA
                Dim rsHorasExt As CLS_TIEMPoEXTRA
                Dim ccHorasExtras As CLS_TIEMPoEXTRA_COLLECTION

                Dim HorasExtraSub() As Double
                Dim IndexHorasExtraSub As Double

                Dim TriplesSub() As Double
                Dim LimiteAnterior As Double
                Dim IndexSemana As Integer
                Dim SemanaAnterior As Integer
                Dim LimiteDoble As Double
                Dim ImporteXHora As Double
                Dim DoblesRest As Double
                Dim Sem1 As Integer
                Dim indexHrs As Integer

                LimiteAnterior = 0
                ccHorasExtras = New CLS_TIEMPoEXTRA_COLLECTION
                IndexSemana = 0
                ' Folds the rows into one record per week, keyed by the week number as text; a
                ' week is truncated if any of its rows is. Only consecutive rows with the same
                ' week are merged, so rows must arrive ordered by week.
                For Each Horas_XTRA In mCONCEPTOSHrs
                    ' Counts input rows, not weeks. The final count is later passed to the helpers
                    ' as their index argument.
                    IndexSemana = IndexSemana + 1
                    ' SemanaAnterior starts at 0, so the first row opens a new record unless its
                    ' week is 0.
                    If Horas_XTRA.Semana <> SemanaAnterior Then
                        rsHorasExt = New CLS_TIEMPoEXTRA
                        rsHorasExt.ClaveConcepto = Horas_XTRA.Semana.ToString
                    Else
                        ' A continuing week reuses the record already added, found by its week
                        ' text.
                        rsHorasExt = ccHorasExtras(Horas_XTRA.Semana.ToString)
                    End If
                    rsHorasExt.DescansoActuales += Horas_XTRA.DescansoActuales
                    rsHorasExt.DescansoAnteriores += Horas_XTRA.DescansoAnteriores
                    rsHorasExt.DescansoTotal += Horas_XTRA.DescansoTotal
                    rsHorasExt.FestivoActual += Horas_XTRA.FestivoActual
                    rsHorasExt.FestivoAnteriores += Horas_XTRA.FestivoAnteriores
                    rsHorasExt.FestivoTotal += Horas_XTRA.FestivoTotal
                    rsHorasExt.HorasExtraActuales += Horas_XTRA.HorasExtraActuales
                    rsHorasExt.HorasExtraAnteriores += Horas_XTRA.HorasExtraAnteriores
                    rsHorasExt.HorasExtraTotales += Horas_XTRA.HorasExtraTotales

                    rsHorasExt.HorasExtra_fijas += Horas_XTRA.HorasExtra_fijas
                    rsHorasExt.IsSemanaTrunca = rsHorasExt.IsSemanaTrunca Or Horas_XTRA.IsSemanaTrunca

                    rsHorasExt.ClavePeriodo = Horas_XTRA.ClavePeriodo
                    rsHorasExt.Semana = Horas_XTRA.Semana
                    ' The record is added only when it is created, so each merged week is stored
                    ' once.
                    If Horas_XTRA.Semana <> SemanaAnterior Then ccHorasExtras.Add(rsHorasExt)

                    SemanaAnterior = Horas_XTRA.Semana
                Next
                ' The reset lets the second loop detect when the week changes.
                SemanaAnterior = 0
                ' The daily base for the pool follows concept 10's Exento_UMA flag for the whole
                ' run, even though the holiday, rest-day and fixed-hour helpers receive their own
                ' flags.
                LimiteDoble = IIf(Periodos("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                For Each Horas_XTRA In ccHorasExtras

                    If Trim(Mid(mPERIODO.Categoria, 1, 1)) = "Q" Then
                        Sem1 = 10
                    Else
                        Sem1 = 5
                    End If

                    ' The exempt pool is set afresh for each merged week at 5 daily bases, or 10
                    ' when the period category starts with Q. With a base of 100, a weekly period
                    ' gets a pool of 500, which doubles, holiday, rest days and fixed hours spend
                    ' in that order.
                    ImporteXHora = LimiteDoble * Sem1

                    ' The week differs from the previous one unless the same week number
                    ' reappeared after another week in the input, so the running limit normally
                    ' restarts at zero for each record.
                    If Horas_XTRA.Semana <> SemanaAnterior Then
                        LimiteAnterior = 0
                    End If

                    ' Every helper call receives the total row count from the first loop as this
                    ' index.
                    IndexHorasExtraSub = IndexSemana

                    ' The double-hour threshold is 9 per record, or 18 when the category starts
                    ' with Q.
                    If Trim(Mid(mPERIODO.Categoria, 1, 1)) = "Q" Then
                        indexHrs = 18
                    Else : indexHrs = 9
                    End If

                    ' Hours up to the threshold are doubles and the excess is triples. With a
                    ' threshold of 9, 12 actual hours give 9 doubles and 3 triples, and exactly 9
                    ' give 9 and 0. The split is stored even for truncated weeks, which are then
                    ' skipped.
                    Horas_XTRA.HorasExtraDobles += IIf(Horas_XTRA.HorasExtraActuales >= indexHrs, indexHrs, Horas_XTRA.HorasExtraActuales)
                    Horas_XTRA.HorasExtraTriples += IIf(Horas_XTRA.HorasExtraActuales >= indexHrs, Horas_XTRA.HorasExtraActuales - indexHrs, 0)
                    ' Each grouped week's own truncated-week value decides whether that
                    ' week is calculated.
                    If Not Horas_XTRA.IsSemanaTrunca Then
                        '-------------------------------------------------------------------------------
                        ' DOBLES
                        '-------------------------------------------------------------------------------

                        HorasExtraSub = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas_XTRA.HorasExtraDobles, 0, CInt(IndexHorasExtraSub), LimiteAnterior, Periodos("10").Exento_UMA)
                        ' The helper returns the amount, exempt part, taxed part and accumulated
                        ' limit in slots 0 to 3. Example: a daily wage of 400, 9 doubles, a pool
                        ' of 500 and a minimum wage below 400 give an amount of 900, with half of
                        ' it, 450, exempt and 450 taxed.
                        Periodos("10").Cap1 += Horas_XTRA.HorasExtraDobles
                        Periodos("10").Total += HorasExtraSub(0)

                        ' LimiteAnterior grows by the helper's accumulated value and is then
                        ' passed on to the holiday, rest-day and fixed-hour helpers.
                        LimiteAnterior += HorasExtraSub(3)

                        DoblesRest = HorasExtraSub(1)
                        ' When the exempt part covers the whole remaining pool, only the pool is
                        ' booked as exempt and the pool is used up. This branch adds nothing to
                        ' PGR1.
                        If DoblesRest >= ImporteXHora Then

                            Periodos("EX10").Total += ImporteXHora
                            Periodos("10").Exento += ImporteXHora
                            Periodos("10").Gravado = Periodos("10").Total - Periodos("10").Exento

                            ImporteXHora = 0
                        Else
                            ' Otherwise the full exempt part is booked and the taxed part goes to
                            ' PGR1. In the example, 450 is exempt, PGR1 grows by 450 and the pool
                            ' drops from 500 to 50.
                            Periodos("EX10").Total += HorasExtraSub(1)
                            Periodos("PGR1").Total += HorasExtraSub(2)
                            Periodos("10").Exento += HorasExtraSub(1)
                            Periodos("10").Gravado = Periodos("10").Total - Periodos("10").Exento

                            ImporteXHora -= HorasExtraSub(1)
                            ImporteXHora = IIf(ImporteXHora <= 0, 0, ImporteXHora)
                        End If
                        '-------------------------------------------------------------------------------
                        ' TRIPLES
                        '-------------------------------------------------------------------------------
                        TriplesSub = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas_XTRA.HorasExtraTriples)
                        ' Triples are never exempt. At a daily wage of 400, 3 triple hours give
                        ' 400 / 8 × 3 × 3 = 450, and all of it is added to PGR1.
                        Periodos("11").Cap1 += Horas_XTRA.HorasExtraTriples
                        Periodos("11").Total += TriplesSub(0)
                        Periodos("PGR1").Total += TriplesSub(2)
                        ' Exento is assigned rather than added to, so concept 11 stays fully taxed
                        ' across all weeks.
                        Periodos("11").Exento = 0
                        Periodos("11").Gravado = Periodos("11").Total - Periodos("11").Exento
                        '-------------------------------------------------------------------------------
                        ' FESTIVO
                        '-------------------------------------------------------------------------------
                        Dim FestivosSub() As Double
                        ' Holiday hours use slots 0, 1 and 3 of the helper result in the same way
                        ' as doubles, with concept 17's own Exento_UMA flag.
                        FestivosSub = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Horas_XTRA.FestivoActual, 0, IndexHorasExtraSub, LimiteAnterior, Periodos("17").Exento_UMA)
                        Periodos("17").Cap1 += Horas_XTRA.FestivoActual
                        Periodos("17").Total += FestivosSub(0)
                        LimiteAnterior += FestivosSub(3)

                        DoblesRest = FestivosSub(1)
                        ' And binds tighter than Or, so this holds when the exempt part covers the
                        ' pool, or when some pool is left, concept 17 has a total (including
                        ' earlier weeks) and this week has holiday hours. Example: with 50 left in
                        ' the pool and a holiday exempt part of 120, 50 is booked as exempt.
                        If DoblesRest >= ImporteXHora Or ImporteXHora > 0 And Periodos("17").Total <> 0 And Horas_XTRA.FestivoActual > 0 Then
                            ' When any pool is left, the holiday exempt amount is taken up to
                            ' what is left of the pool, and the pool is then closed for the
                            ' rest of this week.
                            If ImporteXHora > 0 Then

                                Periodos("EX17").Total += Math.Min(FestivosSub(1), ImporteXHora)
                                Periodos("17").Exento += Math.Min(FestivosSub(1), ImporteXHora)
                                Periodos("17").Gravado = Periodos("17").Total - Periodos("17").Exento
                                ImporteXHora = 0
                            ElseIf Periodos("17").Total <> 0 And DoblesRest > 0 Then

                                Periodos("EX17").Total += 0
                                Periodos("17").Exento += 0
                                Periodos("17").Gravado = Periodos("17").Total - Periodos("17").Exento
                                ImporteXHora = 0
                            End If
                        ElseIf DoblesRest <> 0 Then
                            Periodos("EX17").Total += DoblesRest
                            Periodos("17").Exento += DoblesRest
                            Periodos("17").Gravado = Periodos("17").Total - Periodos("17").Exento
                            ImporteXHora -= DoblesRest
                            ImporteXHora = IIf(ImporteXHora <= 0, 0, ImporteXHora)
                        ElseIf Periodos("17").Total <> 0 And DoblesRest > 0 Then

                            Periodos("EX17").Total += 0
                            Periodos("17").Exento += 0
                            Periodos("17").Gravado = Periodos("17").Total - Periodos("17").Exento
                            ImporteXHora = 0
                        End If
                        '-------------------------------------------------------------------------------
                        ' DESCANZOS
                        '-------------------------------------------------------------------------------
                        Dim DescansosSub() As Double
                        DescansosSub = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Horas_XTRA.DescansoActuales, 0, IndexHorasExtraSub, LimiteAnterior, Periodos("18").Exento_UMA)
                        Periodos("18").Cap1 += Horas_XTRA.DescansoActuales
                        Periodos("18").Total += DescansosSub(0)
                        LimiteAnterior += DescansosSub(3)
                        ''-------------------------------------------------------------------------------
                        DoblesRest = DescansosSub(3)
                        ' The branch is chosen from slot 3 of the rest-day result. When that value
                        ' covers the pool, the remaining pool is booked; a smaller positive value
                        ' books slot 1 and reduces the pool by it.
                        If DoblesRest >= ImporteXHora And ImporteXHora > 0 Then

                            Periodos("EX18").Total += ImporteXHora
                            Periodos("18").Exento += ImporteXHora
                            Periodos("18").Gravado = Periodos("18").Total - Periodos("18").Exento
                            ImporteXHora = 0
                        ElseIf DoblesRest > 0 And ImporteXHora > 0 And DoblesRest < ImporteXHora Then

                            Periodos("EX18").Total += DescansosSub(1)
                            Periodos("18").Exento += DescansosSub(1)
                            Periodos("18").Gravado = Periodos("18").Total - Periodos("18").Exento

                            ImporteXHora -= DescansosSub(1)
                            ImporteXHora = IIf(ImporteXHora <= 0, 0, ImporteXHora)
                        ElseIf Periodos("18").Total <> 0 And DoblesRest >= 0 Then
                            ' With a rest-day total and either no pool left or a slot 3 value of
                            ' zero, nothing is added and the pool is closed for the rest of the
                            ' week.
                            Periodos("EX18").Total += 0
                            Periodos("18").Exento += 0
                            Periodos("18").Gravado = Periodos("18").Total - Periodos("18").Exento
                            ImporteXHora = 0
                        End If
                        ''-------------------------------------------------------------------------------
                        '-------------------------------------------------------------------------------
                        ' DOBLES FIJAS
                        '-------------------------------------------------------------------------------
                        Dim HorasExtraFija() As Double
                        HorasExtraFija = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, Horas_XTRA.HorasExtra_fijas, 0, CInt(IndexHorasExtraSub), LimiteAnterior, Periodos("10C").Exento_UMA)
                        ' Unlike doubles, fixed hours use slot 1, the exempt part, both to advance
                        ' LimiteAnterior and to choose the branch. Their exempt amount is booked
                        ' into EX10 together with the doubles.
                        Periodos("10C").Cap1 += Horas_XTRA.HorasExtra_fijas
                        Periodos("10C").Total += HorasExtraFija(0)
                        LimiteAnterior += HorasExtraFija(1)
                        DoblesRest = HorasExtraFija(1)
                        If DoblesRest >= ImporteXHora And ImporteXHora > 0 Then

                            Periodos("EX10").Total += ImporteXHora
                            Periodos("10C").Exento += ImporteXHora
                            Periodos("10C").Gravado = Periodos("10C").Total - Periodos("10C").Exento
                            ImporteXHora = 0
                        ElseIf DoblesRest > 0 And ImporteXHora > 0 And DoblesRest < ImporteXHora Then

                            Periodos("EX10").Total += HorasExtraFija(1)
                            Periodos("10C").Exento += HorasExtraFija(1)
                            Periodos("10C").Gravado = Periodos("10C").Total - Periodos("10C").Exento


                            ImporteXHora -= HorasExtraFija(1)
                            ImporteXHora = IIf(ImporteXHora <= 0, 0, ImporteXHora)
                        ElseIf Periodos("10C").Total <> 0 And DoblesRest >= 0 Then
                            Periodos("EX10").Total += 0
                            Periodos("10C").Exento += 0
                            Periodos("10C").Gravado = Periodos("10C").Total - Periodos("10C").Exento
                            ImporteXHora = 0
                        End If
                        '-------------------------------------------------------------------------------
                        SemanaAnterior = Horas_XTRA.Semana
                    End If
                Next


                ' EXEN grows on every call. EX17 and EX18 also include any amounts they held on
                ' entry.
                Periodos("EXEN").Total += Periodos("EX10").Total
                Periodos("EXEN").Total += Periodos("EX17").Total
                Periodos("EXEN").Total += Periodos("EX18").Total
                '====================================================
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices triple hours at three times the hourly wage (daily wage / 8). In the four-slot
    ''' result, slots 1 and 3 stay at zero, and zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim ImporteHoras(3) As Double
        Dim Trab As CLS_TRABAJADORc
        Try
            Const IMPORTE As Integer = 0
            Const EXENTO As Integer = 1
            Const GRAVADO As Integer = 2
            Const MONTO_MAXIMO As Integer = 3

            Trab = mTRABAJADOR
            If Horas > 0 Then
                ImporteHoras(IMPORTE) = (Trab.SueldoDiario / 8) * 3 * Horas
                ImporteHoras(GRAVADO) = ImporteHoras(IMPORTE)
                ImporteHoras(GRAVADO) = ImporteHoras(IMPORTE)
            End If
            Return ImporteHoras
        Catch ex As Exception
            ' On an error the function ends without a Return, so it yields Nothing and the
            ' caller's indexing fails into the caller's own handler.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices double hours at twice the hourly wage and splits the amount against a pool of 5 daily
    ''' bases, or 10 when the category starts with Q. It returns the amount, exempt part, taxed part
    ''' and accumulated limit in slots 0 to 3, and zero hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Trab As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim ImporteXHora As Double
        Dim ImporteHoras(4) As Double
        Try
            Const IMPORTE As Integer = 0
            Const EXENTO As Integer = 1
            Const GRAVADO As Integer = 2
            Const Acum As Integer = 3
            Const MONTO_MAXIMO As Integer = 4

            Dim LimiteDoble As Double

            Trab = mTRABAJADOR
            Periodo = mPERIODO

            If Horas > 0 Then 'Inicio del if de horas
                LimiteDoble = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                If Trim(Mid(Periodo.Categoria, 1, 1)) = "Q" Then
                    ImporteXHora = LimiteDoble * 10
                Else
                    ImporteXHora = LimiteDoble * 5
                End If

                ImporteHoras(IMPORTE) = (Trab.SueldoDiario / 8) * 2 * Horas

                ' At or below the minimum wage parameter, the whole amount is exempt and slot 2
                ' stays at zero.
                If Trab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    ImporteHoras(EXENTO) = ImporteHoras(IMPORTE)
                    ImporteHoras(Acum) = ImporteHoras(IMPORTE)
                ElseIf (ImporteHoras(IMPORTE) / 2) <= ImporteXHora Then
                    ImporteHoras(EXENTO) = (ImporteHoras(IMPORTE) / 2)
                    ImporteHoras(GRAVADO) = (ImporteHoras(IMPORTE) / 2)
                    ImporteHoras(Acum) = (ImporteHoras(IMPORTE) / 2)
                Else
                    ImporteHoras(EXENTO) = ImporteXHora
                    ImporteHoras(GRAVADO) = (ImporteHoras(IMPORTE) - ImporteXHora)
                    ImporteHoras(Acum) = ImporteXHora
                End If


                ' AcumEx is the limit already used this week, and the exempt part is cut to what
                ' is left. Example: with a pool of 500, an AcumEx of 300 and an accumulated 450,
                ' the sum of 750 exceeds 500, so the exempt part becomes 200 and slot 3 becomes
                ' 500. Slot 2 keeps the value set above.
                If AcumEx + ImporteHoras(Acum) > ImporteXHora Then
                    ImporteHoras(EXENTO) = ImporteXHora - AcumEx
                    If ImporteHoras(EXENTO) < 0 Then ImporteHoras(EXENTO) = 0
                    ImporteHoras(Acum) = ImporteXHora
                Else
                    ImporteHoras(Acum) = AcumEx + ImporteHoras(Acum)
                End If

            End If 'Fin del if de horas

            Return ImporteHoras

        Catch ex As Exception
            ' Errors are handled the same way as in the triples helper, so the result is Nothing
            ' after the message.
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices fixed hours at twice the daily wage divided by 7 per hour. It uses the same three-way
    ''' split as doubles, against a limit of 5 daily bases whatever the category, and without
    ''' capping by AcumEx.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Trab As CLS_TRABAJADORc
        Dim LimiteDoble As Double
        Dim ImporteHoras(4) As Double
        Try
            Const IMPORTE As Integer = 0
            Const EXENTO As Integer = 1
            Const GRAVADO As Integer = 2
            Const Acum As Integer = 3
            Const MONTO_MAXIMO As Integer = 4

            Trab = mTRABAJADOR

            If Horas > 0 Then ' INICIO DEL IF PARA VER SI TRAE HORAS

                LimiteDoble = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5

                ' Example: a daily wage of 350 and 3 hours give 350 / 7 × 2 × 3 = 300. Above the
                ' minimum wage, half of that, 150, is exempt when the limit is at least 150.
                ImporteHoras(IMPORTE) = (Trab.SueldoDiario / 7) * 2 * Horas

                If Trab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    ImporteHoras(EXENTO) = ImporteHoras(IMPORTE)
                    ImporteHoras(Acum) = ImporteHoras(IMPORTE)
                ElseIf (ImporteHoras(IMPORTE) / 2) <= LimiteDoble Then
                    ImporteHoras(EXENTO) = (ImporteHoras(IMPORTE) / 2)
                    ImporteHoras(GRAVADO) = (ImporteHoras(IMPORTE) / 2)
                    ImporteHoras(Acum) = (ImporteHoras(IMPORTE) / 2)
                Else
                    ImporteHoras(EXENTO) = LimiteDoble
                    ImporteHoras(GRAVADO) = (ImporteHoras(IMPORTE) - LimiteDoble)
                    ImporteHoras(Acum) = LimiteDoble
                End If
            End If ' FIN DEL IF PARA VER SI TRAE HORAS

            Return ImporteHoras

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function
End Class
