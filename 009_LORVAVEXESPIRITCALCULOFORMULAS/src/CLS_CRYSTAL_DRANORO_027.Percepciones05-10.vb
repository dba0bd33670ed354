' Calculates a set of payroll earnings for one worker: pending days, a reimbursement, three
' compensations, and overtime plus holiday and rest-day work. Every method works on the concept
' collection passed in, reading entries by string code and writing Total, Cap1, Exento and Gravado
' back into them. Several methods add into shared accumulator entries ("PGR1", "PGR2", "EXEN"),
' and none resets them, so running a method twice adds twice. p_08A reads "31".Total, so it
' depends on that entry being filled before it runs. The overtime method groups time records by
' week and sends each week through the private rate helpers, which return fixed-layout Double
' arrays. Each public method catches its own exceptions and shows a message box, then returns
' normally.
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_CRYSTAL_DRANORO_027
    Implements I_FORMULARIO

    ''' <summary>
    ''' Works out pending days and their pay ("DPEND" holds the days, "05" holds the money) in three
    ''' ways, in order of priority: captured days, then a captured amount, then an automatic count.
    ''' Both totals are zeroed first, so a captured value of zero leaves them at zero. Example:
    ''' captured 3 days with SueldoDiario 250 gives DPEND 3 and 05 = 750.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal Operacion As String)

        Try

            With mCONCEPTOS

                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                ' A capture on "DPEND" takes priority, and any capture on "05" is then ignored.
                If .Item("DPEND").Capturado = True Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                    End If
                ' A captured "05" amount is taken as money, so it is not multiplied by the daily
                ' salary.
                ElseIf .Item("05").Capturado = True Then
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                Else

                    ' The automatic count runs only when the trimmed operation code is "N". Any
                    ' other code leaves both totals at zero.
                    If Operacion.Trim = "N" Then
                        ' Days are counted only when the worker earned nothing in the previous
                        ' period and a movement of type "A" or "R" falls inside that period's
                        ' dates.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' DateDiff with DayOfYear counts calendar days, and the week
                                ' arguments do not change the result. Example: a movement on the
                                ' 10th with the current period starting on the 16th gives 6 days,
                                ' and at a daily salary of 300 that is 1800.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                                ' A movement dated after the current period start would give a
                                ' negative count, so it is clamped to zero.
                                If .Item("DPEND").Total < 0 Then
                                    .Item("DPEND").Total = 0
                                End If
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                            End If
                        ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                            If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                                If .Item("DPEND").Total < 0 Then
                                    .Item("DPEND").Total = 0
                                End If
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                            End If
                        End If

                    End If
                End If
                ' All of this pay is taxable: Exento is forced to 0, so Gravado equals Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With

        Catch ex As Exception
            ' On any error the message is shown and the function returns, leaving whatever values
            ' were written before the failure.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Copies a captured amount into "06" and marks all of it exempt. When nothing is captured,
    ''' Total keeps the value it entered with.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                If .Item("06").Capturado = True Then
                    .Item("06").Total = .Item("06").Cap1
                End If

                ' The whole amount is exempt and nothing is taxable, the opposite of the split
                ' used by the other concepts here.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With


        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Takes a captured amount for "07", adds it to the "PGR1" accumulator and treats all of it as
    ''' taxable. Total is not reset, so an uncaptured "07" adds its existing Total.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                If .Item("07").Capturado = True Then
                    .Item("07").Total = .Item("07").Cap1
                End If

                ' This runs on every call, so "PGR1" grows each time this method runs.
                .Item("PGR1").Total += .Item("07").Total

                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Same flow as p_07 but for "08": a captured amount, an addition into "PGR1", and the whole
    ''' amount taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                If .Item("08").Capturado = True Then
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
    ''' Sets "08A" either from a capture or as the gap between a cap and the amount already in "31".
    ''' The result goes into "PGR2" and is fully taxable.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            Dim TopeCCT As Double

            With mCONCEPTOS

                ' Reset first, so when nothing is captured and "31" is zero the concept stays at
                ' zero.
                .Item("08A").Total = 0

                mTRABAJADOR.LoadKardexBasico()

                If .Item("08A").Capturado = True Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else

                    ' The cap is 16 times the daily UMA when AplicaUma is "SI", and 16 times the
                    ' minimum wage otherwise. Example: a base of 100 gives a cap of 1600.
                    TopeCCT = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16

                    ' Example: with a cap of 1600 and "31" at 1200, "08A" becomes 400. If "31"
                    ' exceeds the cap the result is negative, because nothing clamps it.
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = TopeCCT - .Item("31").Total
                    End If
                End If

                ' This concept feeds "PGR2", not "PGR1" as the other compensations do.
                .Item("PGR2").Total += .Item("08A").Total

                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Works in two passes. First it adds the time records up per week into lcHorasExSem. Then, for
    ''' each week, it prices double and triple overtime, holiday work, rest-day work and fixed
    ''' overtime. Exempt amounts are drawn from a per-week cap (TOPE_DOM), which is used up in that
    ''' order, and everything else is taxable.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' With no records it returns before any reset, so all totals keep their incoming values.
        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If

        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim Conteo As Integer
                    Dim lcHorasEx As CLS_TIEMPoEXTRA
                    Dim lcHorasReg As CLS_TIEMPoEXTRA
                    'Hrs Dobles
                    Dim lcHorasDobles() As Double
                    'Hrs Triples
                    Dim lcHorasTriples() As Double
                    'Dias de Descanso Trabajo
                    Dim lcHorasDias() As Double
                    'Dias de Festivos Trabajo
                    Dim lcHorasFest() As Double
                    'Hrs Extras Fijas
                    Dim lcHorasFijas() As Double

                    Dim NumExentos As Integer
                    Dim AcumulaAnterior As Double
                    Dim ConteoDbl As Double

                    ' Only "10", "EX10" and "11" totals are reset. Cap1, Exento and the "17",
                    ' "18", "10C", "EX17" and "EX18" entries keep their incoming values and are
                    ' added to below.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0

                    AcumulaAnterior = 0
                    Dim lcHorasExSem As New CLS_TIEMPoEXTRA_COLLECTION
                    Dim ItemSemana As Integer
                    Conteo = 0

                    'Se suman los registros para obtener las cifras por semana
                    For Each lcHorasReg In mCONCEPTOSHrs
                        ' Conteo counts raw records, not weeks. Its final value is what is passed
                        ' later as the count argument to the helpers.
                        Conteo = Conteo + 1

                        ' A new week accumulator starts only when Semana differs from the previous
                        ' record's. Otherwise the existing one is fetched by key, so records must
                        ' arrive grouped by week.
                        If lcHorasReg.Semana <> ItemSemana Then
                            lcHorasEx = New CLS_TIEMPoEXTRA With {.ClaveConcepto = lcHorasReg.Semana.ToString}
                        Else
                            lcHorasEx = lcHorasExSem.Item(lcHorasReg.Semana.ToString())
                        End If

                        With lcHorasEx
                            .DescansoActuales += lcHorasReg.DescansoActuales
                            .DescansoAnteriores += lcHorasReg.DescansoAnteriores
                            .DescansoTotal += lcHorasReg.DescansoTotal
                            .FestivoActual += lcHorasReg.FestivoActual
                            .FestivoAnteriores += lcHorasReg.FestivoAnteriores
                            .FestivoTotal += lcHorasReg.FestivoTotal
                            .HorasExtraActuales += lcHorasReg.HorasExtraActuales
                            .HorasExtraAnteriores += lcHorasReg.HorasExtraAnteriores
                            .HorasExtraTotales += lcHorasReg.HorasExtraTotales
                            .HorasExtra_fijas += lcHorasReg.HorasExtra_fijas

                            .ClavePeriodo = lcHorasReg.ClavePeriodo
                            .Semana = lcHorasReg.Semana
                        End With
                        lcHorasExSem.Add(lcHorasEx)

                        ItemSemana = lcHorasReg.Semana
                    Next

                    ItemSemana = 0

                    Dim ValorBaseHExtraDOM As Double
                    ' The exemption base comes from the UMA flag on concept "10" and is used for
                    ' the week cap of every concept, even though each helper gets its own
                    ' concept's flag.
                    ValorBaseHExtraDOM = IIf(mCONCEPTOS.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    '-----------------------------------------------------------------
                    For Each lcHorasReg In lcHorasExSem
                        Dim TOPE_DOM As Double
                        ' The cap factor is 10 for categories starting with "Q" and 5 otherwise.
                        ' It is recomputed at the top of each week, so each week starts with a
                        ' full cap. Example: a base of 100 gives 500, or 1000 for "Q".
                        Dim factorDOM As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        TOPE_DOM = ValorBaseHExtraDOM * factorDOM

                        ' The running exempt total passed to the helpers restarts whenever the
                        ' week changes from the last processed one.
                        If lcHorasReg.Semana <> ItemSemana Then
                            AcumulaAnterior = 0
                        End If

                        ConteoDbl = Conteo

                        ' Hours up to the threshold (9, or 18 for "Q") count as double and the
                        ' excess as triple. Example: 12 hours with threshold 9 gives 9 double and
                        ' 3 triple.
                        NumExentos = CInt(IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9))

                        lcHorasReg.HorasExtraDobles = CDbl(lcHorasReg.HorasExtraDobles +
                                                          IIf(lcHorasReg.HorasExtraActuales >= NumExentos,
                                                              NumExentos, lcHorasReg.HorasExtraActuales))
                        lcHorasReg.HorasExtraTriples = CDbl(lcHorasReg.HorasExtraTriples +
                                                          IIf(lcHorasReg.HorasExtraActuales >= NumExentos,
                                                              (lcHorasReg.HorasExtraActuales - NumExentos), 0))

                        ' The whole pricing block is skipped when lcHorasEx reports a truncated
                        ' week. In that case ItemSemana is also left unchanged.
                        If lcHorasEx.IsSemanaTrunca <> True Then
                            'Horas Extras Dobles

                            lcHorasDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO,
                                                                       lcHorasReg.HorasExtraDobles, 0,
                                                                       CInt(ConteoDbl), AcumulaAnterior,
                                                                       .Item("10").Exento_UMA)

                            ' The doubles helper returns: index 0 the full pay, 1 the exempt part,
                            ' 2 the taxable part, 3 the running exempt total.
                            .Item("10").Cap1 += lcHorasReg.HorasExtraDobles
                            .Item("10").Total += lcHorasDobles(0)
                            AcumulaAnterior += lcHorasDobles(3)

                            Dim lcAcumulaDOM As Double

                            lcAcumulaDOM = lcHorasDobles(1)

                            ' If this week's exempt amount reaches the remaining cap, only the cap
                            ' is exempted and it is used up. Otherwise the exempt part is added,
                            ' the taxable part goes to "PGR1", and the cap shrinks but never below
                            ' zero.
                            If lcAcumulaDOM >= TOPE_DOM Then
                                .Item("EX10").Total += TOPE_DOM
                                .Item("10").Exento += TOPE_DOM
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                TOPE_DOM = 0
                            Else
                                .Item("EX10").Total += lcHorasDobles(1)
                                .Item("PGR1").Total += lcHorasDobles(2)

                                .Item("10").Exento += lcHorasDobles(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                TOPE_DOM -= lcHorasDobles(1)
                                TOPE_DOM = CDbl(IIf(TOPE_DOM <= 0, 0, TOPE_DOM))
                            End If

                            'HORAS EXTRAS TRIPLES   .11
                            lcHorasTriples =
                                    SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, lcHorasReg.HorasExtraTriples)

                            ' Triple hours are fully taxable: Exento is overwritten with 0 each
                            ' week, and their pay is added to "PGR1".
                            .Item("11").Cap1 += lcHorasReg.HorasExtraTriples
                            .Item("11").Total += lcHorasTriples(0)
                            .Item("PGR1").Total += lcHorasTriples(2)

                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento


                            'DIAS DE TRABAJO EN FESTIVO 17
                            lcHorasFest =
                                    SUB_FESTIVO_(mTRABAJADOR, mPERIODO, lcHorasReg.FestivoActual, 0,
                                                 ConteoDbl, AcumulaAnterior,
                                                 .Item("17").Exento_UMA)

                            .Item("17").Cap1 += lcHorasReg.FestivoActual
                            .Item("17").Total += lcHorasFest(0)
                            AcumulaAnterior += lcHorasFest(3)

                            lcAcumulaDOM = lcHorasFest(1)

                            ' VB's And binds tighter than Or, so this reads as: exempt at least
                            ' the cap, OR (cap left AND holiday pay nonzero AND holiday days
                            ' worked).
                            If lcAcumulaDOM >= TOPE_DOM Or TOPE_DOM > 0 And .Item("17").Total <> 0 _
                            And lcHorasReg.FestivoActual > 0 Then

                                ' While any cap remains, the full exempt amount from the helper is
                                ' taken and the cap is then zeroed, even if that amount was
                                ' smaller than the cap.
                                If TOPE_DOM > 0 Then
                                    .Item("EX17").Total += lcHorasFest(1)
                                    .Item("17").Exento += lcHorasFest(1)
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                    TOPE_DOM = 0
                                ElseIf .Item("17").Total <> 0 And lcAcumulaDOM > 0 Then
                                    .Item("EX17").Total += 0
                                    .Item("17").Exento += 0
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                    TOPE_DOM = 0
                                End If

                            Else
                                ' This is reached when there is no holiday exemption or the cap is
                                ' already spent. A nonzero exempt amount is added and subtracted
                                ' from the cap, which is clamped at zero.
                                If lcAcumulaDOM <> 0 Then

                                    .Item("EX17").Total += lcAcumulaDOM
                                    .Item("17").Exento += lcAcumulaDOM
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                    TOPE_DOM -= lcAcumulaDOM
                                    TOPE_DOM = CDbl(IIf(TOPE_DOM <= 0, 0, TOPE_DOM))
                                ElseIf .Item("17").Total <> 0 And lcAcumulaDOM > 0 Then

                                    .Item("EX17").Total += 0
                                    .Item("17").Exento += 0
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    TOPE_DOM = 0
                                End If
                            End If

                            'DIAS DE TRABAJO EN DESCANSO Desc.. 18
                            lcHorasDias =
                                    SUB_DESCANSO_(mTRABAJADOR, mPERIODO,
                                                  lcHorasReg.DescansoActuales, 0, ConteoDbl, AcumulaAnterior,
                                                  .Item("18").Exento_UMA)

                            .Item("18").Cap1 += lcHorasReg.DescansoActuales
                            .Item("18").Total += lcHorasDias(0)
                            AcumulaAnterior += lcHorasDias(3)

                            ' The test compares element 3 of the rest-day result with the cap,
                            ' while the amount added in the partial branch comes from element 1.
                            lcAcumulaDOM = lcHorasDias(3)

                            ' When the rest-day amount reaches the remaining cap, the rest of the
                            ' cap becomes exempt and the cap is used up.
                            If lcAcumulaDOM >= TOPE_DOM And TOPE_DOM > 0 Then

                                .Item("EX18").Total += TOPE_DOM
                                .Item("18").Exento += TOPE_DOM
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                TOPE_DOM = 0
                            ElseIf lcAcumulaDOM > 0 And TOPE_DOM > 0 And lcAcumulaDOM < TOPE_DOM Then

                                .Item("EX18").Total += lcHorasDias(1)
                                .Item("18").Exento += lcHorasDias(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                TOPE_DOM -= lcHorasDias(1)
                                TOPE_DOM = CDbl(IIf(TOPE_DOM <= 0, 0, TOPE_DOM))

                            ' In the fallback branch nothing is exempted, Gravado is recomputed
                            ' from Total, and the cap is zeroed.
                            ElseIf .Item("18").Total <> 0 And lcAcumulaDOM >= 0 Then

                                .Item("EX18").Total += 0
                                .Item("18").Exento += 0
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                TOPE_DOM = 0
                            End If

                            ' HORAS EXTRAS FIJAS 10C
                            lcHorasFijas =
                                    SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO,
                                                              lcHorasReg.HorasExtra_fijas, 0,
                                                              CInt(ConteoDbl), AcumulaAnterior,
                                                              .Item("10C").Exento_UMA)

                            .Item("10C").Cap1 += lcHorasReg.HorasExtra_fijas
                            .Item("10C").Total += lcHorasFijas(0)
                            ' For fixed overtime, element 1 (the exempt part) is what is added to
                            ' the running total, not element 3 as for doubles.
                            AcumulaAnterior += lcHorasFijas(1)

                            lcAcumulaDOM = lcHorasFijas(1)

                            If lcAcumulaDOM >= TOPE_DOM And TOPE_DOM > 0 Then

                                ' Exempt fixed overtime is recorded in "EX10", the same bucket
                                ' used by the double hours.
                                .Item("EX10").Total += TOPE_DOM
                                .Item("10C").Exento += TOPE_DOM
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                TOPE_DOM = 0
                            ElseIf lcAcumulaDOM > 0 And TOPE_DOM > 0 And lcAcumulaDOM < TOPE_DOM Then

                                .Item("EX10").Total += lcHorasFijas(1)
                                .Item("10C").Exento += lcHorasFijas(1)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                TOPE_DOM -= lcHorasDias(1)
                                TOPE_DOM = CDbl(IIf(TOPE_DOM <= 0, 0, TOPE_DOM))

                            ElseIf .Item("10C").Total <> 0 And lcAcumulaDOM >= 0 Then

                                .Item("EX10").Total += 0
                                .Item("10C").Exento += 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                TOPE_DOM = 0
                            End If

                            ItemSemana = lcHorasReg.Semana
                        End If
                    Next

                    ' The exempt buckets are added into "EXEN" once, after all weeks. "EX17" and
                    ' "EX18" were not reset here, so any incoming values are included.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try

    End Function


    'HORAS EXTRAS TRIPLES
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        ' Returns a four-element array priced at triple the hourly rate (daily salary / 8). Index
        ' 0 and index 2 both hold the full amount, and index 1 (exempt) stays 0. Example: a daily
        ' salary of 400 and 2 hours gives 50 × 3 × 2 = 300. Zero or negative hours return all
        ' zeros. On an error it returns Nothing, so the caller's indexing fails and is reported by
        ' the caller's handler.
        Dim lcMonto(3) As Double
        Dim mTERM As CLS_TRABAJADORc

        Try
            mTERM = mTRABAJADOR
            If Horas > 0 Then
                lcMonto(0) = (mTERM.SueldoDiario / 8) * 3 * Horas
                lcMonto(2) = lcMonto(0)
                lcMonto(2) = lcMonto(0)
            End If

            Return lcMonto

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                ByVal Horas As Double, ByVal MontoAnterior As Double,
                                                ByVal nExentos As Integer, ByVal AcumEx As Double,
                                                ByVal ExentoUMA As Boolean) As Double()


        ' Five elements (indices 0 to 4): 0 pay, 1 exempt, 2 taxable, 3 running exempt total.
        ' Index 4 is never set.
        Dim lcMonto(4) As Double
        Dim mTERM As CLS_TRABAJADORc
        Dim mPERI As CLS_PERIODO
        Dim lcHrsTope As Double

        Try
            mTERM = mTRABAJADOR
            mPERI = mPERIODO
            If Horas > 0 Then

                Dim ValorBaseHExtraDOM As Double
                ValorBaseHExtraDOM = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim FactorDOM As Double
                FactorDOM = IIf(Mid(mPERI.Categoria, 1, 1) = "Q", 10, 5)

                ' The cap mirrors the caller's: the UMA or minimum-wage base times 10 for "Q"
                ' categories, or times 5 otherwise.
                lcHrsTope = (ValorBaseHExtraDOM * FactorDOM)

                ' Double time on an hourly rate of daily salary / 8. Example: daily 800 and 6
                ' hours gives 100 × 2 × 6 = 1200.
                lcMonto(0) = (mTERM.SueldoDiario / 8) * 2 * Horas

                ' Workers at or below the minimum wage get the whole amount exempt and index 2
                ' stays 0.
                If mTERM.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    lcMonto(1) = lcMonto(0)
                    lcMonto(3) = lcMonto(0)
                Else
                    ' Otherwise half the pay is exempt up to the cap. Example: a pay of 1200 has a
                    ' half of 600. With a cap of 500, exempt is 500, taxable is 700 and index 3 is
                    ' 500.
                    If lcMonto(0) / 2 <= lcHrsTope Then
                        lcMonto(1) = lcMonto(0) / 2
                        lcMonto(2) = lcMonto(0) / 2
                        lcMonto(3) = lcMonto(0) / 2
                    Else
                        lcMonto(1) = lcHrsTope
                        lcMonto(2) = lcMonto(0) - lcHrsTope
                        lcMonto(3) = lcHrsTope
                    End If
                End If

                ' The running total AcumEx limits the exempt part to what is left of the cap.
                ' Example: AcumEx 300 plus 500 exceeds 500, so exempt becomes 200 and index 3
                ' becomes 500. Index 2 is not changed here.
                If AcumEx + lcMonto(3) > lcHrsTope Then
                    lcMonto(1) = lcHrsTope - AcumEx
                    If lcMonto(1) < 0 Then lcMonto(1) = 0
                    lcMonto(3) = lcHrsTope
                Else
                    lcMonto(3) = AcumEx + lcMonto(3)
                End If
            End If

            Return lcMonto
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Prices fixed overtime like the doubles helper, with three differences: the hourly rate is
    ''' daily salary / 7, the cap is always 5 times the base whatever the category, and AcumEx does
    ''' not limit the result.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                               ByVal Horas As Double, ByVal MontoAnterior As Double,
                                               ByVal nExentos As Integer, ByVal AcumEx As Double,
                                               ByVal ExentoUMA As Boolean) As Double()

        Dim lcMonto(4) As Double
        Dim mTERM As CLS_TRABAJADORc

        Dim lcHrsTope As Double

        Try
            mTERM = mTRABAJADOR
            If Horas > 0 Then

                lcHrsTope = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5

                ' Example: daily 700 and 3 hours gives 100 × 2 × 3 = 600. With a base of 100 (cap
                ' 500), half is 300, so 300 is exempt and 300 is taxable.
                lcMonto(0) = (mTERM.SueldoDiario / 7) * 2 * Horas

                ' At or below the minimum wage the whole amount is exempt, and the taxable element
                ' stays 0.
                If mTERM.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    lcMonto(1) = lcMonto(0)
                    lcMonto(3) = lcMonto(0)
                Else
                    If lcMonto(0) / 2 <= lcHrsTope Then
                        lcMonto(1) = lcMonto(0) / 2
                        lcMonto(2) = lcMonto(0) / 2
                        lcMonto(3) = lcMonto(0) / 2
                    Else
                        lcMonto(1) = lcHrsTope
                        lcMonto(2) = lcMonto(0) - lcHrsTope
                        lcMonto(3) = lcHrsTope
                    End If
                End If
            End If

            Return lcMonto
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function


End Class
