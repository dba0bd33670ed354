' Calculates several payroll perception concepts for one worker, each public method reading and
' writing entries of a concept collection keyed by code strings and setting their Total, Exento
' and Gravado. A captured value (Capturado with Cap1) generally replaces the computed amount.
' Several methods also add into the shared accumulator entries PGR1, PGR2 and EXEN, so each should
' run once per calculation, and 08A expects concept 31 to have been computed first. The overtime
' method groups time records by week and splits each week's hours into doubles and triples. It
' prices them through private helpers that return arrays of pay, exempt, taxed and
' accumulated-exempt amounts, and draws exemptions from one weekly pool based on the daily UMA or
' minimum wage in the global gPARAMS02; every method traps its own exceptions and shows a message
' box instead of passing the error on.
Partial Public Class CLS_CRYSTAL_LANRANIA_512
    Implements I_FORMULARIO

    ''' <summary>
    ''' Works out how many days of pay are still owed from the previous period and turns them into
    ''' concept 05, with DPEND holding the day count. A captured DPEND day count wins over a
    ''' captured 05 amount, which wins over the automatic calculation, and the automatic path runs
    ''' only when Operacion trims to "N".
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal Operacion As String)

        Try
            With mCONCEPTOS

                ' Both totals are zeroed first, so a captured concept with Cap1 of 0, or an
                ' automatic case whose conditions fail, ends with 05 at 0 rather than a leftover
                ' value.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0


                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        ' 05 keeps the day count in Cap1 and the money in Total; for example 4
                        ' captured days at a SueldoDiario of 300 give Cap1 4 and Total 1200.
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap1 <> 0 Then
                        ' Here Cap1 is taken as an amount, not as days, so it is not multiplied by
                        ' the daily wage.
                        .Item("05").Total = .Item("05").Cap1
                    End If
                ElseIf Operacion.Trim = "N" Then


                    ' Automatic case for a worker with no perceptions in the previous period whose
                    ' last movement code is "A" or "R"; the movement date must fall inside the
                    ' previous period for any days to be paid.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then

                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                            ' DateDiff with DayOfYear counts calendar days from the movement date
                            ' to the start of the current period. A movement on the 10th with the
                            ' period starting on the 16th gives 6 days, and a date after the
                            ' period start gives a negative count that the next line floors at 0.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                        End If

                    ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then

                        ' With no last movement recorded, the hiring date takes the place of the
                        ' movement date, using the same previous-period window and day count.
                        If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If


                    End If

                End If


                'calculo Gravado y Exento 

                .Item("05").Exento = 0
                ' Pending days are fully taxed: Exento is fixed at 0, so Gravado equals Total on
                ' every path.
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With
        Catch EX As Exception
            ' Any failure only shows a message; the concepts keep whatever values were written
            ' before the exception.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 06 is treated as fully exempt; when it is not captured, its Total is left as it was
    ''' on entry and only the exempt/taxed split is rewritten.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If


                ' Exento copies Total and Gravado is 0, so none of this amount reaches the taxed
                ' side.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0


            End With
        Catch EX As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the captured amount for concept 07, adds it to the PGR1 accumulator and marks it fully
    ''' taxed; an uncaptured 07 keeps the Total it had on entry.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If

                ' PGR1 is a running sum shared with 08, 10 and 11, so this adds to it rather than
                ' replacing it, and calling the method twice in one run counts the amount twice.
                .Item("PGR1").Total += .Item("07").Total

                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same steps as 07 for concept 08, feeding the same PGR1 accumulator.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1
                End If

                ' Adds to the shared PGR1 sum; with an uncaptured 08, the Total carried in on
                ' entry is what gets added.
                .Item("PGR1").Total += .Item("08").Total

                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 08A as the gap between fifty times a daily base and the total of concept
    ''' 31, unless a captured amount is given, and adds the result to the PGR2 accumulator.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                ' Resetting all three fields means an inactive worker, a category "C" worker or a
                ' zero 31 leaves 08A at 0.
                .Item("08A").Total = 0
                .Item("08A").Exento = 0
                .Item("08A").Gravado = 0


                ' LoadKardexBasico runs on the worker before Activo and CategoriaFactor are read
                ' below.
                mTRABAJADOR.LoadKardexBasico()
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    If mTRABAJADOR.Activo = True And mTRABAJADOR.CategoriaFactor <> "C" Then

                        ' The base is the daily UMA when the concept's AplicaUma is "SI",
                        ' otherwise the daily minimum wage from gPARAMS02; with a base of 100 the
                        ' limit is 5000.
                        Dim Iva_DIF As Double = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 50

                        ' Concept 31 must already be calculated. When its total is 0, 08A stays 0.
                        ' A 31 above the limit leaves 08A at 0.
                        If .Item("31").Total <> 0 Then
                            ' Continuing the example, a 31 total of 3200 gives 08A of 1800, while
                            ' a 31 total of 6000 gives -1000, which the next line floors at 0.
                            .Item("08A").Total = Iva_DIF - .Item("31").Total
                            If .Item("08A").Total < 0 Then .Item("08A").Total = 0
                        End If

                    End If
                End If


                ' PGR2 accumulates rather than being set, so it must hold the right starting value
                ' before this method runs.
                .Item("PGR2").Total += .Item("08A").Total
                ' 08A is fully taxed on every path.
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices overtime hours, festivo work (17), worked rest days (18) and fixed overtime (10C)
    ''' from the time records week by week, with these concepts sharing one exempt pool per week;
    ''' nothing happens when mCONCEPTOSHrs is Nothing.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        If mCONCEPTOSHrs IsNot Nothing Then

            Try
                With mPERIODO
                    With mCONCEPTOS

                        ' Only these three totals are zeroed; the other concepts and every Cap1
                        ' below are updated with +=, so they build on the values they held on
                        ' entry.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0
                        Dim Tope As Double

                        'Calculo de Exentos

                        Dim AcumEx As Double
                        AcumEx = 0

                        '***********************
                        'Sumarizamos los registros de horas Extras por semana
                        '***********************
                        Dim Conceptos1 As New CLS_TIEMPoEXTRA_COLLECTION

                        Dim SemanaActual As Integer
                        Dim mAponte As CLS_TIEMPoEXTRA
                        Dim mAponteNuevo As CLS_TIEMPoEXTRA
                        SemanaActual = 0
                        Dim n_REG As Integer = 0


                        ' Merges consecutive records that share a Semana into one record per week,
                        ' keyed by the week number as a string. A record is only merged with the
                        ' run right before it, so records must arrive grouped by week.
                        For Each mAponte In mCONCEPTOSHrs
                            ' n_REG counts raw records, not weeks, and is later passed to the
                            ' helpers as nExento.
                            n_REG += 1
                            If mAponte.Semana <> SemanaActual Then
                                mAponteNuevo = New CLS_TIEMPoEXTRA
                                mAponteNuevo.ClaveConcepto = mAponte.Semana.ToString
                            Else
                                ' When the week repeats, the record already added for it is
                                ' fetched and the sums continue on it.
                                mAponteNuevo = Conceptos1.Item(mAponte.Semana.ToString)
                            End If

                            mAponteNuevo.DescansoActuales += mAponte.DescansoActuales
                            mAponteNuevo.DescansoAnteriores += mAponte.DescansoAnteriores
                            mAponteNuevo.DescansoTotal += mAponte.DescansoTotal

                            mAponteNuevo.FestivoActual += mAponte.FestivoActual
                            mAponteNuevo.FestivoAnteriores += mAponte.FestivoAnteriores
                            mAponteNuevo.FestivoTotal += mAponte.FestivoTotal

                            mAponteNuevo.HorasExtraActuales += mAponte.HorasExtraActuales
                            mAponteNuevo.HorasExtraAnteriores += mAponte.HorasExtraAnteriores
                            mAponteNuevo.HorasExtraTotales += mAponte.HorasExtraTotales

                            mAponteNuevo.HorasExtra_fijas += mAponte.HorasExtra_fijas
                            ' A week counts as truncated if any of its records is.
                            mAponteNuevo.IsSemanaTrunca = mAponteNuevo.IsSemanaTrunca Or mAponte.IsSemanaTrunca

                            mAponteNuevo.ClavePeriodo = mAponte.ClavePeriodo
                            mAponteNuevo.Semana = mAponte.Semana
                            ' Only the first record of each run is added; later ones change the
                            ' same object in place.
                            If mAponte.Semana <> SemanaActual Then Conceptos1.Add(mAponteNuevo)

                            SemanaActual = mAponte.Semana
                        Next


                        Dim Tope10 As Double

                        SemanaActual = 0
                        ' The exempt base for the week is the daily UMA when concept 10's
                        ' Exento_UMA is set, otherwise the daily minimum wage.
                        Tope10 = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)



                        'calculo de Semanas 
                        Dim Cuantos As Double
                        For Each mAponte In Conceptos1

                            ' A period Categoria starting with "Q" counts 10 days per exempt pool;
                            ' any other counts 5.
                            Dim DiasSem As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)


                            ' Cuantos is the exempt pool for this week, drawn down by 10, 17, 18
                            ' and 10C in that order; with a base of 100 it is 500, or 1000 for a
                            ' "Q" period.
                            Cuantos = Tope10 * DiasSem
                            ' AcumEx holds the exempt amount already used in the week and restarts
                            ' when the week changes.
                            If mAponte.Semana <> SemanaActual Then AcumEx = 0
                            Dim nExento As Double = n_REG
                            Dim TopeExento As Integer = 36

                            ' The first 36 hours of the week are doubles and the rest are triples;
                            ' 40 hours give 36 doubles and 4 triples, while 20 hours give 20 and
                            ' 0.
                            mAponte.HorasExtraDobles += IIf(mAponte.HorasExtraActuales >= TopeExento, TopeExento, mAponte.HorasExtraActuales)
                            mAponte.HorasExtraTriples += IIf(mAponte.HorasExtraActuales >= TopeExento, mAponte.HorasExtraActuales - TopeExento, 0)


                            ' Truncated weeks are skipped entirely: no hours are priced and
                            ' SemanaActual is not moved on.
                            If Not mAponte.IsSemanaTrunca Then


                                'TIPO 10	'HORAS EXTRAS
                                Dim n01_HORAS_DOBLES_ As Double() = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, _
                                                                                      mPERIODO, _
                                                                                      mAponte.HorasExtraDobles, _
                                                                                      0, _
                                                                                      CInt(nExento), _
                                                                                      AcumEx, _
                                                                                      .Item("10").Exento_UMA)

                                ' Element 0 of the helper result is the pay, 1 the exempt part, 2
                                ' the taxed part and 3 the accumulated exempt figure, which is
                                ' added to AcumEx here.
                                .Item("10").Cap1 += mAponte.HorasExtraDobles
                                .Item("10").Total += n01_HORAS_DOBLES_(0)
                                AcumEx += n01_HORAS_DOBLES_(3)
                                Tope = n01_HORAS_DOBLES_(1)


                                ' When the helper's exempt part covers the whole remaining pool,
                                ' only the pool is exempted and the pool is emptied; this path
                                ' does not add to PGR1.
                                If Tope >= Cuantos Then

                                    .Item("EX10").Total += Cuantos
                                    .Item("10").Exento += Cuantos
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    Cuantos = 0

                                Else

                                    ' Otherwise the helper's exempt part is used in full, its
                                    ' taxed part goes to PGR1, and the pool shrinks by the exempt
                                    ' part, floored at 0.
                                    .Item("EX10").Total += n01_HORAS_DOBLES_(1)
                                    .Item("PGR1").Total += n01_HORAS_DOBLES_(2)
                                    .Item("10").Exento += n01_HORAS_DOBLES_(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    Cuantos -= n01_HORAS_DOBLES_(1)
                                    Cuantos = IIf(Cuantos <= 0, 0, Cuantos)

                                End If
                                'TIPO 11	'HORAS EXTRAS TRIPLES
                                Dim n01_HORAS_TRIPLES_ As Double() = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, _
                                                                                              mAponte.HorasExtraTriples)

                                ' Triple hours get no exemption: the whole pay goes to Gravado and
                                ' to PGR1.
                                .Item("11").Cap1 += mAponte.HorasExtraTriples
                                .Item("11").Total += n01_HORAS_TRIPLES_(0)
                                .Item("PGR1").Total += n01_HORAS_TRIPLES_(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                'TIPO 17  'FESTIVO POR TRABAJO EN DOMINGO
                                Dim n01_FESTIVO_ As Double() = SUB_FESTIVO_(mTRABAJADOR, _
                                                                                mPERIODO, _
                                                                                mAponte.FestivoActual, _
                                                                                0, _
                                                                                nExento, _
                                                                                AcumEx, _
                                                                                .Item("17").Exento_UMA)

                                ' Festivo pay draws on whatever is left of the same weekly pool
                                ' after the doubles.
                                .Item("17").Cap1 += mAponte.FestivoActual
                                .Item("17").Total += n01_FESTIVO_(0)
                                AcumEx += n01_FESTIVO_(3)
                                Tope = n01_FESTIVO_(1)


                                ' And binds tighter than Or, so this reads as Tope >= Cuantos Or
                                ' (Cuantos > 0 And Total <> 0 And FestivoActual > 0). For example,
                                ' Tope 200, pool 500, Total 300 and one festivo day enter here
                                ' through the second part.
                                If Tope >= Cuantos Or Cuantos > 0 And .Item("17").Total <> 0 And mAponte.FestivoActual > 0 Then

                                    ' With pool left, the helper's exempt part is taken in full,
                                    ' even if larger than the pool, and the pool is then emptied.
                                    If Cuantos > 0 Then

                                        .Item("EX17").Total += n01_FESTIVO_(1)
                                        .Item("17").Exento += n01_FESTIVO_(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        Cuantos = 0


                                    ' With the pool already empty, nothing is exempted; Gravado is
                                    ' refreshed and the pool stays at 0.
                                    ElseIf .Item("17").Total <> 0 And Tope > 0 Then

                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        Cuantos = 0

                                    End If


                                ElseIf Tope <> 0 Then

                                    ' Here the exempt part is below the pool and is taken whole,
                                    ' reducing the pool.
                                    .Item("EX17").Total += Tope
                                    .Item("17").Exento += Tope
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    Cuantos -= Tope
                                    Cuantos = IIf(Cuantos <= 0, 0, Cuantos)

                                ElseIf (.Item("17").Total <> 0 And Tope > 0) Then

                                    .Item("EX17").Total += 0
                                    .Item("17").Exento += 0
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    Cuantos = 0

                                End If

                                'TIPO 18	'DESCANSO TRABAJADO
                                Dim n02_DESCANSO_ As Double() = SUB_DESCANSO_(mTRABAJADOR, _
                                                                      mPERIODO, _
                                                                      mAponte.DescansoActuales, _
                                                                      0, _
                                                                      nExento, _
                                                                      AcumEx, _
                                                                      .Item("18").Exento_UMA)

                                .Item("18").Cap1 += mAponte.DescansoActuales
                                .Item("18").Total += n02_DESCANSO_(0)
                                AcumEx += n02_DESCANSO_(3)
                                Tope = n02_DESCANSO_(1)


                                ' Rest-day pay takes the rest of the pool: the whole remainder if
                                ' its exempt part reaches it, its own exempt part if smaller, and
                                ' nothing once the pool is 0.
                                If Tope >= Cuantos And Cuantos > 0 Then

                                    .Item("EX18").Total += Cuantos
                                    .Item("18").Exento += Cuantos
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    Cuantos = 0

                                ElseIf Tope > 0 And Cuantos > 0 And Tope < Cuantos Then

                                    .Item("EX18").Total += n02_DESCANSO_(1)
                                    .Item("18").Exento += n02_DESCANSO_(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    Cuantos -= n02_DESCANSO_(1)
                                    Cuantos = IIf(Cuantos <= 0, 0, Cuantos)

                                ' No exemption is left for this week; only Gravado is refreshed
                                ' and the pool is set to 0.
                                ElseIf .Item("18").Total <> 0 And Tope >= 0 Then

                                    .Item("EX18").Total += 0
                                    .Item("18").Exento += 0
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    Cuantos = 0

                                End If

                                'TIPO 10C	'HORAS EXTRAS FIJAS
                                Dim n01_HORAS_FIJAS_ As Double() = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, _
                                                                                      mPERIODO, _
                                                                                      mAponte.HorasExtra_fijas, _
                                                                                      0, _
                                                                                      CInt(nExento), _
                                                                                      AcumEx, _
                                                                                      .Item("10C").Exento_UMA)

                                ' Fixed overtime is priced by its own helper, whose exemption does
                                ' not depend on AcumEx.
                                .Item("10C").Cap1 += mAponte.HorasExtra_fijas
                                .Item("10C").Total += n01_HORAS_FIJAS_(0)
                                ' Unlike the other concepts, AcumEx grows here by the exempt part
                                ' (element 1) rather than by element 3.
                                AcumEx += n01_HORAS_FIJAS_(1)
                                Tope = n01_HORAS_FIJAS_(1)


                                If Tope >= Cuantos And Cuantos > 0 Then

                                    ' Exemptions for 10C are recorded in EX10, the same exempt
                                    ' total used by concept 10, so EX10 covers both.
                                    .Item("EX10").Total += Cuantos
                                    .Item("10C").Exento += Cuantos
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    Cuantos = 0

                                ElseIf Tope > 0 And Cuantos > 0 And Tope < Cuantos Then

                                    .Item("EX10").Total += n01_HORAS_FIJAS_(1)
                                    .Item("10C").Exento += n01_HORAS_FIJAS_(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    Cuantos -= n01_HORAS_FIJAS_(1)
                                    Cuantos = IIf(Cuantos <= 0, 0, Cuantos)


                                ElseIf .Item("10C").Total <> 0 And Tope >= 0 Then

                                    .Item("EX10").Total += 0
                                    .Item("10C").Exento += 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    Cuantos = 0

                                End If

                                ' Marks the week as processed, so the next different week restarts
                                ' AcumEx.
                                SemanaActual = mAponte.Semana

                            End If 'FIN IF DE SEMANA TRUNCA
                        Next 'FIN DE LOOP

                        ' EXEN gathers the exempt totals of 10 (including 10C), 17 and 18; like
                        ' the other accumulators, it is added to rather than set.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total

                    End With
                End With
            Catch etx As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & etx.Message)
            End Try

        End If
    End Function

    'QUINCENALES
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal Horas As Double) As Double()
        ' Four slots, all starting at 0; only slots 0 (pay) and 2 (taxed) are set, so 1 and 3 stay
        ' 0 and triples produce no exemption.
        Dim mMonto(3) As Double
        Try
            With mTRABAJADOR
                ' Zero or negative hours return the all-zero array.
                If Horas > 0 Then

                    ' Pay is three times the hourly rate, with the day taken as 8 hours; a
                    ' SueldoDiario of 400 and 4 hours give 50 × 3 × 4 = 600.
                    mMonto(0) = ((.SueldoDiario / 8) * 3) * Horas
                    mMonto(2) = mMonto(0)
                    mMonto(2) = mMonto(0)

                End If
            End With
            Return mMonto

        Catch ex As Exception
            ' After the message the function ends without Return, so the caller gets Nothing.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices double overtime and splits it into exempt and taxed parts, capping the exemption at
    ''' the weekly pool while counting what the week has already used through AcumEx.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal Horas As Double,
                                            ByVal MontoAnterior As Double,
                                            ByVal nExentos As Integer,
                                            ByVal AcumEx As Double,
                                            ByVal ExentoUMA As Boolean) As Double()
        Dim mPER As CLS_PERIODO
        ' Five slots indexed 0 to 4 hold pay, exempt, taxed and accumulated exempt; slot 4 is
        ' never set.
        Dim Monto(4) As Double

        Try
            With mTRABAJADOR
                mPER = mPERIODO

                If Horas > 0 Then


                    Dim Tope11 As Double


                    Tope11 = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    Dim DiasSemana As Double = IIf(Mid(mPER.Categoria, 1, 1) = "Q", 10, 5)

                    ' Same weekly pool as Cuantos in the caller: the base times 10 for a "Q"
                    ' period, times 5 otherwise.
                    Dim CuantosDiez As Double = Tope11 * DiasSemana


                    ' Pay is twice the hourly rate at 8 hours per day; a SueldoDiario of 400 and
                    ' 10 hours give 50 × 2 × 10 = 1000.
                    Monto(0) = ((.SueldoDiario / 8) * 2) * Horas



                    ' A worker earning at or below the daily minimum wage has all double pay
                    ' exempt, with slot 2 left at 0.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Monto(1) = Monto(0) 'Exento
                        Monto(3) = Monto(0) 'AcumuladoExento
                    Else

                        ' Above the minimum wage, half the pay is exempt up to the pool. With pay
                        ' of 1000 and a pool of 500, half is 500, giving exempt 500 and taxed 500;
                        ' with pay of 1400, it gives exempt 500 and taxed 900.
                        If (Monto(0) / 2) <= CuantosDiez Then

                            Monto(1) = (Monto(0) / 2) 'Exento
                            Monto(2) = (Monto(0) / 2) 'GRAVADO
                            Monto(3) = (Monto(0) / 2) 'AcumuladoExento
                        Else
                            Monto(1) = CuantosDiez 'Exento
                            Monto(2) = Monto(0) - CuantosDiez
                            Monto(3) = CuantosDiez 'AcumuladoExento
                        End If

                    End If

                    ' Caps the week's exemption: with AcumEx 200 and 500 just computed, 700
                    ' exceeds a 500 pool, so the exempt part drops to 300 and the accumulated
                    ' figure becomes 500.
                    If (AcumEx + Monto(3)) > CuantosDiez Then
                        Monto(1) = CuantosDiez - AcumEx  'Exento
                        If Monto(1) < 0 Then Monto(1) = 0
                        Monto(3) = CuantosDiez 'AcumuladoExento
                    Else
                        Monto(3) = AcumEx + Monto(3) 'AcumuladoExento
                    End If



                End If
            End With
            ' An exception shows a message and the function returns Nothing.
            Return Monto

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices fixed overtime with a 7-hour day and a pool of five times the daily base, regardless
    ''' of the period category and without any weekly accumulated-exempt cap.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal Horas As Double,
                                            ByVal MontoAnterior As Double,
                                            ByVal nExentos As Integer,
                                            ByVal AcumEx As Double,
                                            ByVal ExentoUMA As Boolean) As Double()
        Dim Monto(4) As Double

        Try
            With mTRABAJADOR

                If Horas > 0 Then


                    Dim CuantosDiez As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5

                    ' A SueldoDiario of 350 and 3 hours give 50 × 2 × 3 = 300.
                    Monto(0) = ((.SueldoDiario / 7) * 2) * Horas

                    ' Same split as the double-hour helper: everything is exempt at or below the
                    ' daily minimum wage, otherwise half is exempt up to the pool, so pay of 300
                    ' gives 150 exempt and 150 taxed with any pool of at least 150.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Monto(1) = Monto(0) 'Exento
                        Monto(3) = Monto(0) 'AcumuladoExento
                    Else

                        If (Monto(0) / 2) <= CuantosDiez Then

                            Monto(1) = (Monto(0) / 2) 'Exento
                            Monto(2) = (Monto(0) / 2) 'GRAVADO
                            Monto(3) = (Monto(0) / 2) 'AcumuladoExento
                        Else
                            Monto(1) = CuantosDiez 'Exento
                            Monto(2) = Monto(0) - CuantosDiez
                            Monto(3) = CuantosDiez 'AcumuladoExento
                        End If

                    End If

                End If
            End With
            ' Zero hours return all zeros; on an exception the function returns Nothing after the
            ' message.
            Return Monto

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

End Class
