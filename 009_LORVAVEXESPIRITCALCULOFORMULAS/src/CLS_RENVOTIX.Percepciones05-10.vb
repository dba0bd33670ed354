' Computes a set of payroll perception concepts for one worker by reading and writing entries of
' the shared concept collection, which is keyed by concept code. Most methods first reset a
' concept or take its captured value (Capturado/Cap1), then set Total, Exento and Gravado. Several
' also add into accumulator entries such as PGR1, PGR2 and EXEN, so the order of calls matters.
' The overtime method groups time records by week and sends each week's hours through private
' helpers that return a Double array of amount, exempt, taxable and running weekly exempt. It
' spends one weekly exempt cap across doubles, holidays, rest days and fixed overtime, and any
' error is shown in a message box.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_RENVOTIX
    Implements I_FORMULARIO

    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try

            ' Totals are zeroed first, so when no branch below assigns them, both concepts end at
            ' zero instead of keeping values from an earlier run.
            With mCONCEPTOS
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                ' Captured DPEND days win: they are copied into 05's Cap1 and priced at the daily
                ' salary, so 3 days at SueldoDiario 400 give a 05 Total of 1200. If DPEND is
                ' captured with Cap1 0, nothing is set and a captured 05 is ignored.
                If .Item("DPEND").Capturado = True Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ' A captured 05 is taken directly as a money amount, not as days.
                ElseIf .Item("05").Capturado = True Then
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                Else

                    ' The automatic calculation runs only for Operacion "N" and only for a worker
                    ' with no perception in the previous period.
                    If Operacion.Trim = "N" Then
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then

                            ' A worker whose last movement is A or R is paid the days from that
                            ' movement date to the start of the current period, but only if the
                            ' movement fell inside the previous period's date range.
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                                ' DateDiff with DayOfYear counts calendar days between the dates.
                                ' For example, a movement on the 10th and a period starting on the
                                ' 16th give 6 days. A result below zero is clamped to 0 on the
                                ' next line.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                            End If
                        ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then

                            ' This branch covers a blank last movement and uses the hire date the
                            ' same way, again only when it lies within the previous period.
                            If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        End If

                    End If

                End If

                ' Concept 05 is wholly taxable whichever branch ran, because Exento is forced to 0
                ' and Gravado becomes the full Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With


        Catch ex As Exception
            ' On error the concepts keep whatever was assigned before the failing step.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try

    End Function
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                ' If 06 is not captured, its Total stays as it was on entry, since this method
                ' never resets it.
                If .Item("06").Capturado = True Then .Item("06").Total = .Item("06").Cap1

                ' The whole amount is exempt and nothing is taxable.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("07").Capturado = True Then .Item("07").Total = .Item("07").Cap1
                ' PGR1 is only added to here, so calling this method twice in one calculation
                ' counts 07 twice.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try

    End Function

    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("08").Capturado = True Then .Item("08").Total = .Item("08").Cap1
                ' Same accumulation as 07. Concept 08 also feeds PGR1 and is fully taxable.
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try

    End Function
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                ' All three fields are reset, so a worker who fails the checks below ends with 08A
                ' at zero.
                .Item("08A").Total = 0
                .Item("08A").Exento = 0
                .Item("08A").Gravado = 0
                ' The kardex is loaded before Activo and CategoriaFactor are read below.
                mTRABAJADOR.LoadKardexBasico()

                If .Item("08A").Capturado = True Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    If mTRABAJADOR.Activo = True Then
                        If mTRABAJADOR.CategoriaFactor <> "C" Then
                            ' The base is UMA_Diario when the concept's AplicaUma is "SI",
                            ' otherwise SalarioMinimoDf, and it is multiplied by 50 on the next
                            ' line.
                            Dim ValorSalario As Double = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ValorSalario = ValorSalario * 50
                            ' The compensation is the gap between 50 times the base and concept
                            ' 31's Total. For example, a base of 100 gives 5000, and a 31 Total of
                            ' 3200 leaves 1800. It goes negative if 31 exceeds the target, and it
                            ' depends on 31 already being computed in this run.
                            If .Item("31").Total <> 0 Then
                                .Item("08A").Total = ValorSalario - .Item("31").Total
                            End If
                        End If
                    End If
                End If
                ' The result, including a zero, is added to PGR2 and is fully taxable.
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try

    End Function

    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' When the time collection is Nothing, the method does nothing at all, so 10, EX10 and 11
        ' keep their prior values.
        If Not mCONCEPTOSHrs Is Nothing Then
            Try
                With mPERIODO
                    With mCONCEPTOS
                        ' Only these three Totals are reset. Cap1 and the 17, 18, 10C, EX17 and
                        ' EX18 entries are accumulated below with += and start from whatever they
                        ' held on entry.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0

                        Dim Semana As Integer
                        Dim InstanteNEX As CLS_TIEMPoEXTRA
                        Dim DesTiem As CLS_TIEMPoEXTRA
                        Dim SemanaAcumDobles As Double = 0
                        Dim HorasExentos As Double = 0
                        Dim Exentos As Double = 0
                        Dim ListHorasExt As CLS_TIEMPoEXTRA_COLLECTION

                        ListHorasExt = New CLS_TIEMPoEXTRA_COLLECTION


                        Dim Registros As Integer = 0
                        ' Consecutive records with the same Semana are summed into one object
                        ' keyed by the week number as text. A week that reappears after a
                        ' different week starts a fresh object instead of rejoining the earlier
                        ' one.
                        For Each InstanteNEX In mCONCEPTOSHrs
                            ' Registros counts raw records, not weeks, and this count is what is
                            ' later passed as HorasExentos.
                            Registros += 1
                            If InstanteNEX.Semana <> Semana Then
                                DesTiem = New CLS_TIEMPoEXTRA With {.ClaveConcepto = InstanteNEX.Semana.ToString}
                            Else
                                DesTiem = ListHorasExt.Item(InstanteNEX.Semana.ToString)
                            End If
                            DesTiem.DescansoActuales += InstanteNEX.DescansoActuales
                            DesTiem.DescansoAnteriores += InstanteNEX.DescansoAnteriores
                            DesTiem.DescansoTotal += InstanteNEX.DescansoTotal
                            DesTiem.FestivoActual += InstanteNEX.FestivoActual
                            DesTiem.FestivoAnteriores += InstanteNEX.FestivoAnteriores
                            DesTiem.FestivoTotal += InstanteNEX.FestivoTotal
                            DesTiem.HorasExtraActuales += InstanteNEX.HorasExtraActuales
                            DesTiem.HorasExtraAnteriores += InstanteNEX.HorasExtraAnteriores
                            DesTiem.HorasExtraTotales += InstanteNEX.HorasExtraTotales
                            DesTiem.HorasExtra_fijas += InstanteNEX.HorasExtra_fijas
                            ' A week counts as truncated if any of its records is truncated.
                            DesTiem.IsSemanaTrunca = DesTiem.IsSemanaTrunca Or InstanteNEX.IsSemanaTrunca
                            DesTiem.ClavePeriodo = InstanteNEX.ClavePeriodo
                            DesTiem.Semana = InstanteNEX.Semana
                            ' The object is added only when its week first appears. Later records
                            ' of the same week update that same object through the lookup above.
                            If InstanteNEX.Semana <> Semana Then ListHorasExt.Add(DesTiem)
                            Semana = InstanteNEX.Semana
                        Next
                        Semana = 0
                        Dim Exentas As Integer = 0
                        Dim ValorSalario As Double
                        ValorSalario = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        For Each InstanteNEX In ListHorasExt
                            ' The exempt cap is refilled for every grouped week: 10 times the base
                            ' when the period category starts with "Q", otherwise 5. For example,
                            ' a base of 100 outside "Q" gives 500 per week.
                            Exentas = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            Exentos = ValorSalario * Exentas
                            ' SemanaAcumDobles, the running exempt figure passed to the helpers,
                            ' restarts when the week changes. Semana is updated only at the end of
                            ' a non-truncated week.
                            If InstanteNEX.Semana <> Semana Then
                                SemanaAcumDobles = 0
                            End If
                            HorasExentos = Registros
                            Dim TotalGrav As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)

                            ' Actual hours are split with the first TotalGrav hours as doubles and
                            ' the rest as triples. For example, 12 hours outside "Q" give 9
                            ' doubles and 3 triples.
                            InstanteNEX.HorasExtraDobles += IIf(InstanteNEX.HorasExtraActuales >= TotalGrav, TotalGrav, InstanteNEX.HorasExtraActuales)
                            InstanteNEX.HorasExtraTriples += IIf(InstanteNEX.HorasExtraActuales >= TotalGrav, InstanteNEX.HorasExtraActuales - TotalGrav, 0)
                            ' Truncated weeks are skipped entirely, so none of their hours are
                            ' priced here.
                            If InstanteNEX.IsSemanaTrunca = False Then
                                Dim LineasHE() As Double = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, InstanteNEX.HorasExtraDobles, 0, HorasExentos, SemanaAcumDobles, .Item("10").Exento_UMA)
                                .Item("10").Cap1 += InstanteNEX.HorasExtraDobles
                                .Item("10").Total += LineasHE(0)
                                SemanaAcumDobles += LineasHE(3)
                                Dim ExentosMonto As Double = LineasHE(1)
                                ' When the helper's exempt amount reaches the remaining cap, only
                                ' the cap is exempted and the cap is used up. Otherwise the full
                                ' exempt part is exempted, the taxable part goes to PGR1, and the
                                ' cap shrinks by the exempt amount.
                                If ExentosMonto >= Exentos Then
                                    .Item("EX10").Total += Exentos
                                    .Item("10").Exento += Exentos
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    Exentos = 0
                                Else
                                    .Item("EX10").Total += LineasHE(1)
                                    .Item("PGR1").Total += LineasHE(2)
                                    .Item("10").Exento += LineasHE(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    Exentos -= LineasHE(1)
                                    Exentos = IIf(Exentos <= 0, 0, Exentos)
                                End If

                                ' Triple hours carry no exempt share. Their full amount is taxable
                                ' and is added to PGR1.
                                LineasHE = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, InstanteNEX.HorasExtraTriples)
                                .Item("11").Cap1 += InstanteNEX.HorasExtraTriples
                                .Item("11").Total += LineasHE(0)
                                .Item("PGR1").Total += LineasHE(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                '=========*** Festivo ***=====================
                                LineasHE = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, InstanteNEX.FestivoActual, 0, HorasExentos, SemanaAcumDobles, .Item("17").Exento_UMA)
                                .Item("17").Cap1 += InstanteNEX.FestivoActual
                                .Item("17").Total += LineasHE(0)
                                SemanaAcumDobles += LineasHE(3)
                                Dim evaExentos As Double = LineasHE(1)
                                ' And binds tighter than Or, so this holds when evaExentos >=
                                ' Exentos, or when cap remains with a nonzero 17 Total and holiday
                                ' hours. With cap left, the smaller of exempt and cap is exempted.
                                ' For example, a cap of 200 against 300 exempt gives 200, and the
                                ' cap then drops to zero.
                                If (evaExentos >= Exentos) Or (Exentos > 0) And (Not .Item("17").Total = 0) And (InstanteNEX.FestivoActual > 0) Then
                                    If Exentos > 0 Then
                                        .Item("EX17").Total += Math.Min(LineasHE(1), Exentos)
                                        .Item("17").Exento += Math.Min(LineasHE(1), Exentos)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        Exentos = 0
                                    ElseIf (Not .Item("17").Total = 0) And (evaExentos > 0) Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        Exentos = 0
                                    End If
                                ElseIf Not evaExentos = 0 Then
                                    ' This branch is reached when the first test fails with a
                                    ' nonzero holiday exempt amount. That whole amount is exempted
                                    ' and taken from the cap.
                                    .Item("EX17").Total += evaExentos
                                    .Item("17").Exento += evaExentos
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    Exentos -= evaExentos
                                    Exentos = IIf(Exentos <= 0, 0, Exentos)
                                ElseIf (Not .Item("17").Total = 0) And (evaExentos > 0) Then
                                    .Item("EX17").Total += 0
                                    .Item("17").Exento += 0
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    Exentos = 0
                                End If


                                'El descanso
                                LineasHE = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, InstanteNEX.DescansoActuales, 0, HorasExentos, SemanaAcumDobles, .Item("18").Exento_UMA)

                                .Item("18").Cap1 += InstanteNEX.DescansoActuales
                                .Item("18").Total += LineasHE(0)
                                SemanaAcumDobles += LineasHE(3)
                                ' For rest days the test compares the helper's running figure
                                ' LineasHE(3) to the cap, while the amount exempted is either the
                                ' remaining cap or LineasHE(1).
                                evaExentos = LineasHE(3)
                                If (evaExentos >= Exentos) And (Exentos > 0) Then
                                    .Item("EX18").Total += Exentos
                                    .Item("18").Exento += Exentos
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    Exentos = 0
                                ElseIf (evaExentos > 0) And (Exentos > 0) And (evaExentos < Exentos) Then
                                    .Item("EX18").Total += LineasHE(1)
                                    .Item("18").Exento += LineasHE(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    Exentos -= LineasHE(1)
                                    Exentos = IIf(Exentos <= 0, 0, Exentos)
                                ElseIf (Not .Item("18").Total = 0) And (evaExentos >= 0) Then
                                    ' When neither exempt case applies but a rest-day amount
                                    ' exists, it stays fully taxable and the remaining cap is
                                    ' dropped to zero.
                                    .Item("EX18").Total += 0
                                    .Item("18").Exento += 0
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    Exentos = 0
                                End If


                                ' Fixed overtime exemptions are booked into EX10 rather than a
                                ' separate exempt concept. The exempt amount LineasHE(1) is also
                                ' what advances SemanaAcumDobles.
                                LineasHE = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, InstanteNEX.HorasExtra_fijas, 0, HorasExentos, SemanaAcumDobles, .Item("10C").Exento_UMA)
                                .Item("10C").Cap1 += InstanteNEX.HorasExtra_fijas
                                .Item("10C").Total += LineasHE(0)
                                SemanaAcumDobles += LineasHE(1)
                                evaExentos = LineasHE(1)
                                If (evaExentos >= Exentos) And (Exentos > 0) Then
                                    .Item("EX10").Total += Exentos
                                    .Item("10C").Exento += Exentos
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    Exentos = 0
                                ElseIf (evaExentos > 0) And (Exentos > 0) And (evaExentos < Exentos) Then
                                    .Item("EX10").Total += LineasHE(1)
                                    .Item("10C").Exento += LineasHE(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    Exentos -= LineasHE(1)
                                    Exentos = IIf(Exentos <= 0, 0, Exentos)
                                ElseIf (Not .Item("10C").Total = 0) And (evaExentos >= 0) Then
                                    .Item("EX10").Total += 0
                                    .Item("10C").Exento += 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    Exentos = 0
                                End If
                                Semana = InstanteNEX.Semana
                            End If
                        Next
                        ' EXEN gathers the three exempt accumulators. EX17 and EX18 are not reset
                        ' in this method, so their values on entry are included.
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
    ''' Returns four values with only [0] and [2] filled, both equal to SueldoDiario/8 times 3 times
    ''' hours, so 2 hours at 400 daily give 300. Zero or negative hours leave all zeros, and on
    ''' error the function returns Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim Lineas(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then


                    Lineas(0) = (.SueldoDiario / 8) * 3 * Horas
                    Lineas(2) = Lineas(0)

                    Lineas(2) = Lineas(0)

                End If
            End With


            Return Lineas
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' The amount is SueldoDiario/8 times 2 times hours. The array has five slots, of which [0]
    ''' total, [1] exempt, [2] taxable and [3] running weekly exempt are set, and it is returned as
    ''' Nothing on error.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Lineas(4) As Double

        Try
            With mTRABAJADOR
                If Horas > 0 Then

                    Dim ValorSalario As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim nExentas As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                    Dim ValorEx As Double = ValorSalario * nExentas
                    Lineas(0) = (.SueldoDiario / 8) * 2 * Horas

                    ' At or below SalarioMinimoDf the whole amount is exempt and [2] stays 0.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Lineas(1) = Lineas(0)
                        Lineas(3) = Lineas(0)
                    ElseIf (Lineas(0) / 2 <= ValorEx) Then
                        Lineas(1) = Lineas(0) / 2
                        Lineas(2) = Lineas(0) / 2
                        Lineas(3) = Lineas(0) / 2
                    Else
                        Lineas(1) = ValorEx
                        Lineas(2) = Lineas(0) - ValorEx
                        Lineas(3) = ValorEx
                    End If
                    'Toma en cuenta los acumulados de la semana
                    '0:11:Monto Total
                    '1:12:Exento
                    '2:13 Gravado
                    '3:14Campo instancia
                    If AcumEx + Lineas(3) > ValorEx Then
                        ' The weekly running total caps the exempt part. For example, with AcumEx
                        ' 400, a new 150 and ValorEx 500, only 100 is exempt and [3] becomes 500.
                        ' Below the cap, [3] simply becomes AcumEx plus this call's exempt amount.
                        Lineas(1) = ValorEx - AcumEx
                        If Lineas(1) < 0 Then
                            Lineas(1) = 0
                        End If
                        Lineas(3) = ValorEx
                    Else
                        Lineas(3) = AcumEx + Lineas(3)
                    End If
                End If
            End With


            Return Lineas
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices hours at SueldoDiario/7 times 2, so 2 hours at 350 daily give 200. The cap is always
    ''' 5 times the base whatever the category, and AcumEx is not applied, so [3] holds only this
    ''' call's exempt amount.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Lineas(4) As Double


        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    'esta opcion se usa para trabajadores que perciben horas extra de manera ordinaria
                    'ejemplo: seguridad
                    'son horas extras dobles
                    Dim ValorSalario As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim ValorEx As Double = ValorSalario * 5
                    Lineas(0) = (.SueldoDiario / 7) * 2 * Horas

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Lineas(1) = Lineas(0)
                        Lineas(3) = Lineas(0)
                    ElseIf (Lineas(0) / 2 <= ValorEx) Then
                        Lineas(1) = Lineas(0) / 2
                        Lineas(2) = Lineas(0) / 2
                        Lineas(3) = Lineas(0) / 2
                    Else
                        Lineas(1) = ValorEx
                        Lineas(2) = Lineas(0) - ValorEx
                        Lineas(3) = ValorEx
                    End If

                End If
            End With
            ' Zero or negative hours return all zeros, and an exception returns Nothing.
            Return Lineas
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function

End Class
