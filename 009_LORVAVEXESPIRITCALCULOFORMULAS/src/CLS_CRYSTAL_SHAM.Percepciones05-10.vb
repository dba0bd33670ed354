' Computes one worker's payroll perceptions inside a concept collection: pending days (05),
' housing refund (06), two compensations (07, 08), a top-up compensation (08A), and an overtime
' block covering concepts 10, 11, 17, 18 and 10C. Each public routine either takes captured values
' or derives amounts from the worker's daily salary and the period. It then writes Total, Exento
' and Gravado on concept items. Some routines also add into the shared accumulators PGR1, PGR2 and
' EXEN, so each must run once per calculation and after any concept it reads, such as 31 for 08A.
' The overtime routine merges time rows by week, prices each week's hours through private helpers
' that return amount arrays, and draws their exempt parts from one weekly exempt cap. Most
' routines show errors in a message box and carry on, but the overtime routine rethrows after
' showing them.
Imports Core = LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports Framework = LORVAVEX.ESPIRIT.FRAMEWORK
Imports OBJETOS = LORVAVEX.ESPIRIT.MOD_OBJETOS
Imports LOGICA = LORVAVEX.ESPIRIT.LOGICA
Imports System.Windows.Forms
Partial Public Class CLS_CRYSTAL_SHAM : Implements I_FORMULARIO
    ''' <summary>
    ''' Works out pending days and their pay as concept 05, with DPEND holding the day count. A
    ''' captured DPEND day count comes first, then a captured 05 amount. Only when neither was
    ''' captured and Operacion is "N" are the days derived from the worker's last movement or hire
    ''' date falling inside the previous period. The whole 05 amount is taxable.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                     ByVal Operacion As String _
                     )


        Try


            With mCONCEPTOS


#Region "DIAS PENDIENTES"
                ' Both totals start at zero so a branch that finds nothing leaves no stale value.
                ' A captured DPEND with a Cap1 of zero therefore yields 0, without falling through
                ' to the 05 or derived branches.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                If .Item("DPEND").Capturado = True Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        ' Days times daily salary, e.g. 3 days at 400 gives 1200, while 05.Cap1
                        ' keeps the day count.
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf .Item("05").Capturado = True Then
                    If .Item("05").Cap1 <> 0 Then
                        ' Here Cap1 is taken as an amount of money rather than days, so it is not
                        ' multiplied by the daily salary.
                        .Item("05").Total = .Item("05").Cap1
                    End If
                ElseIf Operacion.Trim = "N" Then
                    ' Derivation applies only when the worker had no perceptions in the previous
                    ' period and the last movement is A or R; the count then starts from that
                    ' movement's date.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff counts calendar days from the movement date to the current
                            ' period start. E.g. a movement on the 10th and a period starting on
                            ' the 16th gives 6. A movement after the period start gives a negative
                            ' count, which is clamped to zero next.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0

                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                        ' With no last movement recorded, the hire date takes the movement date's
                        ' place under the same previous-period window.
                        If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If

                End If
                ' Exempt is fixed at zero, so Gravado equals the full 05 total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

#End Region
            End With
        Catch ex As Exception
            ' The error is shown and not rethrown, so the caller continues with whatever values
            ' were written before the failure.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' En el reporte se había puesto en el exento, en vez del gravado ver SICO
    ''' </summary>
    Public Function p_06_RembolsoInfonavit( _
                                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                )

      Try


            With mCONCEPTOS
            ' When 06 is not captured, Total is not reset here and keeps the value it already
            ' held.
            If .Item("06").Capturado = True Then
                .Item("06").Total = .Item("06").Cap1
            End If
            ' The whole 06 total is booked as exempt and nothing as taxable.
            .Item("06").Exento = .Item("06").Total
            .Item("06").Gravado = 0

        End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 07 uses its captured amount when captured, otherwise keeps its existing Total. It
    ''' adds that total into PGR1 and books it as fully taxable. Because PGR1 is incremented, a
    ''' second call in the same calculation would count the amount twice.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                              )

        Try
            
            
            With mCONCEPTOS
            If .Item("07").Capturado = True Then
                .Item("07").Total = .Item("07").Cap1
            End If
            .item("PGR1").Total += .Item("07").Total
            .Item("07").Exento = 0
            .Item("07").Gravado = .Item("07").Total - .Item("07").Exento

        End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same flow as p_07_CompensacionRET, applied to concept 08: captured amount or existing Total,
    ''' added into PGR1, fully taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                            )

        Try
            

            With mCONCEPTOS
            If .Item("08").Capturado = True Then
                .Item("08").Total = .Item("08").Cap1
            End If
            .item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento

        End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Computes concept 08A as a top-up. When not captured, it pays the gap between concept 31's
    ''' total and a threshold of sixteen daily base amounts, then adds the result into PGR2. Concept
    ''' 31 must already be computed for this worker, or its zero total leaves 08A at zero.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                      )

        Try
           

            With mCONCEPTOS
                .Item("08A").Total = 0
                With mTRABAJADOR
                    ' LoadKardexBasico runs on the worker before the calculation; nothing below
                    ' reads its results directly.
                    .LoadKardexBasico()
                End With

                Dim SalarioMinimoMensual As Double

                If .Item("08A").Capturado = True Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    ' The daily base is UMA when the concept's AplicaUma is "SI", otherwise
                    ' SalarioMinimoDf; e.g. a base of 200 gives a threshold of 3200.
                    SalarioMinimoMensual = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16
                    ' A zero 31 total is skipped, so no top-up is paid when 31 is empty. E.g. 31
                    ' at 3000 against 3200 gives 08A of 200, while 31 at or above 3200 leaves 08A
                    ' at zero.
                    If .Item("31").Total <> 0 AndAlso .Item("31").Total < SalarioMinimoMensual Then
                        .Item("08A").Total = SalarioMinimoMensual - .Item("31").Total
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
    ''' Prices overtime, holiday and rest-day time for the period. Rows from mCONCEPTOSHrs are
    ''' merged into one group per week. Each non-truncated week then gets double and triple hours,
    ''' holidays (17), rest days (18) and fixed hours (10C) priced by helpers, with exempt parts
    ''' drawn from one weekly cap. Nothing runs when mCONCEPTOSHrs is Nothing.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION _
                                )

        If mCONCEPTOSHrs IsNot Nothing Then
            Try
                With mPERIODO
                    With mCONCEPTOS
#Region "HORAS DOBLES"

                        ' Only these three totals are reset. Cap1, Exento and the 17, 18, 10C,
                        ' EX17 and EX18 values are added onto whatever they held on entry.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0

                        Dim nExentos As Double = 0 ' acumula las horas exentas.
                        Dim Capital As Double
                        Dim tmpSemana As CLS_TIEMPoEXTRA
                        Dim TiempoExtraGrupo As CLS_TIEMPoEXTRA_COLLECTION = New CLS_TIEMPoEXTRA_COLLECTION
                        ' nContador counts input rows, not weeks, and later reaches the helpers'
                        ' nExentos parameter through Capital.
                        Dim nContador As Integer = 0
                        Dim dblHorasDobles As Double()
                        Dim dblHorasTriples() As Double
                        Dim dblFestivo() As Double
                        Dim dblDescanso() As Double
                        Dim dblHorasFijas() As Double
                        Dim Semana As Integer

                        For Each TiempoExtras As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                            nContador += 1
                            ' Grouping relies on rows of one week arriving next to each other. A
                            ' new group starts whenever the week differs from the previous row's
                            ' week; otherwise the group is fetched back by its week key.
                            If TiempoExtras.Semana <> Semana Then 'Inicio de semana
                                tmpSemana = New CLS_TIEMPoEXTRA()
                                tmpSemana.ClaveConcepto = TiempoExtras.Semana.ToString
                            Else
                                tmpSemana = TiempoExtraGrupo.Item(TiempoExtras.Semana.ToString)
                            End If

                            With tmpSemana
                                .DescansoActuales += TiempoExtras.DescansoActuales
                                .DescansoAnteriores += TiempoExtras.DescansoAnteriores
                                .DescansoTotal += TiempoExtras.DescansoTotal

                                .FestivoActual += TiempoExtras.FestivoActual
                                .FestivoAnteriores += TiempoExtras.FestivoAnteriores
                                .FestivoTotal += TiempoExtras.FestivoTotal

                                .HorasExtraActuales += TiempoExtras.HorasExtraActuales
                                .HorasExtraAnteriores += TiempoExtras.HorasExtraAnteriores
                                .HorasExtraTotales += TiempoExtras.HorasExtraTotales
                                .HorasExtra_fijas += TiempoExtras.HorasExtra_fijas
                                ' A week counts as truncated if any of its rows is truncated.
                                .IsSemanaTrunca = .IsSemanaTrunca Or TiempoExtras.IsSemanaTrunca

                                .ClavePeriodo = TiempoExtras.ClavePeriodo
                                .Semana = TiempoExtras.Semana
                            End With

                            ' A new group is added only after its first row's values are summed,
                            ' keyed by the week number set above.
                            If TiempoExtras.Semana <> Semana Then TiempoExtraGrupo.Add(tmpSemana)
                            Semana = TiempoExtras.Semana
                        Next

                        Semana = 0

                        Dim Exento_UMA As Double 'Calcular exento UMA
                        Dim DiasAGravar_Featuring As Integer
                        Dim MontoAGravar As Double

                        ' Daily base for the weekly exempt cap, chosen by concept 10's Exento_UMA
                        ' flag.
                        Exento_UMA = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        For Each Item As CLS_TIEMPoEXTRA In TiempoExtraGrupo
                            ' A period category starting with Q gets 10 days and any other gets 5,
                            ' so with a daily base of 100 the cap is 1000 or 500.
                            DiasAGravar_Featuring = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                            ' MontoAGravar is this week's exempt cap. Doubles, holidays, rest days
                            ' and fixed hours consume it in that order, and once it reaches zero
                            ' the later concepts receive no more exempt amount.
                            MontoAGravar = Exento_UMA * DiasAGravar_Featuring

                            ' nExentos, the running exempt amount passed to the helpers as AcumEx,
                            ' restarts when the week changes; Semana is only updated for
                            ' non-truncated weeks.
                            If Item.Semana <> Semana Then nExentos = 0
                            Capital = nContador
                            ' Hours up to 18 (Q categories) or 9 (others) count as doubles and the
                            ' rest as triples; e.g. 12 hours in a non-Q period give 9 doubles and
                            ' 3 triples.
                            Dim nCuantosexentos As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                            Item.HorasExtraDobles += IIf(Item.HorasExtraActuales >= nCuantosexentos, nCuantosexentos, Item.HorasExtraActuales)
                            Item.HorasExtraTriples += IIf(Item.HorasExtraActuales >= nCuantosexentos, Item.HorasExtraActuales - nCuantosexentos, 0)


                            ' This tests the current group's own flag.
                            If Item.IsSemanaTrunca = False Then
                                ' By position, Capital fills the helper's nExentos parameter and
                                ' the local nExentos fills AcumEx. The result holds amount,
                                ' exempt, taxable and running exempt total in elements 0 to 3.
                                dblHorasDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, _
                                                   Item.HorasExtraDobles, _
                                                    0, _
                                                   Capital, _
                                                   nExentos, _
                                                   .Item("10").Exento_UMA)


                                .Item("10").Cap1 += Item.HorasExtraDobles
                                .Item("10").Total += dblHorasDobles(0)

                                ' Element 3 is already cumulative inside the helper, and it is
                                ' added onto nExentos here.
                                nExentos += dblHorasDobles(3) 'Calcular horas dobles exentas
                                Dim dblExento_HorasDobles As Double

                                dblExento_HorasDobles = dblHorasDobles(1)

                                ' If the helper's exempt part covers the remaining cap, only the
                                ' cap is exempted and the cap closes; this branch does not add the
                                ' taxable part to PGR1. Example: daily base 100, weekly cap 500,
                                ' salary 400 above SalarioMinimoDf and 9 hours give 900, with 450
                                ' exempt. That takes the else branch, adds 450 to PGR1 and leaves
                                ' a cap of 50.
                                If dblExento_HorasDobles >= MontoAGravar Then
                                    .Item("EX10").Total += MontoAGravar
                                    .Item("10").Exento += MontoAGravar
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    MontoAGravar = 0
                                Else
                                    .Item("EX10").Total += dblHorasDobles(1)
                                    .Item("PGR1").Total += dblHorasDobles(2)
                                    .Item("10").Exento += dblHorasDobles(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    MontoAGravar = MontoAGravar - dblHorasDobles(1)
                                    MontoAGravar = IIf(MontoAGravar <= 0, 0, MontoAGravar)
                                End If

                                'HorasExtrasTriples
                                dblHorasTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, _
                                                                               Item.HorasExtraTriples)
                                ' Triple hours carry no exemption: Exento is reset to zero and the
                                ' full amount also goes to PGR1. E.g. 3 hours at a salary of 400
                                ' give 450.
                                .Item("11").Cap1 += Item.HorasExtraTriples
                                .Item("11").Total += dblHorasTriples(0)
                                .Item("PGR1").Total += dblHorasTriples(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                'Festivos
                                dblFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, _
                                                          Item.FestivoActual, _
                                                          0, _
                                                          Capital, _
                                                          nExentos, _
                                                          .Item("17").Exento_UMA)
                                ' The holiday helper receives the same running exempt total, and
                                ' element 3 of its result is added onto nExentos.
                                .Item("17").Cap1 += Item.FestivoActual
                                .Item("17").Total += dblFestivo(0)

                                nExentos += dblFestivo(3)

                                Dim MontoExento_Festivo As Double

                                MontoExento_Festivo = dblFestivo(1)

                                ' When this holds and the cap is open, the exempt amount from
                                ' SUB_FESTIVO_ is taken up to the remaining cap, and the cap
                                ' then closes.
                                If (MontoExento_Festivo >= MontoAGravar) Or ((MontoAGravar > 0) And (.Item("17").Total <> 0) And (Item.FestivoActual > 0)) Then
                                    ' E.g. with a cap of 50, a holiday exempt part of 300 adds 50
                                    ' to EX17. An exempt part of 30 with holiday hours present
                                    ' adds 30 and still closes the cap.
                                    If MontoAGravar > 0 Then
                                        .Item("EX17").Total += Math.Min(dblFestivo(1), MontoAGravar)
                                        .Item("17").Exento += Math.Min(dblFestivo(1), MontoAGravar)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        MontoAGravar = 0
                                    Else
                                        ' With the cap already at zero, this path only refreshes
                                        ' Gravado and adds no exempt amount.
                                        If (.Item("17").Total <> 0) And (MontoExento_Festivo > 0) Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            MontoAGravar = 0
                                        End If
                                    End If
                                ElseIf MontoExento_Festivo <> 0 Then
                                    .Item("EX17").Total += MontoExento_Festivo
                                    .Item("17").Exento += MontoExento_Festivo
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    MontoAGravar = MontoAGravar - MontoExento_Festivo
                                    MontoAGravar = IIf(MontoAGravar <= 0, 0, MontoAGravar)
                                Else
                                    If (.Item("17").Total <> 0) And (MontoExento_Festivo > 0) Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        MontoAGravar = 0
                                    End If
                                End If

                                'Descansos
                                dblDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, _
                                                            Item.DescansoActuales, _
                                                            0, _
                                                            Capital, _
                                                            nExentos, _
                                                            .Item("18").Exento_UMA)
                                .Item("18").Cap1 += Item.DescansoActuales
                                .Item("18").Total += dblDescanso(0)

                                nExentos += dblDescanso(3)

                                Dim Monto_Exento_Descanso As Double

                                ' Rest days compare element 3 of the helper's result, the running
                                ' exempt total, against the cap, while the partial branch below
                                ' posts element 1.
                                Monto_Exento_Descanso = dblDescanso(3)

                                ' When the compared value covers the remaining cap, the remaining
                                ' cap becomes exempt and the cap closes.
                                If (Monto_Exento_Descanso >= MontoAGravar) And (MontoAGravar > 0) Then
                                    .Item("EX18").Total += MontoAGravar
                                    .Item("18").Exento += MontoAGravar
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    MontoAGravar = 0
                                ElseIf (Monto_Exento_Descanso > 0) And (MontoAGravar > 0) And (Monto_Exento_Descanso < MontoAGravar) Then
                                    .Item("EX18").Total += dblDescanso(1)
                                    .Item("18").Exento += dblDescanso(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    MontoAGravar = MontoAGravar - dblDescanso(1)
                                    MontoAGravar = IIf(MontoAGravar <= 0, 0, MontoAGravar)
                                ElseIf (.Item("18").Total <> 0) And (Monto_Exento_Descanso >= 0) Then
                                    .Item("EX18").Total += 0
                                    .Item("18").Exento += 0
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    MontoAGravar = 0
                                End If
                                'SUB_HORAS_EXTRAS_FIJAS_P_
                                dblHorasFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, _
                                                   Item.HorasExtra_fijas, _
                                                    0, _
                                                   Capital, _
                                                   nExentos, _
                                                   .Item("10C").Exento_UMA)


                                ' Fixed hours use 10C's own Exento_UMA flag. Their exempt part
                                ' goes to EX10, the same exempt bucket as double hours.
                                .Item("10C").Cap1 += Item.HorasExtra_fijas
                                .Item("10C").Total += dblHorasFijas(0)

                                ' Element 1 is added here; in this helper it always equals element
                                ' 3.
                                nExentos += dblHorasFijas(1)

                                Dim dblMonto_Horas_Dobles_Fijos As Double

                                dblMonto_Horas_Dobles_Fijos = dblHorasFijas(1)

                                ' Same three-way split as rest days, but comparing element 1
                                ' against the cap.
                                If (dblMonto_Horas_Dobles_Fijos >= MontoAGravar) And (MontoAGravar > 0) Then
                                    .Item("EX10").Total += MontoAGravar
                                    .Item("10C").Exento += MontoAGravar
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    MontoAGravar = 0
                                ElseIf (dblMonto_Horas_Dobles_Fijos > 0) And (MontoAGravar > 0) And (dblMonto_Horas_Dobles_Fijos < MontoAGravar) Then
                                    .Item("EX10").Total += dblHorasFijas(1)
                                    .Item("10C").Exento += dblHorasFijas(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    MontoAGravar = MontoAGravar - dblHorasFijas(1)
                                    MontoAGravar = IIf(MontoAGravar <= 0, 0, MontoAGravar)
                                ElseIf (.Item("10C").Total <> 0) And (dblMonto_Horas_Dobles_Fijos >= 0) Then
                                    .Item("EX10").Total += 0
                                    .Item("10C").Exento += 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    MontoAGravar = 0
                                End If

                                ' Semana advances only for processed weeks, and it drives the
                                ' nExentos reset at the top of the loop.
                                Semana = Item.Semana

                            End If


                        Next

                        ' EXEN receives EX10 (doubles and fixed hours), EX17 and EX18 once after
                        ' the loop. EX17 and EX18 are not reset in this routine, so values they
                        ' held on entry are included.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total
                    End With
#End Region
                End With
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
                ' Unlike the other routines, the exception is rethrown after the message.
                Throw
            End Try

        End If

    End Function

    ''' <summary>
    ''' Prices triple hours at three times an eighth of the daily salary per hour; e.g. a salary of
    ''' 400 and 3 hours give 450. Elements 0 and 2 carry the amount while elements 1 and 3 stay
    ''' zero, so no exemption arises and the running exempt total is unchanged. Zero or negative
    ''' hours return all zeros. On an exception the message is shown and the function returns
    ''' Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal Horas As Double _
                                    ) As double()
        Dim z(3) As Double

        Try
            

            With mTRABAJADOR

                If Horas > 0 Then
                    z(0) = (.SueldoDiario / 8) * 3 * Horas
                    z(2) = z(0)
                    z(2) = z(0)
                End If
            End With

            Return z
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices double hours at twice an eighth of the daily salary per hour and splits the amount
    ''' into exempt and taxable parts. The result holds 0 amount, 1 exempt for this call, 2 taxable
    ''' and 3 running exempt total including AcumEx; element 4 is never set. Zero hours return
    ''' zeros, and an exception shows a message and returns Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal Horas As Double, _
                                   ByVal MontoAnterior As Double, _
                                   ByVal nExentos As Integer, _
                                   ByVal AcumEx As Double, ExentoUMA As Boolean _
                                                 ) As Double()

        Dim z(4) As Double
        Dim DobleExento As Double

        Try

            With mTRABAJADOR
                'Nuevo calculo De horas dobles
                If Horas > 0 Then
                    ' The ceiling DobleExento is built the same way as MontoAGravar in the caller:
                    ' daily base times 10 for Q categories, or times 5 otherwise.
                    Dim ExentoUMA_DP As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    'Calcular exento UMA
                    Dim DiasAGravar_Featuring As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                    'Calcular Monto A Gravar DP
                    DobleExento = ExentoUMA_DP * DiasAGravar_Featuring

                    z(0) = ((.SueldoDiario / 8) * 2) * Horas
                    ' At or below SalarioMinimoDf the whole amount is exempt and nothing is
                    ' taxable. Above it, half is exempt up to DobleExento and the rest is taxable.
                    ' E.g. with DobleExento 500, an amount of 900 splits 450 and 450, while 1200
                    ' gives 500 exempt and 700 taxable.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        z(1) = z(0)
                        z(3) = z(0)
                    ElseIf (z(0) / 2) <= DobleExento Then
                        z(1) = z(0) / 2
                        z(2) = z(0) / 2
                        z(3) = z(0) / 2
                    Else
                        z(1) = DobleExento
                        z(2) = z(0) - DobleExento
                        z(3) = DobleExento
                    End If
                    ' Caps this call's exempt part against what earlier calls already exempted.
                    ' E.g. AcumEx 400 plus a new 450 gives exempt 100 and a running total of 500;
                    ' otherwise the running total is AcumEx plus this call's part. Only elements 1
                    ' and 3 change here, and element 2 keeps its value from above.
                    If AcumEx + z(3) > DobleExento Then
                        z(1) = DobleExento - AcumEx
                        If z(1) < 0 Then z(1) = 0
                        z(3) = DobleExento
                    Else
                        z(3) = AcumEx + z(3)
                    End If
                End If
            End With

            Return z

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Prices fixed overtime hours at twice a seventh of the daily salary per hour. The exempt and
    ''' taxable split matches double hours, but the ceiling is five daily bases whatever the
    ''' category and there is no AcumEx adjustment, so elements 1 and 3 hold the same value. E.g. a
    ''' salary of 350 above SalarioMinimoDf, 2 hours and a ceiling of 500 give 200, split 100 exempt
    ''' and 100 taxable. An exception shows a message and returns Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal Horas As Double, _
                                 ByVal MontoAnterior As Double, _
                                 ByVal nExentos As Integer, _
                                 ByVal AcumEx As Double, ExentoUMA As Boolean _
                                               ) As Double()

        Dim z(4) As Double
        Dim DobleExento As Double

        Try

            With mTRABAJADOR
                'Nuevo calculo De horas dobles
                If Horas > 0 Then
                    DobleExento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5
                    z(0) = ((.SueldoDiario / 7) * 2) * Horas
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        z(1) = z(0)
                        z(3) = z(0)
                    ElseIf (z(0) / 2) <= DobleExento Then
                        z(1) = z(0) / 2
                        z(2) = z(0) / 2
                        z(3) = z(0) / 2
                    Else
                        z(1) = DobleExento
                        z(2) = z(0) - DobleExento
                        z(3) = DobleExento
                    End If

                End If
            End With

            Return z

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try


    End Function

End Class
