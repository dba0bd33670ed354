' Computes payroll perception concepts for one worker and period by reading and writing items of
' the shared mCONCEPTOS collection, keyed by concept code. Each routine derives an item's Total
' from its captured values (Cap1, Cap2, Cap3, Capturado), the worker's SueldoDiario or global
' parameters, then sets Exento and Gravado, with Gravado always Total minus Exento, and most add
' Total into the running PGR1 item. The routines return no value and their results exist only as
' changes to the collection, so callers must run them over the same collection in an order that
' respects shared items such as DPEND and PGR1. p_10_HORAS_EXTRAS_ groups overtime records by
' week, splits hours into double and triple, and spreads a weekly exempt cap across double,
' holiday, rest-day and fixed overtime before adding exempt totals to EXEN. Every routine catches
' its own exceptions and reports them in a message box instead of rethrowing.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_JALDETRO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2, Cap3 as the commission Total and ignores Capturado;
    ''' e.g. Cap1 0, Cap2 500, Cap3 200 gives 500. When all three are zero, Total keeps whatever it
    ''' held before the call, and that value is still added to PGR1.
    ''' </summary>
    Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' PGR1 is a running sum fed by many routines, so calling this twice in one run
                ' adds the commission twice.
                .Item("PGR1").Total += .Item("03").Total
                ' Commissions carry no exempt part, so the whole Total is taxable.
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Total is Cap1 units priced at gPARAMS02.CuartosExtras plus Cap2 as a flat
    ''' amount; e.g. Cap1 2 at a parameter of 150 plus Cap2 50 gives 350. Unlike its neighbours,
    ''' this routine adds nothing to PGR1.
    ''' </summary>
    Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("04").Capturado = True Then
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = (.Item("04").Cap1 * gPARAMS02.CuartosExtras)
                    End If
                    ' When Cap1 is zero the multiplication is skipped, so Cap2 is added to Total
                    ' as it stands rather than to a fresh zero.
                    .Item("04").Total += .Item("04").Cap2
                End If
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the captured Cap1 into Total only when Capturado is set; otherwise the prior Total is
    ''' kept and is still added to PGR1, fully taxable.
    ''' </summary>
    Function p_04A_DESPENSA_CONTRATO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("04A").Capturado = True Then
                    .Item("04A").Total = .Item("04A").Cap1
                End If
                .Item("PGR1").Total += .Item("04A").Total
                .Item("04A").Exento = 0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04A_DESPENSA_CONTRATO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pending days come from a captured DPEND value or, failing that, from an automatic rule;
    ''' concept 05 pays those days at SueldoDiario and DPEND holds the day count for later routines.
    ''' Neither total is added to PGR1 here.
    ''' </summary>
    Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
ByVal mSALDOS As CLS_SALDOS_COLLECTION,
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim DiasPend As Double = 0
                ' Both totals are zeroed first so a worker who meets neither branch ends with 0
                ' rather than a value left from an earlier calculation.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                If .Item("DPEND").Capturado Then
                    DiasPend = .Item("DPEND").Cap1
                    .Item("DPEND").Total = DiasPend
                    .Item("05").Cap1 = DiasPend
                    .Item("05").Total = DiasPend * mTRABAJADOR.SueldoDiario
                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") AndAlso (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                    ' DateDiff with DayOfYear counts calendar days between the two dates; e.g. a
                    ' movement on the 10th and a period starting on the 16th give 6 days, which at
                    ' a SueldoDiario of 300 pays 1800.
                    DiasPend = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                    .Item("DPEND").Total = DiasPend
                    .Item("05").Cap1 = DiasPend
                    .Item("05").Total = DiasPend * mTRABAJADOR.SueldoDiario
                End If

                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies Cap1 into Total when captured and feeds it to PGR1 as fully taxable, the same pattern
    ''' as p_04A_DESPENSA_CONTRATO.
    ''' </summary>
    Function P_05A_DESC_FESTIVO_VAC(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("05A").Capturado = True Then
                    .Item("05A").Total = .Item("05A").Cap1
                End If
                .Item("PGR1").Total += .Item("05A").Total
                .Item("05A").Exento = 0
                .Item("05A").Gravado = .Item("05A").Total - .Item("05A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_05A_DESC_FESTIVO_VAC : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays returned days at SueldoDiario when captured; e.g. Cap1 2 at 300 gives 600, and a
    ''' captured zero forces Total to 0.
    ''' </summary>
    Function P_05B_DEVOLUCION_DIAS(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("05B").Capturado = True Then
                    If .Item("05B").Cap1 <> 0 Then
                        .Item("05B").Total = (mTRABAJADOR.SueldoDiario * .Item("05B").Cap1)
                        ' The days are added onto DPEND.Total, which p_05_DiasPendientes zeroes,
                        ' so that routine has to run before this one or the added days are wiped
                        ' out.
                        .Item("DPEND").Total += .Item("05B").Cap1
                    Else
                        .Item("05B").Total = 0
                    End If
                End If
                .Item("PGR1").Total += .Item("05B").Total
                .Item("05B").Exento = 0
                .Item("05B").Gravado = .Item("05B").Total - .Item("05B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_05B_DEVOLUCION_DIAS : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero choice among Cap1, Cap2, Cap3 as p_03_Comisiones, with the same
    ''' carry-over of Total when all three are zero.
    ''' </summary>
    Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If
                .Item("PGR1").Total += .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is a count of days at SueldoDiario and Cap2 a flat amount; e.g. 3 days at 300 plus 100
    ''' gives 1000.
    ''' </summary>
    Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado = True Then
                    .Item("07").Total = ((.Item("07").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("07").Cap2)
                End If
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 units are priced at twice SueldoDiario, plus Cap2; e.g. 2 units at a SueldoDiario of
    ''' 300 give 1200.
    ''' </summary>
    Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado = True Then
                    .Item("08").Total = ((.Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2)) + .Item("08").Cap2)
                End If
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deducts unworked hours at one eighth of SueldoDiario per hour, stored as a negative Total so
    ''' that adding it to PGR1 lowers that sum; e.g. 4 hours at 400 gives -200.
    ''' </summary>
    Function p_09_HorasNoTrabajadas(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("09").Capturado = True Then
                    If .Item("09").Cap1 <> 0 Then
                        .Item("09").Total = ((mTRABAJADOR.SueldoDiario / 8) * .Item("09").Cap1) * -1
                    Else
                        .Item("09").Total = 0
                    End If
                End If
                .Item("PGR1").Total += .Item("09").Total
                .Item("09").Exento = 0
                .Item("09").Gravado = .Item("09").Total - .Item("09").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_09_HorasNoTrabajadas : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overtime is calculated only when an overtime collection is supplied; with Nothing the
    ''' routine changes nothing. Results land in items 10, 11, 17, 18, 10C, their EX counterparts,
    ''' PGR1 and EXEN.
    ''' </summary>
    Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs Is Nothing = False Then
            Try
                With mCONCEPTOS
                    ' The 10, EX10 and 11 totals start from zero here, while every other item this
                    ' routine adds to is accumulated onto its current value.
                    .Item("10").Total = 0           'horas extras dobles
                    .Item("EX10").Total = 0        'part exenta horas extras dobles
                    .Item("11").Total = 0           'horas extras triples

                    ' ExDoblesAnt accumulates index 3 of each result (index 1 for fixed overtime)
                    ' within the current week and is passed into each following sub-calculation.
                    Dim ExDoblesAnt As Double = 0
                    Dim rDobles() As Double
                    Dim rTriples() As Double
                    Dim rFijas() As Double
                    Dim rFestivo() As Double
                    Dim rDescanso() As Double

                    Dim rExento As Double

                    Dim SemanaCompara As Integer = 0

                    Dim S As Double
                    Dim Se As Integer

                    Dim TeAcum As CLS_TIEMPoEXTRA = Nothing
                    Dim ColConcepTe As New CLS_TIEMPoEXTRA_COLLECTION
                    ' c counts every input record and is later passed to each sub-calculation as
                    ' S, so it holds the total record count, not a per-week count.
                    Dim c As Integer = 0

                    ' Records are folded into one accumulator per week: a record whose Semana
                    ' differs from the previous record's starts a new accumulator keyed by the
                    ' week number as text, and one with the same Semana adds into the accumulator
                    ' already in ColConcepTe, so grouping depends on a week's records arriving
                    ' together.
                    For Each TE As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                        c += 1
                        If Not (TE.Semana = SemanaCompara) Then
                            TeAcum = New CLS_TIEMPoEXTRA
                            TeAcum.ClaveConcepto = TE.Semana.ToString()
                        Else
                            TeAcum = ColConcepTe.Item(TE.Semana.ToString())
                        End If
                        TeAcum.DescansoActuales += TE.DescansoActuales
                        TeAcum.DescansoAnteriores += TE.DescansoAnteriores
                        TeAcum.DescansoTotal += TE.DescansoTotal
                        TeAcum.FestivoActual += TE.FestivoActual
                        TeAcum.FestivoAnteriores += TE.FestivoAnteriores
                        TeAcum.FestivoTotal += TE.FestivoTotal
                        TeAcum.HorasExtraActuales += TE.HorasExtraActuales
                        TeAcum.HorasExtraAnteriores += TE.HorasExtraAnteriores
                        TeAcum.HorasExtraTotales += TE.HorasExtraTotales
                        TeAcum.HorasExtra_fijas += TE.HorasExtra_fijas
                        ' A week counts as truncated if any of its records is.
                        TeAcum.IsSemanaTrunca = TeAcum.IsSemanaTrunca Or TE.IsSemanaTrunca
                        TeAcum.ClavePeriodo = TE.ClavePeriodo
                        TeAcum.Semana = TE.Semana
                        ' Only a newly created accumulator is added, so each group appears once in
                        ' ColConcepTe.
                        If Not (TE.Semana = SemanaCompara) Then ColConcepTe.Add(TeAcum)
                        SemanaCompara = TE.Semana
                    Next


                    SemanaCompara = 0

                    ' The exempt base is the daily UMA when item 10 is flagged Exento_UMA and the
                    ' daily minimum salary parameter otherwise; that one choice sets the cap for
                    ' holiday, rest-day and fixed overtime too.
                    Dim DIAK As Double = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    Dim valHoraExTrunc As Double = 0
                    For Each HE As CLS_TIEMPoEXTRA In ColConcepTe
                        ' The cap is reset to five times the base at the start of every week, e.g.
                        ' 500 for a base of 100, and each exempt amount below draws it down.
                        valHoraExTrunc = DIAK * 5       'Monto Exento dias Festivo

                        ' ExDoblesAnt starts over only when the week changes, and SemanaCompara is
                        ' updated only for weeks that are not truncated.
                        If HE.Semana <> SemanaCompara Then
                            ExDoblesAnt = 0
                        End If

                        S = c
                        Se = 9
                        ' Actual hours up to 9 are doubles and the excess is triples; e.g. 12
                        ' hours give 9 doubles and 3 triples, while 5 hours give 5 doubles and
                        ' none.
                        HE.HorasExtraDobles += IIf(HE.HorasExtraActuales >= Se, Se, HE.HorasExtraActuales)
                        HE.HorasExtraTriples += IIf(HE.HorasExtraActuales >= Se, HE.HorasExtraActuales - Se, 0)
                        '------------------- CALCULO CORRESPONDIENTE PARA LAS DOS CEROS / PARA NOMINAS 01 y 02---------------------------------
                        'no se calcula el ciclo si es semana truncada
                        If Not HE.IsSemanaTrunca Then
                            rDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HE.HorasExtraDobles, 0, CInt(S), ExDoblesAnt, .Item("10").Exento_UMA)
                            .Item("10").Cap1 += HE.HorasExtraDobles : .Item("10").Total += rDobles(0)

                            ExDoblesAnt += rDobles(3)

                            rExento = rDobles(1)
                            ' If this week's double exempt amount reaches the remaining cap,
                            ' exactly the cap becomes exempt and nothing is left for later types;
                            ' with cap 500 and rExento 700, 500 is exempt. This branch adds
                            ' nothing to PGR1.
                            If (rExento >= valHoraExTrunc) Then
                                .Item("EX10").Total += valHoraExTrunc
                                .Item("10").Exento += valHoraExTrunc
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                valHoraExTrunc = 0
                            ElseIf (.Item("10").Total > 0) Then
                                .Item("EX10").Total += rDobles(1)
                                .Item("PGR1").Total += rDobles(2)

                                .Item("10").Exento += rDobles(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                valHoraExTrunc -= rDobles(1)
                                valHoraExTrunc = IIf(valHoraExTrunc <= 0, 0, valHoraExTrunc)
                            End If

                            ' Triple hours have no exempt part: Exento is set rather than added,
                            ' and Gravado is recomputed from the running Total.
                            rTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HE.HorasExtraTriples)
                            .Item("11").Cap1 += HE.HorasExtraTriples : .Item("11").Total += rTriples(0)
                            .Item("PGR1").Total += rTriples(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            ' Holiday pay passes item 17's own Exento_UMA flag to the call while
                            ' still drawing on the cap computed from item 10's flag.
                            rFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HE.FestivoActual, 0, S, ExDoblesAnt, .Item("17").Exento_UMA)
                            .Item("17").Cap1 += HE.FestivoActual : .Item("17").Total += rFestivo(0)
                            ExDoblesAnt += rFestivo(3)

                            rExento = rFestivo(1)
                            ' There are three cases for the cap. If the exempt amount covers what
                            ' is left, the rest of the cap is used and drops to 0. If it is
                            ' smaller, all of it is exempt and the cap shrinks. If the cap is
                            ' already spent, nothing more is exempt and the whole holiday total
                            ' stays taxable. Holiday pay adds nothing to PGR1.
                            If rExento >= valHoraExTrunc And valHoraExTrunc > 0 Then
                                .Item("EX17").Total += valHoraExTrunc
                                .Item("17").Exento += valHoraExTrunc
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                valHoraExTrunc = 0
                            ElseIf rExento > 0 And valHoraExTrunc > 0 And rExento < valHoraExTrunc Then
                                .Item("EX17").Total += rFestivo(1)
                                .Item("17").Exento += rFestivo(1)
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                valHoraExTrunc -= rFestivo(1)
                                valHoraExTrunc = IIf(valHoraExTrunc <= 0, 0, valHoraExTrunc)
                            ElseIf .Item("17").Total <> 0 And rExento > 0 Then
                                .Item("EX17").Total += 0
                                .Item("17").Exento += 0
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                valHoraExTrunc = 0
                            End If

                            ' Rest-day pay uses the same three cases as holiday pay; in its last
                            ' case the cap is cleared only when rExento is positive, so a zero
                            ' exempt amount leaves the cap for fixed overtime.
                            rDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, HE.DescansoActuales, 0, S, ExDoblesAnt, .Item("18").Exento_UMA)
                            .Item("18").Cap1 += HE.DescansoActuales : .Item("18").Total += rDescanso(0)
                            ExDoblesAnt += rDescanso(3)

                            rExento = rDescanso(1)
                            If rExento >= valHoraExTrunc And valHoraExTrunc > 0 Then
                                .Item("EX18").Total += valHoraExTrunc
                                .Item("18").Exento += valHoraExTrunc
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                valHoraExTrunc = 0
                            ElseIf rExento > 0 And valHoraExTrunc > 0 And rExento < valHoraExTrunc Then
                                .Item("EX18").Total += rDescanso(1)
                                .Item("18").Exento += rDescanso(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                valHoraExTrunc -= rDescanso(1)
                                valHoraExTrunc = IIf(valHoraExTrunc <= 0, 0, valHoraExTrunc)
                            ElseIf .Item("18").Total <> 0 And rExento >= 0 Then
                                .Item("EX18").Total += 0
                                .Item("18").Exento += 0
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                valHoraExTrunc = IIf(rExento > 0, 0, valHoraExTrunc)
                            End If

                            ' Fixed overtime is paid through item 10C, but its exempt share goes
                            ' into EX10, the same bucket as double overtime, and ExDoblesAnt grows
                            ' by rFijas(1), the exempt value itself.
                            rFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, HE.HorasExtra_fijas, 0, CInt(S), ExDoblesAnt, .Item("10C").Exento_UMA)
                            .Item("10C").Cap1 += HE.HorasExtra_fijas : .Item("10C").Total += rFijas(0)
                            ExDoblesAnt += rFijas(1)

                            rExento = rFijas(1)
                            If rExento >= valHoraExTrunc And valHoraExTrunc > 0 Then
                                .Item("EX10").Total += valHoraExTrunc
                                .Item("10C").Exento += valHoraExTrunc
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                valHoraExTrunc = 0
                            ElseIf rExento > 0 And valHoraExTrunc > 0 And rExento < valHoraExTrunc Then
                                .Item("EX10").Total += rFijas(1)
                                .Item("10C").Exento += rFijas(1)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                valHoraExTrunc -= rFijas(1)
                                valHoraExTrunc = IIf(valHoraExTrunc <= 0, 0, valHoraExTrunc)
                            ' As with holiday and rest day, fixed overtime becomes entirely
                            ' taxable once the cap is used up.
                            ElseIf .Item("10C").Total <> 0 And rExento >= 0 Then
                                .Item("EX10").Total += 0
                                .Item("10C").Exento += 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                valHoraExTrunc = 0
                            End If

                            SemanaCompara = HE.Semana
                        End If
                    Next

                    ' EXEN receives the EX10, EX17 and EX18 totals as they stand after the loop;
                    ' fixed overtime's exempt share arrives through EX10.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total
                End With


            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If

    End Function


    ''' <summary>
    ''' Prices triple overtime at three times the hourly rate, taken as SueldoDiario divided by 8;
    ''' e.g. 400 gives 50 an hour and 150 triple, so 3 hours give 450.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        ' The array holds four values, indexes 0 to 3, all starting at zero; the caller reads
        ' index 0 as the amount and index 2 as the sum for PGR1, while indexes 1 and 3 stay zero.
        Dim rHorasTrip(3) As Double
        Try
            With mTRABAJADOR
                ' Zero or negative hours return all zeros. If an exception is caught, the function
                ' ends without Return and so yields Nothing, which makes the caller's indexing
                ' fail inside its own Try.
                If Horas > 0 Then
                    rHorasTrip(0) = ((.SueldoDiario / 8) * 3) * Horas
                    rHorasTrip(2) = rHorasTrip(0)
                    rHorasTrip(2) = rHorasTrip(0)
                End If
                Return rHorasTrip
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

End Class
