' Computes several payroll perception concepts for one worker inside a concept collection keyed by
' code strings, writing each concept's Total, Exento and Gravado and sometimes its Cap1. The
' public functions either take a captured value or derive an amount from the worker's daily
' salary, the period dates and the global daily UMA or minimum wage. Several functions only add to
' shared accumulator items (PGR1, PGR2, EXEN, EX10, EX17, EX18) and never reset them, so calling a
' function twice on the same collection counts its amounts twice. The overtime function first
' groups time records by week. It then runs each week through private helpers that return Double
' arrays with fixed slot meanings, while a per-week exemption allowance and an accumulated-exempt
' figure are carried between the helper calls. Every function catches its own exceptions, shows
' them in a message box and leaves behind whatever partial updates it had already made.
Imports System.Windows.Forms
Imports MinetraCore
Imports MinetraLogic

Partial Public Class CLS_PELRELIA
    Implements I_FORMULARIO

    '/p_05_DiasPendientes
    Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                ByVal Operacion As String)
        Try
            With mCONCEPTOS
                ' Both totals are cleared first, so a concept ends at zero when no branch below
                ' assigns it, and values from an earlier run do not carry over.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                ' Precedence is: days captured on the worker (DPEND), then an amount captured for
                ' the period (05), then calculation. A DPEND capture is a day count priced at
                ' SueldoDiario, e.g. Cap1 3 with SueldoDiario 400 gives 05 Cap1 3 and Total 1200.
                If .Item("DPEND").Capturado = True Then 'Capturar del trabajador
                    ' A zero capture leaves both totals at the zero set above.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ' Here the period capture is taken as the money amount itself, not as days, so 05
                ' Cap1 is not rewritten and DPEND stays zero.
                ElseIf .Item("05").Capturado = True Then 'Capturado del periodo
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                Else 'Calculo Normal
                    ' Only operation "N", after trimming, calculates pending days; any other
                    ' operation code leaves both concepts at zero.
                    Select Case Operacion.Trim
                        Case "N" 'Nomina Normal
                            ' This case covers a worker who had no perception in the previous
                            ' period and whose last movement was "A" or "R". The movement date
                            ' must fall inside the previous period's date range for any days to be
                            ' paid.
                            If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                                If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                    ' This is the day count from the movement date to the start of
                                    ' the current period. For example, a movement on the 10th with
                                    ' the period starting on the 16th gives 6 days.
                                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                    ' A movement dated after the period start would give a
                                    ' negative count, so it is clamped to zero.
                                    If .Item("DPEND").Total < 0 Then
                                        .Item("DPEND").Total = 0
                                    End If
                                    .Item("05").Cap1 = .Item("DPEND").Total
                                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                End If
                            ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                                ' With no last movement recorded, the hire date plays the same
                                ' role, and it must fall in the previous period.
                                If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                    If .Item("DPEND").Total < 0 Then
                                        .Item("DPEND").Total = 0
                                    End If
                                    .Item("05").Cap1 = .Item("DPEND").Total
                                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                End If
                            End If
                    End Select
                End If

                ' Pending days are always fully taxable, whichever branch produced the total,
                ' including a captured one.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    '/p_06_RembolsoInfonavit
    Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Without a capture, the Total already present in the collection is kept as is
                ' rather than being reset.
                If .Item("06").Capturado = True Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                ' This concept is always fully exempt.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    '/p_07_CompensacionRET
    Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
                ' Adds into the shared PGR1 running sum, which other functions here also increase.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function

    '/p_08_CompensacionEXT
    Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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

    '//p_08A_CompensacionCCT
    Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim dSMV As Double
                ' The total is reset so that a non-captured run with no concept 31 amount ends at
                ' zero.
                .Item("08A").Total = 0
                mTRABAJADOR.LoadKardexBasico()
                If .Item("08A").Capturado = True Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    ' dSMV is sixteen days of either the daily UMA or the minimum wage, depending
                    ' on the concept's AplicaUma flag. For example, a daily value of 200 gives
                    ' 3200.
                    dSMV = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16
                    ' Reads concept 31's Total as it currently stands in the collection, so the
                    ' result depends on 31 having been computed first. Continuing the example, a
                    ' 31 total of 2500 gives 08A = 700. No lower bound is applied, so a 31 total
                    ' above dSMV gives a negative amount.
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = dSMV - .Item("31").Total
                    End If
                End If
                ' Unlike concepts 07 and 08, this amount goes into PGR2.
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    '/p_10_HORAS_EXTRAS_
    Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' A Nothing collection skips everything, including the resets below.
        If Not mCONCEPTOSHrs Is Nothing Then
            Try
                With mPERIODO
                    With mCONCEPTOS
                        Dim Registro01 As CLS_TIEMPoEXTRA
                        Dim Registro02 As CLS_TIEMPoEXTRA
                        Dim ConceptosHrs As CLS_TIEMPoEXTRA_COLLECTION
                        Dim CapturaCalculada() As Double
                        Dim CapturaFestivoCalculada() As Double
                        Dim DescansoCalculado() As Double
                        Dim CapturaCalculada2() As Double
                        Dim CapturaCalculada3() As Double
                        Dim lSemAnt As Integer
                        Dim Semana As Double
                        Dim Items As Integer
                        Dim nDias As Integer
                        Dim Dias As Double
                        Dim AcumEx As Double
                        Dim HorasGrabadas As Double
                        Dim nExentosH As Integer
                        ' Only these three totals are reset. The Cap1, Exento and Gravado of 10,
                        ' and all fields of 17, 18, 10C, EX17 and EX18, are updated with += and so
                        ' build on whatever they held on entry.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0
                        AcumEx = 0
                        ConceptosHrs = New CLS_TIEMPoEXTRA_COLLECTION
                        Items = 0

                        ' The first pass merges consecutive records that share a week number into
                        ' one summary record per week, keyed by the week as text. Items counts
                        ' every raw record.
                        For Each Registro01 In mCONCEPTOSHrs

                            Items = Items + 1
                            ' A new group starts whenever the week differs from the previous
                            ' record's week, so records from the same week are only merged when
                            ' they are adjacent.
                            If Registro01.Semana <> lSemAnt Then
                                Registro02 = New CLS_TIEMPoEXTRA()
                                Registro02.ClaveConcepto = Registro01.Semana.ToString
                            Else
                                ' A continuing week fetches its summary from the collection by key
                                ' and adds to it.
                                Registro02 = ConceptosHrs.Item(Registro01.Semana.ToString)
                            End If

                            Registro02.DescansoActuales += Registro01.DescansoActuales
                            Registro02.DescansoAnteriores += Registro01.DescansoAnteriores
                            Registro02.DescansoTotal += Registro01.DescansoTotal
                            Registro02.FestivoActual += Registro01.FestivoActual
                            Registro02.FestivoAnteriores += Registro01.FestivoAnteriores
                            Registro02.FestivoTotal += Registro01.FestivoTotal
                            Registro02.HorasExtraActuales += Registro01.HorasExtraActuales
                            Registro02.HorasExtraAnteriores += Registro01.HorasExtraAnteriores
                            Registro02.HorasExtraTotales += Registro01.HorasExtraTotales
                            Registro02.HorasExtra_fijas += Registro01.HorasExtra_fijas
                            ' One truncated record marks the whole week as truncated.
                            Registro02.IsSemanaTrunca = Registro02.IsSemanaTrunca Or Registro01.IsSemanaTrunca
                            Registro02.ClavePeriodo = Registro01.ClavePeriodo
                            Registro02.Semana = Registro01.Semana

                            ' The summary is added only once, after the first record's sums, and
                            ' later records of that week update the entry fetched by key.
                            If Registro01.Semana <> lSemAnt Then ConceptosHrs.Add(Registro02)

                            lSemAnt = Registro01.Semana
                        Next
                        ' The week tracker is cleared so that the second pass starts its
                        ' week-change test afresh.
                        lSemAnt = 0

                        'Evaluar Dias De Descanso
                        Dim DecansoEXENTO As Double
                        ' The daily value used for the weekly exemption allowance depends on
                        ' concept 10's Exento_UMA flag.
                        DecansoEXENTO = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        'Evaluar Horas Extra Dobles
                        For Each Registro01 In ConceptosHrs

                            ' The allowance is rebuilt on every week: 10 daily values for
                            ' categories starting with "Q", otherwise 5. For example, a daily
                            ' value of 200 gives 1000 for a non-Q period.
                            nDias = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5) 'Dias X 5 U 10 Smg
                            Dias = DecansoEXENTO * nDias
                            '*************************************************************************************************************************************
                            If Registro01.Semana <> lSemAnt Then
                                AcumEx = 0
                            End If
                            '*************************************************************************************************************************************
                            Semana = Items
                            ' The first 9 hours of the week (18 for "Q" categories) are paid
                            ' double and the rest triple. For example, 12 hours gives 9 doubles
                            ' and 3 triples.
                            nExentosH = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                            Registro01.HorasExtraDobles += IIf(Registro01.HorasExtraActuales >= nExentosH, nExentosH, Registro01.HorasExtraActuales) 'Horas Dobles del Periodo
                            Registro01.HorasExtraTriples += IIf(Registro01.HorasExtraActuales >= nExentosH, Registro01.HorasExtraActuales - nExentosH, 0) 'Horas Triples del Periodo

                            ' Truncated weeks are skipped entirely: no amounts, exemptions or
                            ' accumulator updates.
                            If Registro01.IsSemanaTrunca = False Then
                                ' The result slots are 0 = amount, 1 = exempt part, 2 = taxable
                                ' part and 3 = accumulated exempt capped at the weekly limit. Slot
                                ' 3 is added to AcumEx.
                                CapturaCalculada = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Registro01.HorasExtraDobles, 0, Semana, AcumEx, .Item("10").Exento_UMA)
                                .Item("10").Cap1 += Registro01.HorasExtraDobles
                                .Item("10").Total += CapturaCalculada(0)
                                AcumEx += CapturaCalculada(3)
                                HorasGrabadas = CapturaCalculada(1)
                                ' When the exempt part reaches the remaining allowance, the
                                ' exemption is capped at the allowance and the allowance is used
                                ' up. This branch adds nothing to PGR1.
                                If HorasGrabadas >= Dias Then
                                    .Item("EX10").Total += Dias
                                    .Item("10").Exento += Dias
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    Dias = 0
                                Else
                                    ' Otherwise the exempt part reduces the allowance, floored at
                                    ' zero. For example, Dias 1000 with 300 exempt leaves 700, and
                                    ' the taxable part goes to PGR1.
                                    .Item("EX10").Total += CapturaCalculada(1)
                                    .Item("PGR1").Total += CapturaCalculada(2)
                                    .Item("10").Exento += CapturaCalculada(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    Dias = Dias - CapturaCalculada(1)
                                    Dias = IIf(Dias <= 0, 0, Dias)
                                End If

                                'Evaluar Horas Extra Triples
                                '*************************************************************************************************************************************

                                CapturaCalculada2 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Registro01.HorasExtraTriples)
                                .Item("11").Cap1 += Registro01.HorasExtraTriples
                                .Item("11").Total += CapturaCalculada2(0)
                                .Item("PGR1").Total += CapturaCalculada2(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                'Evaluar Festivos Laborado
                                '********************************************************************************************************************************************
                                CapturaFestivoCalculada = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Registro01.FestivoActual, 0, Semana, AcumEx, .Item("17").Exento_UMA)
                                .Item("17").Cap1 += Registro01.FestivoActual
                                .Item("17").Total += CapturaFestivoCalculada(0)
                                AcumEx += CapturaFestivoCalculada(3)
                                HorasGrabadas = CapturaFestivoCalculada(1)
                                ' This branch is entered when the exempt part reaches the
                                ' allowance, or when allowance remains and holiday hours this week
                                ' produced an amount.
                                If HorasGrabadas >= Dias Or (Dias > 0 And .Item("17").Total <> 0 And Registro01.FestivoActual > 0) Then
                                    ' With allowance left, the whole slot 1 amount is exempted,
                                    ' not just the remaining allowance, and the allowance is then
                                    ' exhausted.
                                    If Dias > 0 Then
                                        .Item("EX17").Total += CapturaFestivoCalculada(1)
                                        .Item("17").Exento += CapturaFestivoCalculada(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        Dias = 0
                                    ' Here nothing is added to the exemption, but Gravado is
                                    ' recomputed and the allowance is closed for the rest of the
                                    ' week.
                                    ElseIf .Item("17").Total <> 0 And HorasGrabadas > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        Dias = 0
                                    End If

                                ElseIf HorasGrabadas <> 0 Then
                                    .Item("EX17").Total += HorasGrabadas
                                    .Item("17").Exento += HorasGrabadas
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    Dias = Dias - HorasGrabadas
                                    Dias = IIf(Dias <= 0, 0, Dias)
                                ElseIf .Item("17").Total <> 0 And HorasGrabadas > 0 Then
                                    .Item("EX17").Total += 0
                                    .Item("17").Exento += 0
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    Dias = 0
                                End If
                                '*********************************************************************************************************************************************************************

                                DescansoCalculado = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Registro01.DescansoActuales, 0, Semana, AcumEx, .Item("18").Exento_UMA)
                                .Item("18").Cap1 += Registro01.DescansoActuales
                                .Item("18").Total += DescansoCalculado(0)
                                AcumEx += DescansoCalculado(3)
                                HorasGrabadas = DescansoCalculado(3)

                                ' Once slot 3 reaches the remaining allowance, the exemption is
                                ' capped at the allowance.
                                If HorasGrabadas >= Dias And Dias > 0 Then
                                    .Item("EX18").Total += Dias
                                    .Item("18").Exento += Dias
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    Dias = 0
                                ElseIf HorasGrabadas > 0 And Dias > 0 And HorasGrabadas < Dias Then
                                    .Item("EX18").Total += DescansoCalculado(1)
                                    .Item("18").Exento += DescansoCalculado(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    Dias = Dias - DescansoCalculado(1)
                                    Dias = IIf(Dias <= 0, 0, Dias)
                                ' If no allowance is left, Gravado becomes Total minus the
                                ' existing Exento and the allowance stays closed.
                                ElseIf .Item("18").Total <> 0 And HorasGrabadas >= 0 Then
                                    .Item("EX18").Total += 0
                                    .Item("18").Exento += 0
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    Dias = 0
                                End If

                                'Horas Extras Fijas
                                CapturaCalculada3 = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, Registro01.HorasExtra_fijas, 0, Semana, AcumEx, .Item("10C").Exento_UMA)
                                .Item("10C").Cap1 += Registro01.HorasExtra_fijas
                                .Item("10C").Total += CapturaCalculada3(0)
                                AcumEx += CapturaCalculada3(1)
                                HorasGrabadas = CapturaCalculada3(1)

                                If HorasGrabadas >= Dias And Dias > 0 Then
                                    .Item("EX10").Total += Dias
                                    .Item("10C").Exento += Dias
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    Dias = 0
                                ElseIf HorasGrabadas > 0 And Dias > 0 And HorasGrabadas < Dias Then
                                    .Item("EX10").Total += CapturaCalculada3(1)
                                    .Item("10C").Exento += CapturaCalculada3(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    Dias = Dias - CapturaCalculada3(1)
                                    Dias = IIf(Dias <= 0, 0, Dias)
                                ElseIf .Item("10C").Total <> 0 And HorasGrabadas >= 0 Then
                                    .Item("EX10").Total += 0
                                    .Item("10C").Exento += 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    Dias = 0
                                End If

                                ' The week tracker only advances on non-truncated weeks.
                                lSemAnt = Registro01.Semana
                            End If
                        Next

                        'Evaluando Sumas de Conceptos///////////////////////
                        .Item("EXEN").Total += .Item("EX10").Total
                        ' EXEN collects the three exemption totals. EX17 and EX18 are not reset in
                        ' this function, so their entry values are included too.
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total
                        '///////////////////////////////////////////////////
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If
    End Function

    '/Sub_01 Horas Extras Triples
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        ' Four slots, 0 through 3. With zero or negative hours all four stay zero.
        Dim dDatos(3) As Double
        Try
            With mTRABAJADOR

                If Horas > 0 Then
                    ' The rate is SueldoDiario/8 per hour, tripled. For example, SueldoDiario 400
                    ' and 2 hours gives 300. Slot 2 (taxable) equals the amount, and slots 1 and 3
                    ' stay zero.
                    dDatos(0) = ((.SueldoDiario / 8) * 3) * Horas
                    dDatos(2) = dDatos(0)
                    dDatos(2) = dDatos(0)
                End If

                Return dDatos
            End With
        Catch ex As Exception
            ' After the message, execution leaves the function without a Return, so the result is
            ' Nothing.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    '/Sub_02 Horas Extras Dobles
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal Horas As Double,
                                              ByVal MontoAnterior As Double,
                                              ByVal nExentos As Integer,
                                              ByVal AcumEx As Double,
                                              ByVal ExentoUMA As Boolean) As Double()
        ' Slots 0 through 3 carry amount, exempt, taxable and capped accumulated exempt.
        Dim dDatos(4) As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    Dim valorUMA As Double
                    Dim SMG As Double
                    If Horas > 0 Then
                        ' The weekly cap is the daily UMA or minimum wage times 10 for "Q"
                        ' categories, otherwise 5. For example, 200 × 5 = 1000.
                        valorUMA = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        SMG = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                        Dim CapturaCalculada1 As Double 'Total de Horas Dobles
                        CapturaCalculada1 = valorUMA * SMG
                        ' Double pay at SueldoDiario/8 per hour, e.g. SueldoDiario 400 and 9 hours
                        ' gives 900.
                        dDatos(0) = ((mTRABAJADOR.SueldoDiario / 8) * 2) * Horas
                        ' A worker at or below the minimum wage gets the whole amount as exempt,
                        ' with nothing taxable.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            dDatos(1) = dDatos(0)
                            dDatos(3) = dDatos(0)
                        Else
                            ' Otherwise half the amount is exempt, up to the cap. An amount of 900
                            ' gives 450 exempt and 450 taxable, while 2400 gives 1000 exempt and
                            ' 1400 taxable.
                            If dDatos(0) / 2 <= CapturaCalculada1 Then
                                dDatos(1) = dDatos(0) / 2
                                dDatos(2) = dDatos(0) / 2
                                dDatos(3) = dDatos(0) / 2
                            Else
                                dDatos(1) = CapturaCalculada1
                                dDatos(2) = dDatos(0) - CapturaCalculada1    'Monto A Gravar
                                dDatos(3) = CapturaCalculada1
                            End If


                        End If
                        ' This step applies the week's running total. For example, AcumEx 800 plus
                        ' 450 against a cap of 1000 limits the exempt part to 200, floored at
                        ' zero, and sets slot 3 to the cap. Slot 2 is not adjusted in that case.
                        If AcumEx + dDatos(3) > CapturaCalculada1 Then
                            dDatos(1) = CapturaCalculada1 - AcumEx

                            If dDatos(1) < 0 Then
                                dDatos(1) = 0
                            End If
                            dDatos(3) = CapturaCalculada1
                        Else
                            dDatos(3) = AcumEx + dDatos(3)
                        End If

                    End If

                End With

                Return dDatos
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    '/Sub_03 Horas Extras Fijas
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal Horas As Double,
                                              ByVal MontoAnterior As Double,
                                              ByVal nExentos As Integer,
                                              ByVal AcumEx As Double,
                                              ByVal ExentoUMA As Boolean) As Double()
        ' Same slot layout as the doubles helper, but the AcumEx argument does not limit the
        ' result here.
        Dim dDatos(4) As Double

        Try
            With mTRABAJADOR

                If Horas > 0 Then
                    Dim valorUMA As Double
                    valorUMA = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim CapturaCalculada1 As Double 'Total de Horas Dobles
                    ' The cap is always five daily values, whatever the period category.
                    CapturaCalculada1 = valorUMA * 5
                    ' The hourly rate here is SueldoDiario/7, doubled. For example, SueldoDiario
                    ' 350 and 3 hours gives 300.
                    dDatos(0) = ((.SueldoDiario / 7) * 2) * Horas
                    ' At or below the minimum wage the whole amount is exempt. Otherwise half is
                    ' exempt up to the cap, and the remainder is taxable.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        dDatos(1) = dDatos(0)
                        dDatos(3) = dDatos(0)
                    Else
                        If dDatos(0) / 2 <= CapturaCalculada1 Then
                            dDatos(1) = dDatos(0) / 2
                            dDatos(2) = dDatos(0) / 2
                            dDatos(3) = dDatos(0) / 2
                        Else
                            dDatos(1) = CapturaCalculada1
                            dDatos(2) = dDatos(0) - CapturaCalculada1    'Monto A Gravar
                            dDatos(3) = CapturaCalculada1
                        End If
                    End If
                End If


                Return dDatos
            End With
        Catch ex As Exception
            ' After the message, execution leaves the function without a Return, so the result is
            ' Nothing.
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

End Class
