' Computes payroll concept amounts for one worker and period, writing them into a concept
' collection keyed by code strings, with each concept's Total split into Exento and Gravado. Each
' p_ method reads captured values (Capturado, Cap1) or worker and period data, and some also add
' to shared accumulator concepts such as PGR1, PGR2 and EXEN. Concept 08A reads concept 31's
' Total, so 31 must be computed before 08A. The overtime method first groups time rows by week,
' then runs the private helpers, which return arrays laid out as amount, exempt part, taxable part
' and running exempt figure, and caps the exemptions for each week. Every method catches its own
' errors, shows them in a message box and carries on.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_CUN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes pending days (DPEND) and their pay (05). A captured day count takes priority, then
    ''' a captured 05 amount, and only then the automatic calculation for operation "N".
    ''' </summary>
    Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                     ByVal Operacion As String)

        ' Any exception is shown to the user and swallowed, so the caller gets no signal that the
        ' concepts were left partly computed.
        Try
            With mCONCEPTOS
                ' Both totals start at zero on each call, so any path that sets neither of them
                ' leaves no amount from an earlier run.
                .Item("DPEND").Total = 0.0#
                .Item("05").Total = 0.0#
                ' A captured DPEND is a number of days. 05.Cap1 mirrors the days and 05.Total is
                ' days times daily wage, e.g. 4 days at 250 gives 1000.
                If .Item("DPEND").Capturado = True Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                    End If
                ' A captured 05 value is taken as an amount, not as days, and 05.Cap1 is left as
                ' captured.
                ElseIf .Item("05").Capturado = True Then
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                ElseIf Operacion.Trim = "N" Then
                    ' Applies only when nothing was paid in the previous period and the last
                    ' movement is "A" or "R" dated inside the previous period's bounds, both ends
                    ' included.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And
                        (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And
                            mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff with DayOfYear counts calendar days between the two dates.
                            ' For example, a movement on March 10 and a period start of March 16
                            ' give 6 days, and at a daily wage of 300 that is 1800.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial, )
                            ' A movement dated after the period start gives a negative difference,
                            ' which is clamped to zero days.
                            If .Item("DPEND").Total < 0 Then
                                .Item("DPEND").Total = 0.0#
                            End If
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                        End If
                    ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And
                        mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                        ' With no last movement recorded, the hire date is used instead, under the
                        ' same previous-period date test.
                        If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And
                            mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial, )
                            If .Item("DPEND").Total < 0 Then
                                .Item("DPEND").Total = 0.0#
                            End If
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                        End If
                    End If
                End If
                ' Pending-day pay is always fully taxable, whichever branch set the total.
                .Item("05").Exento = 0.0#
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Refund concept 06: a captured Cap1 replaces the Total. Otherwise the Total is kept as it
    ''' came in (it is not reset), and the whole amount is exempt.
    ''' </summary>
    Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("06").Capturado = True Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0.0#
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 07: a captured Cap1 replaces the Total, which is then added to PGR1 and treated as
    ''' fully taxable.
    ''' </summary>
    Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("07").Capturado = True Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                ' PGR1 is only ever added to here, so calling this twice in one calculation counts
                ' the amount twice.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0.0#
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 07 for concept 08: the captured value replaces the Total, the amount is
    ''' added to PGR1, and all of it is taxable.
    ''' </summary>
    Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("08").Capturado = True Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0.0#
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 08A tops a qualifying worker's concept 31 up to sixteen days of a base wage. The
    ''' result is added to PGR2 and is fully taxable.
    ''' </summary>
    Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
             ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Reset first, so a worker who fails the conditions below ends with 0 rather
                    ' than a leftover amount.
                    mCONCEPTOS.Item("08A").Total = 0.0#
                    .LoadKardexBasico()
                    If mCONCEPTOS.Item("08A").Capturado = True Then
                        mCONCEPTOS.Item("08A").Total = mCONCEPTOS.Item("08A").Cap1
                    Else
                        ' Only active workers whose CategoriaFactor is "S" receive the calculated
                        ' top-up. Captured values bypass this test.
                        If mTRABAJADOR.Activo And mTRABAJADOR.CategoriaFactor = "S" Then
                            Dim SalarioMensual As Double
                            ' The base is the daily UMA when the concept's AplicaUma is "SI",
                            ' otherwise the minimum wage, times 16. For example, a base of 200
                            ' gives 3200.
                            SalarioMensual =
                                CDbl(IIf(mCONCEPTOS.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) *
                                16
                            ' Relies on concept 31 already holding its Total. When it is zero, 08A
                            ' stays 0. There is no floor, so with 3200 and a concept 31 of 3500
                            ' the result is -300.
                            If mCONCEPTOS.Item("31").Total <> 0 Then
                                mCONCEPTOS.Item("08A").Total = SalarioMensual - mCONCEPTOS.Item("31").Total
                            End If
                        End If
                    End If
                    ' PGR2 accumulates across calls, in the same way PGR1 does.
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("08A").Total
                    mCONCEPTOS.Item("08A").Exento = 0.0#
                    mCONCEPTOS.Item("08A").Gravado = mCONCEPTOS.Item("08A").Total - mCONCEPTOS.Item("08A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays overtime (10, 11), holidays (17), rest days (18) and fixed overtime (10C) week by week.
    ''' Exempt parts share one weekly cap, and the exempt totals are added to EXEN at the end.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' With no time rows the method returns before resetting anything, so the earlier totals
        ' remain.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            With mPERIODO
                With mCONCEPTOS
                    ' Only 10, EX10 and 11 are reset. Concepts 17, 18, 10C, EX17, EX18 and every
                    ' Cap1 are accumulated with += and keep whatever they held on entry.
                    .Item("10").Total = 0.0
                    .Item("EX10").Total = 0.0
                    .Item("11").Total = 0.0
                    Dim AcumEx As Double = 0.0
                    ' Holds one aggregated entry per week, keyed by the week number as a string in
                    ' ClaveConcepto.
                    Dim mCONCEPTOSHrsSem As New CLS_TIEMPoEXTRA_COLLECTION
                    Dim mTiempoExtraSem As CLS_TIEMPoEXTRA
                    Dim Participacion As Double

                    ' Counts input rows, not weeks. The count is later passed to the helpers as
                    ' Participacion.
                    Dim nParticipacion As Integer = 0
                    Dim SemSel0 As Integer = 0
                    For Each SemanasHrs As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                        nParticipacion += 1
                        ' Grouping compares each row only with the previous one, so rows of the
                        ' same week must be adjacent. A week that reappears later starts a new
                        ' entry.
                        If SemanasHrs.Semana <> SemSel0 Then
                            mTiempoExtraSem = New CLS_TIEMPoEXTRA
                            mTiempoExtraSem.ClaveConcepto = SemanasHrs.Semana.ToString
                        Else
                            mTiempoExtraSem = mCONCEPTOSHrsSem(SemanasHrs.Semana.ToString)
                        End If
                        With mTiempoExtraSem
                            .DescansoActuales += SemanasHrs.DescansoActuales
                            .DescansoAnteriores += SemanasHrs.DescansoAnteriores
                            .DescansoTotal += SemanasHrs.DescansoTotal
                            .FestivoActual += SemanasHrs.FestivoActual
                            .FestivoAnteriores += SemanasHrs.FestivoAnteriores
                            .FestivoTotal += SemanasHrs.FestivoTotal
                            .HorasExtraActuales += SemanasHrs.HorasExtraActuales
                            .HorasExtraAnteriores += SemanasHrs.HorasExtraAnteriores
                            .HorasExtraTotales += SemanasHrs.HorasExtraTotales
                            .HorasExtra_fijas += SemanasHrs.HorasExtra_fijas
                            .ClavePeriodo = SemanasHrs.ClavePeriodo
                            .Semana = SemanasHrs.Semana
                            ' A week counts as truncated if any of its rows is truncated.
                            .IsSemanaTrunca = .IsSemanaTrunca Or SemanasHrs.IsSemanaTrunca
                        End With
                        ' The entry is added to the collection once, on the first row of its week.
                        ' Later rows update it through the lookup above.
                        If SemanasHrs.Semana <> SemSel0 Then mCONCEPTOSHrsSem.Add(mTiempoExtraSem)
                        SemSel0 = SemanasHrs.Semana
                    Next
                    SemSel0 = 0
                    ' The base for every cap in this loop is chosen by concept 10's Exento_UMA
                    ' flag: the daily UMA or the minimum wage.
                    Dim SalarioMensual As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario,
                         gPARAMS02.SalarioMinimoDf)
                    For Each SemanasHrs As CLS_TIEMPoEXTRA In mCONCEPTOSHrsSem
                        Dim resultado As Double()
                        Dim ResultadoDesc As Double()
                        Dim ResultadoF As Double()

                        Dim factor As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        ' Declared inside the loop, so each week gets a fresh cap. For example, a
                        ' base of 200 gives 1000 in a non-Q period (factor 5) and 2000 in a Q
                        ' period (factor 10).
                        Dim Montofe As Double = SalarioMensual * factor
                        ' The running exemption restarts whenever the week number changes, which
                        ' after grouping is every iteration.
                        If SemanasHrs.Semana <> SemSel0 Then
                            AcumEx = 0.0
                        End If
                        Participacion = nParticipacion
                        ' Hours up to this limit are double and the rest are triple: 9 per week,
                        ' or 18 when the category starts with "Q".
                        Dim nExentos As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                        'Horas Extras Dobles
                        With SemanasHrs
                            ' Splits the actual hours. For example, 12 hours in a non-Q period
                            ' gives 9 double and 3 triple, while in a Q period it gives 12 double
                            ' and 0 triple.
                            .HorasExtraDobles +=
                                 IIf(SemanasHrs.HorasExtraActuales >= nExentos, nExentos,
                                         SemanasHrs.HorasExtraActuales)
                            .HorasExtraTriples +=
                                 IIf(SemanasHrs.HorasExtraActuales >= nExentos,
                                         SemanasHrs.HorasExtraActuales - nExentos, 0)
                        End With
                        ' Truncated weeks skip double, triple, holiday and rest-day pay. Only the
                        ' fixed overtime below is computed for them.
                        If Not SemanasHrs.IsSemanaTrunca Then

                            ' The result holds the amount at [0], the exempt part at [1], the
                            ' taxable part at [2] and the helper's running exempt figure at [3].
                            resultado = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO,
                            SemanasHrs.HorasExtraDobles, 0, CInt(Participacion), AcumEx, .Item("10").Exento_UMA)

                            .Item("10").Cap1 += SemanasHrs.HorasExtraDobles
                            .Item("10").Total += resultado(0)
                            AcumEx += resultado(3)
                            Dim Exento As Double = resultado(1)
                            ' When the exemption reaches the remaining cap, only the cap is
                            ' exempted and the cap is closed. This branch does not add the taxable
                            ' part to PGR1.
                            If Exento >= Montofe Then
                                .Item("EX10").Total += Montofe
                                .Item("10").Exento += Montofe
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                Montofe = 0.0
                            Else
                                ' Otherwise the whole exemption is taken, the taxable part goes to
                                ' PGR1, and the cap shrinks by the exempt amount, floored at zero.
                                .Item("EX10").Total += resultado(1)
                                .Item("PGR1").Total += resultado(2)
                                .Item("10").Exento += resultado(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                Montofe -= resultado(1)
                                Montofe = IIf(Montofe <= 0, 0, Montofe)
                            End If
                            'Horas Extras Triples
                            resultado = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, SemanasHrs.HorasExtraTriples)
                            ' Triple hours are fully taxable: the amount goes to concept 11 and
                            ' also to PGR1.
                            .Item("11").Cap1 += SemanasHrs.HorasExtraTriples
                            .Item("11").Total += resultado(0)
                            .Item("PGR1").Total += resultado(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            ' The holiday result is read with the same layout: amount at [0],
                            ' exempt at [1], and [3] added to the running exemption.
                            ResultadoF = SUB_FESTIVO_(mTRABAJADOR, mPERIODO,
                                                     SemanasHrs.FestivoActual, 0, Participacion, AcumEx,
                                                      .Item("17").Exento_UMA)
                            .Item("17").Cap1 += SemanasHrs.FestivoActual
                            .Item("17").Total += ResultadoF(0)
                            AcumEx += ResultadoF(3)
                            Dim ExentoF As Double = ResultadoF(1)
                            ' When the exemption meets the cap, or any holiday pay exists while
                            ' cap remains, the whole holiday exemption is taken (even above the
                            ' remaining cap) and the cap is then closed. If no cap remains,
                            ' nothing is exempted and the cap stays closed.
                            If ExentoF >= Montofe Or (Montofe > 0 And .Item("17").Total <> 0 And
                                SemanasHrs.FestivoActual > 0) Then
                                If Montofe > 0 Then
                                    .Item("EX17").Total += ResultadoF(1)
                                    .Item("17").Exento += ResultadoF(1)
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    Montofe = 0.0
                                ElseIf .Item("17").Total <> 0 And ExentoF > 0 Then
                                    .Item("EX17").Total += 0
                                    .Item("17").Exento += 0
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    Montofe = 0.0
                                End If
                            ElseIf ExentoF <> 0 Then
                                .Item("EX17").Total += ExentoF
                                .Item("17").Exento += ExentoF
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                Montofe -= ExentoF
                                Montofe = IIf(Montofe <= 0, 0, Montofe)
                            ElseIf .Item("17").Total <> 0 And ExentoF > 0 Then
                                .Item("EX17").Total += 0
                                .Item("17").Exento += 0
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                Montofe = 0.0
                            End If
                            '****************************************************************************
                            '                       DESCANSOS ACTUALES
                            '****************************************************************************
                            ResultadoDesc = SUB_DESCANSO_(mTRABAJADOR, mPERIODO,
                                                      SemanasHrs.DescansoActuales, 0, Participacion,
                                                      AcumEx,
                                                      .Item("18").Exento_UMA)
                            .Item("18").Cap1 += SemanasHrs.DescansoActuales
                            .Item("18").Total += ResultadoDesc(0)
                            AcumEx += ResultadoDesc(3)
                            ' The comparison uses element [3] of the result, while the amounts
                            ' added below use element [1].
                            Dim ExentoDesc As Double = ResultadoDesc(3)
                            ' If the figure reaches the remaining cap, only the remaining cap is
                            ' exempted and the cap closes.
                            If ExentoDesc >= Montofe And Montofe > 0 Then
                                .Item("EX18").Total += Montofe
                                .Item("18").Exento += Montofe
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                Montofe = 0.0
                            ElseIf ExentoDesc > 0 And Montofe > 0 And ExentoDesc < Montofe Then
                                .Item("EX18").Total += ResultadoDesc(1)
                                .Item("18").Exento += ResultadoDesc(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                Montofe -= ResultadoDesc(1)
                                Montofe = IIf(Montofe <= 0, 0, Montofe)
                            ' Any other rest-day pay gets no exemption and closes the cap for the
                            ' rest of the week.
                            ElseIf .Item("18").Total <> 0 And (ExentoDesc >= 0) Then
                                .Item("EX18").Total += 0
                                .Item("18").Exento += 0
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                Montofe = 0.0
                            End If
                        End If
                        ' Fixed overtime runs for every week, truncated or not. Its exempt part is
                        ' reported under EX10 together with concept 10.
                        resultado = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO,
                        SemanasHrs.HorasExtra_fijas, 0, CInt(Participacion), AcumEx,
                        .Item("10C").Exento_UMA)
                        .Item("10C").Cap1 += SemanasHrs.HorasExtra_fijas
                        .Item("10C").Total += resultado(0)
                        ' Here the running exemption grows by the exempt part [1], not by [3] as
                        ' in the other concepts.
                        AcumEx += resultado(1)
                        Dim ExentoHfijas As Double = resultado(1)
                        ' Same three-way cap logic as rest days: partial up to the cap, full below
                        ' it, otherwise no exemption and the cap closes.
                        If ExentoHfijas >= Montofe And Montofe > 0 Then
                            .Item("EX10").Total += Montofe
                            .Item("10C").Exento += Montofe
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            Montofe = 0.0
                        ElseIf ExentoHfijas > 0 And Montofe > 0 And ExentoHfijas < Montofe Then
                            .Item("EX10").Total += resultado(1)
                            .Item("10C").Exento += resultado(1)
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            Montofe -= resultado(1)
                            Montofe = IIf(Montofe <= 0, 0, Montofe)
                        ElseIf .Item("10C").Total <> 0 And (ExentoHfijas >= 0) Then
                            .Item("EX10").Total += 0
                            .Item("10C").Exento += 0
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            Montofe = 0.0
                        End If
                        SemSel0 = SemanasHrs.Semana
                    Next
                    ' Adds the exempt totals to EXEN. EX17 and EX18 were not reset here, so any
                    ' amounts they held on entry are included.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try

    End Function

#Region "SUBRUTINAS DE CALCULO DE RUBROS"

    ''' <summary>
    ''' Triple-hour pay is the daily wage over 8 hours, times 3, times the hours, stored at [0] and
    ''' repeated at [2] as taxable. For example, a daily wage of 400 and 3 hours give 450. Element
    ''' [1] stays 0, so nothing is exempt.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()

        Dim mHEX_dobles(3) As Double
        With mTRABAJADOR
            Try
                If Horas > 0 Then
                    mHEX_dobles(0) = (.SueldoDiario / 8) * 3 * Horas
                    mHEX_dobles(2) = mHEX_dobles(0)
                    mHEX_dobles(2) = mHEX_dobles(0)
                End If
                SUB_HORAS_EXTRAS_TRIPLES_01_ = mHEX_dobles
            Catch ex As Exception
                MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Double-hour pay split into exempt and taxable parts, against a cap of the base wage times 5,
    ''' or times 10 for "Q" categories. Returns a five-element array: amount, exempt, taxable,
    ''' running exempt, and an unused last element.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer,
                                       ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim mHEX_dobles(4) As Double
        With mTRABAJADOR
            With mPERIODO
                Try

                    ' Zero or negative hours return all zeros.
                    If Horas > 0 Then
                        Dim salarioMini As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim factor As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                        Dim Montofe As Double = salarioMini * factor

                        ' Pay is the daily wage over 8 hours, times 2, times the hours. For
                        ' example, 400 and 9 hours give 900.
                        mHEX_dobles(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas
                        ' Workers earning the minimum wage or less have the whole amount exempt
                        ' and a taxable part of 0.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            mHEX_dobles(1) = mHEX_dobles(0)
                            mHEX_dobles(3) = mHEX_dobles(0)
                        ElseIf mHEX_dobles(0) / 2 <= Montofe Then
                            mHEX_dobles(1) = mHEX_dobles(0) / 2
                            mHEX_dobles(2) = mHEX_dobles(0) / 2
                            mHEX_dobles(3) = mHEX_dobles(0) / 2
                        Else
                            mHEX_dobles(1) = Montofe
                            mHEX_dobles(2) = mHEX_dobles(0) - Montofe
                            mHEX_dobles(3) = Montofe
                        End If
                        ' Applies the week's earlier exemptions. With AcumEx at 700, 700 + 450
                        ' exceeds 1000, so the exempt part drops to 300 and [3] becomes 1000. The
                        ' taxable part [2] is not raised to match.
                        If AcumEx + mHEX_dobles(3) > Montofe Then
                            mHEX_dobles(1) = Montofe - AcumEx
                            If mHEX_dobles(1) < 0 Then
                                mHEX_dobles(1) = 0
                            End If
                            mHEX_dobles(3) = Montofe
                        Else
                            mHEX_dobles(3) = AcumEx + mHEX_dobles(3)
                        End If

                    End If
                    SUB_HORAS_EXTRAS_DOBLES_P_ = mHEX_dobles
                Catch ex As Exception
                    MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Fixed overtime pay, using the same exempt split as double hours but with a cap of the base
    ''' wage times 5 in every category, and with no running-exemption adjustment.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                          ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer,
                          ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim mHEX_dobles(4) As Double
        Try
            With mTRABAJADOR


                If Horas > 0 Then
                    Dim Montofe As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario,
                                               gPARAMS02.SalarioMinimoDf)) * 5

                    ' Pay is the daily wage over 7, times 2, times the hours. For example, a daily
                    ' wage of 350 and 4 hours give 400.
                    mHEX_dobles(0) = (.SueldoDiario / 7) * 2 * Horas
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mHEX_dobles(1) = mHEX_dobles(0)
                        mHEX_dobles(3) = mHEX_dobles(0)
                    ElseIf mHEX_dobles(0) / 2 <= Montofe Then
                        mHEX_dobles(1) = mHEX_dobles(0) / 2
                        mHEX_dobles(2) = mHEX_dobles(0) / 2
                        mHEX_dobles(3) = mHEX_dobles(0) / 2
                    Else
                        mHEX_dobles(1) = Montofe
                        mHEX_dobles(2) = mHEX_dobles(0) - Montofe
                        mHEX_dobles(3) = Montofe
                    End If

                End If
                SUB_HORAS_EXTRAS_FIJAS_P_ = mHEX_dobles
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function


#End Region

End Class
