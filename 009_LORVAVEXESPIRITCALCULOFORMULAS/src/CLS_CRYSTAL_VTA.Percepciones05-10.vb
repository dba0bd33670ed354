' Calculates several payroll perception concepts for one worker by reading and writing entries of
' a concept collection keyed by code: pending days (DPEND/05), an exempt amount (06),
' compensations (07, 08, 08A) and the overtime, holiday and rest-day family (10, 11, 17, 18, 10C).
' Each p_ method uses a captured value (Capturado/Cap1) when one is present, otherwise derives the
' amount, then splits the result into Exento and Gravado. Methods 07, 08, 08A and the overtime
' routine add to the running accumulators PGR1 or PGR2, and the overtime routine adds its exempt
' totals into EXEN, so each should run once per calculation. 08A reads concept 31's Total, so
' concept 31 must be computed first. The overtime routine groups time rows by week and shares one
' weekly exemption cap across private helpers that return amount arrays.
Imports s3.Formatos
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02

Partial Public Class CLS_CRYSTAL_VTA
    Implements I_FORMULARIO
    ''' <summary>
    ''' Writes pending days into DPEND and their value into concept 05, using the first source that
    ''' applies: captured days in DPEND priced at SueldoDiario, a captured amount in 05 used as is,
    ''' or, only when Operacion is "N", days derived from the worker's last movement or hire date.
    ''' Both totals are zeroed first, so a captured DPEND or 05 whose Cap1 is zero leaves them at
    ''' zero and the later branches are not tried.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try


            With mCONCEPTOS
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                If .Item("DPEND").Capturado = True Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        ' Cap1 of 05 mirrors the day count while Total holds days times
                        ' SueldoDiario, e.g. 3 days at 250 gives 750.
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                    End If

                ElseIf .Item("05").Capturado = True Then


                    If .Item("05").Cap1 <> 0 Then
                        ' Here Cap1 is taken as an amount, not as days.
                        .Item("05").Total = .Item("05").Cap1
                    End If

                ElseIf Operacion.Trim = "N" Then


                    ' Derivation applies only when nothing was paid in the previous period and the
                    ' last movement is "A" or "R"; the movement date must fall inside the previous
                    ' period's dates, otherwise nothing is set.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then

                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff by DayOfYear counts calendar days between the dates, e.g. a
                            ' movement on the 10th and a period starting on the 16th gives 6
                            ' pending days; a date after the period start gives a negative count,
                            ' which is clamped to 0 below.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            If .Item("DPEND").Total < 0 Then
                                .Item("DPEND").Total = 0
                            End If
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                        End If
                    ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim() = "" Then
                        If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                            If .Item("DPEND").Total < 0 Then
                                .Item("DPEND").Total = 0
                            End If
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                        End If

                    End If

                End If

                ' Concept 05 is reported as fully taxable, with Gravado equal to Total even when
                ' Total stayed 0.
                .Item("05").Exento = 0
                .Item("05").Gravado = (.Item("05").Total - .Item("05").Exento)
            End With
        Catch ex As Exception
            ' The exception is only shown to the user and not rethrown, so callers keep whatever
            ' values were written before the failure; every method here handles errors this way.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Without a capture, Total is not reset and keeps whatever it already held; the whole amount
    ''' is marked exempt with nothing taxable.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("06").Capturado = True Then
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
    ''' A captured Cap1 replaces Total; the resulting Total is added to the PGR1 accumulator and
    ''' reported fully taxable. Because PGR1 is incremented rather than set, running this twice in
    ''' one calculation counts the amount twice.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("07").Capturado = True Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                .Item("PGR1").Total += .Item("07").Total

                .Item("07").Exento = 0
                .Item("07").Gravado = (.Item("07").Total - .Item("07").Exento)

            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as concept 07 for concept 08, feeding the same PGR1 accumulator.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("08").Capturado = True Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                .Item("PGR1").Total += .Item("08").Total

                .Item("08").Exento = 0
                .Item("08").Gravado = (.Item("08").Total - .Item("08").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is reset and LoadKardexBasico is called on the worker before any branch. A capture
    ''' takes precedence; otherwise, for an active worker whose CategoriaFactor is "S", the amount
    ''' is a 16-day base minus concept 31. The result is added to PGR2 and reported fully taxable.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mCONCEPTOS

                With mTRABAJADOR
                    mCONCEPTOS.Item("08A").Total = 0

                    .LoadKardexBasico()

                    If mCONCEPTOS.Item("08A").Capturado = True Then
                        mCONCEPTOS.Item("08A").Total = mCONCEPTOS.Item("08A").Cap1

                    ElseIf mTRABAJADOR.Activo = True And mTRABAJADOR.CategoriaFactor = "S" Then

                        ' The daily base is UMA_Diario when the concept's AplicaUma is "SI", else
                        ' SalarioMinimoDf; e.g. a base of 100 gives 1600, and a concept 31 total
                        ' of 1200 leaves 400. When 31 is zero nothing is set and 08A stays 0; no
                        ' lower bound is applied to the difference.
                        Dim mSUBSIDIO As Double = CDbl(IIf(mCONCEPTOS.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16
                        If mCONCEPTOS.Item("31").Total <> 0 Then
                            mCONCEPTOS.Item("08A").Total = mSUBSIDIO - mCONCEPTOS.Item("31").Total

                        End If

                    End If

                End With
                .Item("PGR2").Total += .Item("08A").Total

                .Item("08A").Exento = 0
                .Item("08A").Gravado = (.Item("08A").Total - .Item("08A").Exento)

            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Prices overtime (10 doubles, 11 triples), holidays (17), worked rest days (18) and fixed
    ''' doubles (10C) week by week. One exemption cap per week is consumed by those concepts in that
    ''' order. Only the totals of 10, EX10 and 11 are reset; the Cap1 values and the totals of 17,
    ''' 18, 10C, EX17, EX18 and EXEN keep their earlier contents and are added to.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' With no time rows the method writes nothing, not even the resets below.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try


            With mPERIODO
                With mCONCEPTOS
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0

                    Dim mDobles() As Double
                    Dim mTriples() As Double
                    Dim mDescanso() As Double

                    Dim ITEMx As CLS_TIEMPoEXTRA
                    Dim ITEMX1 As CLS_TIEMPoEXTRA = Nothing
                    Dim mArreglo As CLS_TIEMPoEXTRA_COLLECTION

                    Dim mAcumExDobles As Double = 0
                    Dim mSumaExentoDobles As Double

                    mArreglo = New CLS_TIEMPoEXTRA_COLLECTION
                    ' mSemanasActual counts input rows, not weeks, and is passed to the helpers as
                    ' nExentos; mSemana_Actual holds the week of the previous row.
                    Dim mSemanasActual As Integer = 0
                    Dim mSemana_Actual As Integer = 0
                    ' Rows are merged into one accumulator per Semana, keyed by the week number as
                    ' text. A new accumulator starts whenever the week differs from the previous
                    ' row's, so merging relies on the rows of one week being adjacent.
                    For Each ITEMx In mCONCEPTOSHrs
                        mSemanasActual += 1
                        If ITEMx.Semana <> mSemana_Actual Then
                            ITEMX1 = New CLS_TIEMPoEXTRA
                            ITEMX1.ClaveConcepto = ITEMx.Semana.ToString
                        Else
                            ITEMX1 = mArreglo.Item(ITEMx.Semana.ToString)
                        End If

                        With ITEMX1
                            .DescansoActuales += ITEMx.DescansoActuales
                            .DescansoAnteriores += ITEMx.DescansoAnteriores
                            .DescansoTotal += ITEMx.DescansoTotal

                            .FestivoActual += ITEMx.FestivoActual
                            .FestivoAnteriores += ITEMx.FestivoAnteriores
                            .FestivoTotal += ITEMx.FestivoTotal

                            .HorasExtraActuales += ITEMx.HorasExtraActuales
                            .HorasExtraAnteriores += ITEMx.HorasExtraAnteriores
                            .HorasExtraTotales += ITEMx.HorasExtraTotales

                            .HorasExtra_fijas += ITEMx.HorasExtra_fijas
                            ' A single truncated row marks the whole week as truncated;
                            ' ClavePeriodo and Semana end up taken from the week's last row.
                            .IsSemanaTrunca = .IsSemanaTrunca Or ITEMx.IsSemanaTrunca

                            .ClavePeriodo = ITEMx.ClavePeriodo
                            .Semana = ITEMx.Semana
                        End With
                        ' Only newly created accumulators are added; later rows of the same week
                        ' are summed into the object already stored.
                        If ITEMx.Semana <> mSemana_Actual Then mArreglo.Add(ITEMX1)
                        mSemana_Actual = ITEMx.Semana
                    Next

                    mSemana_Actual = 0
                    Dim mExDiarios As Double
                    Dim nSemana As Integer
                    ' Daily base for the exemption limits: UMA_Diario when concept 10 is flagged
                    ' Exento_UMA, otherwise SalarioMinimoDf.
                    mExDiarios = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    For Each ITEMx In mArreglo
                        nSemana = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        ' Weekly cap shared by 10, 17, 18 and 10C: the daily base times 10 for
                        ' periods whose category starts with "Q", else times 5, e.g. a base of 100
                        ' gives 500 for a weekly period. It is declared inside the loop, so it
                        ' restarts for each week.
                        Dim mExTripleD As Double = mExDiarios * nSemana


                        ' The running exempt total restarts when this week differs from the last
                        ' non-truncated week processed.
                        If ITEMx.Semana <> mSemana_Actual Then

                            mAcumExDobles = 0

                        End If
                        Dim nExentos As Double = mSemanasActual
                        Dim nNo_ExeDobles As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)

                        ' Hours up to the limit (9, or 18 for "Q" periods) are doubles and the
                        ' rest are triples; e.g. 12 hours in a weekly period give 9 doubles and 3
                        ' triples, while 7 hours give 7 doubles and no triples.
                        ITEMx.HorasExtraDobles += IIf(ITEMx.HorasExtraActuales >= nNo_ExeDobles, nNo_ExeDobles, ITEMx.HorasExtraActuales)
                        ITEMx.HorasExtraTriples += IIf(ITEMx.HorasExtraActuales >= nNo_ExeDobles, ITEMx.HorasExtraActuales - nNo_ExeDobles, 0)

                        ' A truncated week is skipped; weeks skipped here also leave mSemana_Actual
                        ' unchanged.
                        If ITEMx.IsSemanaTrunca = False Then

                            ' The helper returns the amount (0), exempt part (1), taxable part (2)
                            ' and running exempt total (3). Element 3 already includes the
                            ' mAcumExDobles passed in, and it is then added to mAcumExDobles
                            ' again.
                            mDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, ITEMx.HorasExtraDobles, 0, nExentos, mAcumExDobles, .Item("10").Exento_UMA)


                            .Item("10").Cap1 += ITEMx.HorasExtraDobles
                            .Item("10").Total += mDobles(0)
                            mAcumExDobles += mDobles(3)
                            mSumaExentoDobles = mDobles(1)

                            ' If the exempt part reaches the remaining cap, only the cap is
                            ' exempted and the cap is used up. Otherwise the full exempt part is
                            ' exempted, the taxable part goes to PGR1 and the cap shrinks; e.g.
                            ' 450 exempt against a 500 cap leaves 50. PGR1 receives the taxable
                            ' part of the doubles only in this second case.
                            If mSumaExentoDobles >= mExTripleD Then
                                .Item("EX10").Total += mExTripleD
                                .Item("10").Exento += mExTripleD
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                mExTripleD = 0

                            Else
                                .Item("EX10").Total += mDobles(1)
                                .Item("PGR1").Total += mDobles(2)
                                .Item("10").Exento += mDobles(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                mExTripleD -= mDobles(1)
                                mExTripleD = IIf(mExTripleD <= 0, 0, mExTripleD)
                            End If
                            '-- TERMIMA --GRAVADO AL 100 % 
                            mTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, ITEMx.HorasExtraTriples)

                            ' Triples are fully taxable; their amount goes to PGR1, and 11.Exento
                            ' is reset to 0 on each week.
                            .Item("11").Cap1 += ITEMx.HorasExtraTriples
                            .Item("11").Total += mTriples(0)
                            .Item("PGR1").Total += mTriples(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = (.Item("11").Total - .Item("11").Exento)
                            'DIAS FESTIVO.-----  14/06/2019-----------------------
                            mDescanso = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, ITEMx.FestivoActual, 0, nExentos, mAcumExDobles, .Item("17").Exento_UMA)
                            ' Holiday pay takes element 1 of SUB_FESTIVO_'s result as its exempt
                            ' candidate and adds element 3 to the running exempt total.
                            .Item("17").Cap1 += ITEMx.FestivoActual
                            .Item("17").Total += mDescanso(0)
                            mAcumExDobles += mDescanso(3)
                            mSumaExentoDobles = mDescanso(1)
                            ' For a week with cap left and any holiday pay, the full exempt
                            ' candidate is exempted even if it exceeds the remaining cap, and the
                            ' cap is then clamped at 0. With no cap left, the holiday pay stays
                            ' taxable and the cap is set to 0.
                            If mSumaExentoDobles >= mExTripleD Or (mExTripleD > 0 And .Item("17").Total <> 0 And ITEMx.FestivoActual > 0) Then
                                If mExTripleD > 0 Then
                                    .Item("EX17").Total += mDescanso(1)

                                    .Item("17").Exento += mDescanso(1)
                                    .Item("17").Gravado = (.Item("17").Total - .Item("17").Exento)
                                    mExTripleD -= mDescanso(1)
                                    mExTripleD = IIf(mExTripleD <= 0, 0, mExTripleD)
                                ElseIf .Item("17").Total <> 0 And mSumaExentoDobles > 0 Then
                                    .Item("EX17").Total += 0
                                    .Item("17").Exento += 0
                                    .Item("17").Gravado = (.Item("17").Total - .Item("17").Exento)
                                    mExTripleD = 0
                                End If
                            Else
                                ' Below the cap, the exempt candidate is applied and subtracted
                                ' from the cap; a zero candidate exempts nothing. Gravado of 17 is
                                ' refreshed only inside these branches.
                                If mSumaExentoDobles <> 0 Then
                                    .Item("EX17").Total += mSumaExentoDobles

                                    .Item("17").Exento += mSumaExentoDobles
                                    .Item("17").Gravado = (.Item("17").Total - .Item("17").Exento)
                                    mExTripleD -= mSumaExentoDobles
                                    mExTripleD = IIf(mExTripleD <= 0, 0, mExTripleD)
                                ElseIf .Item("17").Total <> 0 And mSumaExentoDobles > 0 Then
                                    .Item("EX17").Total += 0

                                    .Item("17").Exento += 0
                                    .Item("17").Gravado = (.Item("17").Total - .Item("17").Exento)
                                    mExTripleD = 0
                                End If
                            End If
                            'DESCANSO TRABAJADO.-----  14/06/2019-----------------------
                            mDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, ITEMx.DescansoActuales, 0, nExentos, mAcumExDobles, .Item("18").Exento_UMA)
                            ' Worked rest days compare element 3 of SUB_DESCANSO_'s result against
                            ' the cap but exempt element 1 when it is below the cap. Reaching the
                            ' cap exempts only what remains of it, and with no cap left the pay
                            ' stays fully taxable.
                            .Item("18").Cap1 += ITEMx.DescansoActuales
                            .Item("18").Total += mDescanso(0)
                            mAcumExDobles += mDescanso(3)
                            mSumaExentoDobles = mDescanso(3)
                            If mSumaExentoDobles >= mExTripleD And mExTripleD > 0 Then
                                .Item("EX18").Total += mExTripleD ' REEMPLAZADO POR EL MONTO A NO GRAVAR restante 

                                .Item("18").Exento += mExTripleD
                                .Item("18").Gravado = (.Item("18").Total - .Item("18").Exento)
                                mExTripleD = 0
                            ElseIf mSumaExentoDobles > 0 And mExTripleD > 0 And mSumaExentoDobles < mExTripleD Then
                                .Item("EX18").Total += mDescanso(1)
                                .Item("18").Exento += mDescanso(1)
                                .Item("18").Gravado = (.Item("18").Total - .Item("18").Exento)
                                mExTripleD -= mDescanso(1)
                                mExTripleD = IIf(mExTripleD <= 0, 0, mExTripleD)
                            ElseIf .Item("18").Total <> 0 And mSumaExentoDobles >= 0 Then
                                .Item("EX18").Total += 0
                                .Item("18").Exento += 0
                                .Item("18").Gravado = (.Item("18").Total - .Item("18").Exento)
                                mExTripleD = 0
                            End If
                            'TERMINA  5 salarios DESCANSOS.-----  14/06/2019----------------------

                            'DOBLES FIJAS.-----  14/06/2019-----------------------
                            mDobles = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, ITEMx.HorasExtra_fijas, 0, nExentos, mAcumExDobles, .Item("10C").Exento_UMA)

                            ' Fixed doubles add element 1, not element 3, to the running total.
                            ' Their exemption is posted to EX10, which is shared with concept 10,
                            ' and follows the same three cases as rest days.
                            .Item("10C").Cap1 += ITEMx.HorasExtra_fijas
                            .Item("10C").Total += mDobles(0)
                            mAcumExDobles += mDobles(1)
                            mSumaExentoDobles = mDobles(1)

                            If mSumaExentoDobles >= mExTripleD And mExTripleD > 0 Then
                                .Item("EX10").Total += mExTripleD
                                .Item("10C").Exento += mExTripleD
                                .Item("10C").Gravado = (.Item("10C").Total - .Item("10C").Exento)
                                mExTripleD = 0
                            ElseIf mSumaExentoDobles > 0 And mExTripleD > 0 And mSumaExentoDobles < mExTripleD Then
                                .Item("EX10").Total += mDobles(1)
                                .Item("10C").Exento += mDobles(1)
                                .Item("10C").Gravado = (.Item("10C").Total - .Item("10C").Exento)
                                mExTripleD -= mDobles(1)
                                mExTripleD = IIf(mExTripleD <= 0, 0, mExTripleD)
                            ElseIf .Item("10C").Total <> 0 And mSumaExentoDobles >= 0 Then
                                .Item("EX10").Total += 0
                                .Item("10C").Exento += 0
                                .Item("10C").Gravado = (.Item("10C").Total - .Item("10C").Exento)
                                mExTripleD = 0
                            End If
                            'TERMINA.-----  14/06/2019-----------------------

                            mSemana_Actual = ITEMx.Semana

                        End If


                    Next
                    'Total de horas extras exentas
                    .Item("EXEN").Total += .Item("EX10").Total
                    ' EXEN receives EX10, EX17 and EX18 as they stand after the loop. EX17 and
                    ' EX18 are not reset by this method, so their earlier contents are included.
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total


                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices triple overtime at three times an hourly rate of SueldoDiario over 8; e.g. 400 daily
    ''' and 3 hours give 450. The amount is returned in element 0 and again in element 2 as fully
    ''' taxable, with elements 1 and 3 left at 0. Zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Try

            With mTRABAJADOR
                Dim mImporte(3) As Double
                If Horas > 0 Then
                    mImporte(0) = ((.SueldoDiario / 8) * 3) * Horas
                    mImporte(2) = mImporte(0)
                    mImporte(2) = mImporte(0)
                End If
                Return mImporte
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Prices double overtime at twice SueldoDiario over 8 per hour and splits it against a cap of
    ''' the daily base (UMA or SalarioMinimoDf) times 5, or times 10 for "Q" periods. A worker at or
    ''' below SalarioMinimoDf has the whole amount exempt; otherwise half is exempt, up to the cap.
    ''' Element 3 then becomes AcumEx plus this exemption, limited to the cap, and element 1 is cut
    ''' to what the cap still allows.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try


            With mTRABAJADOR
                With mPERIODO

                    Dim mImporte(4) As Double
                    Dim mUmas As Double, mNumeroSemana As Double, mExtunimano As Double


                    If Horas > 0 Then

                        mUmas = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        mNumeroSemana = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)
                        mExtunimano = mUmas * mNumeroSemana
                        ' E.g. SueldoDiario 400 and 9 hours give 900; half is 450, which is within
                        ' a 500 cap, so 450 is exempt and 450 taxable.
                        mImporte(0) = ((mTRABAJADOR.SueldoDiario / 8) * 2) * Horas
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            mImporte(1) = mImporte(0)
                            mImporte(3) = mImporte(0)
                        Else
                            'menor a 2 dobles.
                            If mImporte(0) / 2 <= mExtunimano Then
                                mImporte(1) = mImporte(0) / 2
                                mImporte(2) = mImporte(0) / 2
                                mImporte(3) = mImporte(0) / 2
                            Else
                                mImporte(1) = mExtunimano
                                mImporte(2) = mImporte(0) - mExtunimano
                                mImporte(3) = mExtunimano
                            End If
                        End If

                        ' With AcumEx 300 and a new exemption of 450 against a 500 cap, element 1
                        ' becomes 200 and element 3 becomes 500; element 2 is not recalculated
                        ' here.
                        If AcumEx + mImporte(3) > mExtunimano Then
                            mImporte(1) = mExtunimano - AcumEx
                            If mImporte(1) < 0 Then
                                mImporte(1) = 0
                            End If
                            mImporte(3) = mExtunimano
                        Else
                            mImporte(3) = AcumEx + mImporte(3)
                        End If
                    End If
                    Return mImporte
                End With
            End With
        Catch ex As Exception
            ' After the message the function returns Nothing, so the caller's indexing of the
            ' result fails and is handled by the caller's own handler.
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices fixed doubles at twice SueldoDiario over 7 per hour against a cap of the daily base
    ''' times 5, whatever the period category; e.g. 350 daily and 2 hours give 200, split 100 exempt
    ''' and 100 taxable. The exemption split matches the doubles helper, but AcumEx is not applied,
    ''' so element 3 is only this call's exemption. Zero hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try

            With mTRABAJADOR

                Dim mImporte(4) As Double
                Dim mUmas As Double, mExtunimano As Double

                If Horas > 0 Then
                    mUmas = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    mExtunimano = mUmas * 5
                    mImporte(0) = ((.SueldoDiario / 7) * 2) * Horas

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mImporte(1) = mImporte(0)
                        mImporte(3) = mImporte(0)

                    Else
                        'menor a 2 dobles.
                        If mImporte(0) / 2 <= mExtunimano Then
                            mImporte(1) = mImporte(0) / 2
                            mImporte(2) = mImporte(0) / 2
                            mImporte(3) = mImporte(0) / 2

                        Else
                            mImporte(1) = mExtunimano
                            mImporte(2) = mImporte(0) - mExtunimano
                            mImporte(3) = mExtunimano
                        End If
                    End If

                End If
                Return mImporte

            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function

End Class
