' Computes a worker's payroll concept amounts for one period and writes Total, Exento and Gravado
' into items of the shared mCONCEPTOS collection, looked up by string codes such as "05", "10" or
' "PGR1". Each routine first sets or derives a Total, either from a captured Cap1 value or from
' worker and period data, then splits it into exempt and taxable parts. Several routines also add
' into accumulator items (PGR1, PGR2, EXEN) with +=. The overtime routine merges time rows into
' one record per week and splits hours into double and triple time. It then passes one weekly
' exempt budget through the double, festive, rest-day and fixed-hour steps in that order, so each
' step gets only what the earlier ones left. Errors are caught per routine and shown in a message
' box, and values already written stay as they are.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_CIS_506 : Implements I_FORMULARIO

#Region "PERCEPCIONES"


    ' Dias Pendientes',EstadoCuenta
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        ' Resolves pending days in priority order: a captured DPEND day count, then a captured 05
        ' amount, then, for operation "N" only, a count derived from the worker's dates. Concept
        ' 05 then ends up fully taxable.
        Try

            With mCONCEPTOS
                ' Both totals are zeroed first, so the concept pays nothing when no branch
                ' applies, for example when DPEND is captured with Cap1 = 0 or the operation is
                ' not "N".
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
               
                ' With DPEND captured, its Cap1 is a day count: 3 days at a SueldoDiario of 250
                ' gives a 05 total of 750, and 05.Cap1 records the 3 days. Because this is the
                ' first branch of an ElseIf chain, a captured DPEND with Cap1 = 0 skips the other
                ' branches and leaves both totals at zero.
                If .Item("DPEND").Capturado = True Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                End If
                ' Here 05.Cap1 is taken as an amount, not as days, and is copied to Total without
                ' multiplying by the daily wage.
                ElseIf .Item("05").Capturado Then


                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If

                ElseIf Operacion.Trim = "N" Then
                    ' Automatic case: nothing was paid in the previous period, and the last
                    ' movement is "A" or "R" with its date inside that period's range.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff with DayOfYear counts calendar days between the two dates.
                            ' A movement on the 10th and a period starting on the 16th of the same
                            ' month gives 6 days, or 1800 at a daily wage of 300. A date after the
                            ' period start gives a negative count, which the next line clips to 0.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                        End If
                    Else
                        ' Same calculation as above, but counted from the hire date, and used only
                        ' when there is no recorded last movement.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                            If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                            End If
                        End If
                    End If
                End If
                ' No exempt part is applied, so Gravado equals Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = (.Item("05").Total - .Item("05").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses a captured amount when present and otherwise keeps whatever Total the item already
    ''' holds. The whole amount is recorded as exempt and nothing as taxable.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Takes a captured amount if there is one, adds the concept's Total to PGR1, and treats all of
    ''' it as taxable.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If

                ' PGR1 is only added to here and never cleared, so each call adds this total
                ' again.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = (.Item("07").Total - .Item("07").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as concept 07: a captured amount, added into PGR1, fully taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("08").Capturado Then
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
    ''' Pays the difference between a fixed cap and concept 31's total, unless an amount was
    ''' captured. The result is added into PGR2 and is fully taxable.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim t As CLS_TRABAJADORc
            With mCONCEPTOS
                t = mTRABAJADOR
                .Item("08A").Total = 0
                t.LoadKardexBasico()


                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    ' The cap is sixteen times UMA_Diario when the concept's AplicaUma is "SI",
                    ' and sixteen times SalarioMinimoDf otherwise; with a daily value of 100 the
                    ' cap is 1600.
                    Dim uma As Double = CDbl(IIf(mCONCEPTOS.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16
                    ' Concept 31 must already be computed in this run. If its total is 1200 the
                    ' result here is 400, and if it is 0 this concept stays at 0.
                    If (.Item("31").Total) <> 0 Then
                        .Item("08A").Total = (uma - .Item("31").Total)
                    End If
                End If
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = (.Item("08A").Total - .Item("08A").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Groups time-extra rows by week. For each non-truncated week it then pays double, triple,
    ''' festive, rest-day and fixed overtime, with all of them sharing one exempt budget.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim p As CLS_PERIODO
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim co As CLS_TIEMPoEXTRA, rs As CLS_TIEMPoEXTRA
        Dim tr As CLS_TIEMPoEXTRA_COLLECTION
        Dim Resul10(), Resul30(), ResulFes(), ResulDesc(), ResulFijas() As Double
        Dim RealExento As Integer
        Dim nExentos, AcumExentoSemanal As Double
        Dim Semana As Integer
        Dim j As Integer
        Dim Monto10, MontoExento As Double
        ' With no time rows the routine does nothing, not even the resets below, so earlier values
        ' remain.
        If Not mCONCEPTOSHrs Is Nothing Then
            Try
                p = mPERIODO
                C = mCONCEPTOS
                ' Only these three totals are zeroed. The Cap1, Exento and Gravado fields and the
                ' 17, 18, 10C, EX17 and EX18 items are added to with +=, so they must start from
                ' zero before the call.
                C.Item("10").Total = 0
                C.Item("EX10").Total = 0
                C.Item("11").Total = 0
                AcumExentoSemanal = 0
                tr = New CLS_TIEMPoEXTRA_COLLECTION
                j = 0
                ' Merges consecutive rows with the same Semana into one record in tr, summing
                ' hours and days and OR-ing the truncated flag. Only adjacent rows merge, so the
                ' rows should arrive ordered by week. j counts every input row.
                For Each co In mCONCEPTOSHrs

                    j += 1
                    If co.Semana <> Semana Then
                        rs = New CLS_TIEMPoEXTRA
                        ' The week number as text is the same key used to fetch the record back
                        ' when the next row of that week arrives.
                        rs.ClaveConcepto = co.Semana.ToString
                    Else
                        rs = tr.Item(co.Semana.ToString)
                    End If
                    rs.DescansoActuales += co.DescansoActuales
                    rs.DescansoAnteriores += co.DescansoAnteriores
                    rs.DescansoTotal += co.DescansoTotal
                    rs.FestivoActual += co.FestivoActual
                    rs.FestivoAnteriores += co.FestivoAnteriores
                    rs.FestivoTotal += co.FestivoTotal
                    rs.HorasExtraActuales += co.HorasExtraActuales
                    rs.HorasExtraAnteriores += co.HorasExtraAnteriores
                    rs.HorasExtraTotales += co.HorasExtraTotales
                    rs.HorasExtra_fijas += co.HorasExtra_fijas
                    rs.IsSemanaTrunca = rs.IsSemanaTrunca Or co.IsSemanaTrunca
                    rs.ClavePeriodo = co.ClavePeriodo
                    rs.Semana = co.Semana
                    ' A new record is added only after its first row has been summed into it;
                    ' later rows of that week update the same object in place.
                    If co.Semana <> Semana Then tr.Add(rs)
                    Semana = co.Semana
                Next
                Semana = 0
                ' The exempt unit is UMA_Diario or SalarioMinimoDf, chosen by concept 10's
                ' Exento_UMA flag.
                Monto10 = IIf(C.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                For Each co In tr
                    ' The weekly exempt budget is that unit times 10 for a Categoria starting with
                    ' "Q", and times 5 otherwise. With a unit of 100 and a "Q" period the budget
                    ' is 1000, and it is rebuilt for every week record.
                    Dim D As Integer = IIf(Mid(p.Categoria, 1, 1) = "Q", 10, 5)
                    Dim MontoHEsDiario As Double = Monto10 * D
                    ' AcumExentoSemanal restarts when the week changes. Semana is updated only at
                    ' the end of a non-truncated week.
                    If co.Semana <> Semana Then
                        AcumExentoSemanal = 0
                    End If
                    nExentos = j
                    RealExento = 36
                    ' Hours up to 36 are paid as double and any excess as triple: 40 hours gives
                    ' 36 double and 4 triple, while 20 hours gives 20 and 0. The split is added
                    ' onto any values already in the record.
                    co.HorasExtraDobles += IIf(co.HorasExtraActuales >= RealExento, RealExento, co.HorasExtraActuales)
                    co.HorasExtraTriples += IIf(co.HorasExtraActuales >= RealExento, co.HorasExtraActuales - RealExento, 0)

                    ' Truncated weeks are skipped entirely, so none of their hours are paid here.
                    If Not co.IsSemanaTrunca Then

                        ' Result slots: 0 is the amount, 1 its exempt part, 2 its taxable part,
                        ' and 3 the running exempt total for the week.
                        Resul10 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, co.HorasExtraDobles, 0, nExentos, AcumExentoSemanal, C.Item("10").Exento_UMA)
                        C.Item("10").Cap1 += co.HorasExtraDobles
                        C.Item("10").Total += Resul10(0)
                        AcumExentoSemanal += Resul10(3)
                        MontoExento = Resul10(1)
                        ' The exempt part is limited by what remains of the weekly budget. With a
                        ' budget of 1000 and an exempt part of 600, 600 is exempted and 400
                        ' remains; with 1200, only 1000 is exempted and the budget is used up.
                        ' PGR1 receives the taxable slot only on the second branch.
                        If MontoExento >= MontoHEsDiario Then
                            C.Item("EX10").Total += MontoHEsDiario
                            C.Item("10").Exento += MontoHEsDiario
                            ' Gravado is recomputed from the running totals, so after several
                            ' weeks it reflects all of them.
                            C.Item("10").Gravado = C.Item("10").Total - C.Item("10").Exento
                            MontoHEsDiario = 0
                        Else
                            C.Item("EX10").Total += Resul10(1)
                            C.Item("PGR1").Total += Resul10(2)
                            C.Item("10").Exento += Resul10(1)
                            C.Item("10").Gravado = C.Item("10").Total - C.Item("10").Exento
                            MontoHEsDiario -= Resul10(1)
                            MontoHEsDiario = IIf(MontoHEsDiario <= 0, 0, MontoHEsDiario)
                        End If


                        ' Triple hours carry no exemption, and their full amount goes to concept
                        ' 11 and to PGR1.
                        Resul30 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, co.HorasExtraTriples)
                        C.Item("11").Cap1 += co.HorasExtraTriples
                        C.Item("11").Total += Resul30(0)
                        C.Item("PGR1").Total += Resul30(2)
                        C.Item("11").Exento = 0
                        C.Item("11").Gravado = C.Item("11").Total - C.Item("11").Exento


                        ResulFes = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, co.FestivoActual, 0, nExentos, AcumExentoSemanal, C.Item("17").Exento_UMA)
                        C.Item("17").Cap1 += co.FestivoActual
                        C.Item("17").Total += ResulFes(0)
                        AcumExentoSemanal += ResulFes(3)
                        MontoExento = ResulFes(1)
                        ' And binds tighter than Or. This branch therefore runs when the exempt
                        ' part reaches the budget, or when budget remains and there are festive
                        ' days with a non-zero total.
                        If MontoExento >= MontoHEsDiario Or MontoHEsDiario > 0 And C.Item("17").Total <> 0 And co.FestivoActual > 0 Then

                            If MontoHEsDiario > 0 Then
                                ' The amount exempted is the smaller of the festive exempt part
                                ' and the remaining budget. The whole remaining budget is then
                                ' treated as spent.
                                C.Item("EX17").Total += Math.Min(ResulFes(1), MontoHEsDiario)
                                C.Item("17").Exento += Math.Min(ResulFes(1), MontoHEsDiario)
                                C.Item("17").Gravado = C.Item("17").Total - C.Item("17").Exento
                                MontoHEsDiario = 0

                            Else
                                If C.Item("17").Total <> 0 And MontoExento > 0 Then
                                    C.Item("EX17").Total += 0
                                    C.Item("17").Exento += 0
                                    C.Item("17").Gravado = C.Item("17").Total - C.Item("17").Exento
                                    MontoHEsDiario = 0
                                End If

                            End If
                        Else
                            ' Reached when the exempt part is below the budget and the festive
                            ' days or festive total are zero. A non-zero exempt part is then
                            ' credited in full and taken from the budget.
                            If MontoExento <> 0 Then
                                C.Item("EX17").Total += MontoExento
                                C.Item("17").Exento += MontoExento
                                C.Item("17").Gravado = C.Item("17").Total - C.Item("17").Exento
                                MontoHEsDiario -= MontoExento
                                MontoHEsDiario = IIf(MontoHEsDiario <= 0, 0, MontoHEsDiario)
                            Else
                                If C.Item("17").Total <> 0 And MontoExento > 0 Then
                                    C.Item("EX17").Total += 0
                                    C.Item("17").Exento += 0
                                    C.Item("17").Gravado = C.Item("17").Total - C.Item("17").Exento
                                    MontoHEsDiario = 0
                                End If
                            End If
                        End If

                        ' In the rest-day step, the budget comparison uses slot 3 of the result,
                        ' while the amount credited uses slot 1.
                        ResulDesc = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, co.DescansoActuales, 0, nExentos, AcumExentoSemanal, C.Item("18").Exento_UMA)
                        C.Item("18").Cap1 += co.DescansoActuales
                        C.Item("18").Total += ResulDesc(0)
                        AcumExentoSemanal += ResulDesc(3)
                        MontoExento = ResulDesc(3)
                        ' If the compared value covers the remaining budget, the whole remaining
                        ' budget is exempted and spent. If it is smaller, slot 1 is exempted and
                        ' subtracted from the budget.
                        If MontoExento >= MontoHEsDiario And MontoHEsDiario > 0 Then
                            C.Item("EX18").Total += MontoHEsDiario
                            C.Item("18").Exento += MontoHEsDiario
                            C.Item("18").Gravado = C.Item("18").Total - C.Item("18").Exento
                            MontoHEsDiario = 0
                        Else
                            If MontoExento > 0 And MontoHEsDiario > 0 And MontoExento < MontoHEsDiario Then
                                C.Item("EX18").Total += ResulDesc(1)
                                C.Item("18").Exento += ResulDesc(1)
                                C.Item("18").Gravado = C.Item("18").Total - C.Item("18").Exento
                                MontoHEsDiario -= ResulDesc(1)
                                MontoHEsDiario = IIf(MontoHEsDiario <= 0, 0, MontoHEsDiario)
                            Else
                                ' With no budget left nothing more is exempted, so the whole
                                ' rest-day total stays taxable.
                                If C.Item("18").Total <> 0 And MontoExento >= 0 Then
                                    C.Item("EX18").Total += 0
                                    C.Item("18").Exento += 0
                                    C.Item("18").Gravado = C.Item("18").Total - C.Item("18").Exento
                                    MontoHEsDiario = 0
                                End If
                            End If
                        End If

                        'CONCEPTOS FIJOS
                        ResulFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, co.HorasExtra_fijas, 0, nExentos, AcumExentoSemanal, C.Item("10C").Exento_UMA)
                        ' Fixed overtime uses the same budget logic as rest days, but its exempt
                        ' amounts go into EX10, which it shares with concept 10.
                        C.Item("10C").Cap1 += co.HorasExtra_fijas
                        C.Item("10C").Total += ResulFijas(0)
                        AcumExentoSemanal += ResulFijas(1)
                        MontoExento = ResulFijas(1)
                        If MontoExento >= MontoHEsDiario And MontoHEsDiario > 0 Then
                            C.Item("EX10").Total += MontoHEsDiario
                            C.Item("10C").Exento += MontoHEsDiario
                            C.Item("10C").Gravado = C.Item("10C").Total - C.Item("10C").Exento
                            MontoHEsDiario = 0
                        Else
                            If MontoExento > 0 And MontoHEsDiario > 0 And MontoExento < MontoHEsDiario Then
                                C.Item("EX10").Total += ResulFijas(1)
                                C.Item("10C").Exento += ResulFijas(1)
                                C.Item("10C").Gravado = C.Item("10C").Total - C.Item("10C").Exento
                                MontoHEsDiario -= ResulFijas(1)
                                MontoHEsDiario = IIf(MontoHEsDiario <= 0, 0, MontoHEsDiario)
                            Else
                                If C.Item("10C").Total <> 0 And MontoExento >= 0 Then
                                    C.Item("EX10").Total += 0
                                    C.Item("10C").Exento += 0
                                    C.Item("10C").Gravado = C.Item("10C").Total - C.Item("10C").Exento
                                    MontoHEsDiario = 0
                                End If
                            End If
                        End If
                        Semana = co.Semana

                    End If
                Next

                ' All exempt accumulators are added into EXEN with +=, on top of whatever it
                ' already holds.
                C.Item("EXEN").Total += C.Item("EX10").Total
                C.Item("EXEN").Total += C.Item("EX17").Total
                C.Item("EXEN").Total += C.Item("EX18").Total
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If

    End Function

    ''' <summary>
    ''' Pays triple time at SueldoDiario divided by 8, times 3, per hour: a daily wage of 400 gives
    ''' 150 per hour and 600 for 4 hours. Slot 2 mirrors slot 0 as taxable, slots 1 and 3 stay 0,
    ''' and zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim t As CLS_TRABAJADORc
        Dim R(3) As Double
        Try
            t = mTRABAJADOR
            If Horas > 0 Then

                R(0) = (t.SueldoDiario / 8 * 3) * Horas
                R(2) = R(0)
                R(2) = R(0)
            End If
            Return R
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays double time at SueldoDiario / 8 × 2 per hour. It splits the amount into exempt (slot
    ''' 1), taxable (slot 2) and the week's running exempt total (slot 3), capped at a tope of the
    ''' daily unit times 10 for "Q" categories or 5 otherwise.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim t As CLS_TRABAJADORc
        Dim p As CLS_PERIODO
        Dim R(4), ExentoTope As Double
        Try
            t = mTRABAJADOR
            p = mPERIODO
            If Horas > 0 Then
                Dim m As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim MultiExento1 As Double = IIf(Mid(p.Categoria, 1, 1) = "Q", 10, 5)
                ExentoTope = m * MultiExento1
                R(0) = (t.SueldoDiario / 8 * 2) * Horas
                ' At or below SalarioMinimoDf the whole amount is exempt and slot 2 stays 0.
                If t.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    R(1) = R(0)
                    R(3) = R(0)
                Else
                    ' Otherwise half the amount is exempt, up to the tope. With a tope of 1000 and
                    ' 9 hours at a daily wage of 400, the amount is 900, with 450 exempt and 450
                    ' taxable.
                    If R(0) / 2 <= ExentoTope Then
                        R(1) = R(0) / 2
                        R(2) = R(0) / 2
                        R(3) = R(0) / 2
                    Else
                        R(1) = ExentoTope
                        R(2) = R(0) - ExentoTope
                        R(3) = ExentoTope
                    End If
                End If
                ' Applies the weekly cap against what earlier concepts already exempted. With
                ' AcumEx 700 and 450 new, 1150 exceeds 1000, so slot 1 becomes 300 and slot 3
                ' becomes 1000; slot 2 is not changed by this step.
                If AcumEx + R(3) > ExentoTope Then
                    R(1) = ExentoTope - AcumEx
                    If R(1) < 0 Then R(1) = 0
                    R(3) = ExentoTope
                Else
                    R(3) = AcumEx + R(3)
                End If
            End If
            Return R
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Pays fixed overtime at SueldoDiario / 7 × 2 per hour, so 3 hours at a daily wage of 350
    ''' gives 300. The tope is always the daily unit times 5. Unlike the double-time helper, there
    ''' is no step that caps against AcumEx, so slot 3 holds only this amount's exempt part.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim t As CLS_TRABAJADORc
        Dim R(4), ExentoTope As Double
        Try
            t = mTRABAJADOR
            If Horas > 0 Then
                ExentoTope = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5
                R(0) = (t.SueldoDiario / 7 * 2) * Horas
                If t.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    R(1) = R(0)
                    R(3) = R(0)
                Else
                    ' Above the minimum wage, half the amount is exempt up to the tope: 300 gives
                    ' 150 exempt and 150 taxable.
                    If R(0) / 2 <= ExentoTope Then
                        R(1) = R(0) / 2
                        R(2) = R(0) / 2
                        R(3) = R(0) / 2
                    Else
                        R(1) = ExentoTope
                        R(2) = R(0) - ExentoTope
                        R(3) = ExentoTope
                    End If
                End If
            End If

            Return R

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function

#End Region
End Class
