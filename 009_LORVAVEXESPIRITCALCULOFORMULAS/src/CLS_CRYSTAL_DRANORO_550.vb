' Computes payroll concepts for one worker and period by reading and writing the TOTAL, CAP1,
' EXENTO and GRAVADO fields of items in mCONCEPTOS, each looked up by a string code. In each
' public method a captured value (CAPTURADO with CAP1) takes precedence over the computed one, and
' the result is split into an exempt and a taxed part. Several steps add with += onto shared items
' such as PGR1, PGR2, EXEN, EX10, EX17 and EX18, so each method is meant to run once per
' calculation. The overtime method groups overtime rows by week and passes each week through the
' private helpers, which return amount arrays and share a weekly exempt budget. Errors are shown
' in a message box and not rethrown, so the calculation carries on with whatever values were
' already written.
Imports System.Windows.Forms
Imports CapaNegocios
Imports Utilidades.CLS_UTILIDADES
Partial Public Class CLS_CRYSTAL_DRANORO_550
    Implements I_FORMULARIO


    ''' <summary>
    ''' Pending days are taken from the first rule that applies: captured DPEND days, then a
    ''' captured 05 amount, then, only for Operacion "N", the days between the last hire or re-entry
    ''' and the start of this period. Both totals are zeroed first, so when no rule applies they
    ''' stay 0. The CAP1 of 05 is not zeroed, so it keeps its previous value in that case.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            With mCONCEPTOS
                .ITEM("DPEND").TOTAL = 0
                .ITEM("05").TOTAL = 0
                ' A captured DPEND with CAP1 of 0 matches here and stops the ElseIf chain, which
                ' leaves both totals at 0.
                If .ITEM("DPEND").CAPTURADO Then
                    If .ITEM("DPEND").CAP1 <> 0 Then
                        .ITEM("DPEND").TOTAL = .ITEM("DPEND").CAP1
                        .ITEM("05").CAP1 = .ITEM("DPEND").TOTAL
                        .ITEM("05").TOTAL = .ITEM("DPEND").TOTAL * mTRABAJADOR.SueldoDiario
                    End If
                ' Here CAP1 is used as the amount itself, not as a number of days.
                ElseIf .ITEM("05").CAPTURADO Then
                    If .ITEM("05").CAP1 <> 0 Then
                        .ITEM("05").TOTAL = .ITEM("05").CAP1
                    End If
                ElseIf Operacion.Trim = "N" Then
                    ' Days are computed only when the worker had no perceptions in the previous
                    ' period and the last movement ("A" or "R") falls inside that previous period.
                    ' A blank movement uses the hire date in the next branch.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DayOfYear counts whole days between the two dates. For example, a
                            ' movement on the 10th with the period starting on the 16th gives 6
                            ' days, and at a daily wage of 200 that is 1200. A date after the
                            ' period start gives a negative count, which is clamped to 0.
                            .ITEM("DPEND").TOTAL = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            If .ITEM("DPEND").TOTAL < 0 Then
                                .ITEM("DPEND").TOTAL = 0
                            End If
                            .ITEM("05").CAP1 = .ITEM("DPEND").TOTAL
                            .ITEM("05").TOTAL = .ITEM("DPEND").TOTAL * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                        ' This branch is the same calculation, anchored on FechaIngreso for
                        ' workers with no recorded movement.
                        If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            .ITEM("DPEND").TOTAL = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                            If .ITEM("DPEND").TOTAL < 0 Then
                                .ITEM("DPEND").TOTAL = 0
                            End If
                            .ITEM("05").CAP1 = .ITEM("DPEND").TOTAL
                            .ITEM("05").TOTAL = .ITEM("DPEND").TOTAL * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If

                ' The whole pending-days amount is taxable.
                .ITEM("05").EXENTO = 0
                .ITEM("05").GRAVADO = .ITEM("05").TOTAL - .ITEM("05").EXENTO
            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured amount replaces TOTAL. Otherwise TOTAL keeps whatever it held on entry. In both
    ''' cases the amount is fully exempt.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .ITEM("06").CAPTURADO Then
                    .ITEM("06").TOTAL = .ITEM("06").CAP1
                End If
                .ITEM("06").EXENTO = .ITEM("06").TOTAL
                .ITEM("06").GRAVADO = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' A captured amount replaces TOTAL. The whole amount is taxable and is also added to the PGR1
    ''' accumulator.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .ITEM("07").CAPTURADO Then
                    .ITEM("07").TOTAL = .ITEM("07").CAP1
                End If
                ' Because this is +=, running the method twice in one calculation counts this
                ' concept twice in PGR1.
                .ITEM("PGR1").TOTAL += .ITEM("07").TOTAL
                .ITEM("07").EXENTO = 0
                .ITEM("07").GRAVADO = .ITEM("07").TOTAL - .ITEM("07").EXENTO
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same pattern as concept 07: captured amount if present, added to PGR1, fully taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .ITEM("08").CAPTURADO Then
                    .ITEM("08").TOTAL = .ITEM("08").CAP1
                End If
                .ITEM("PGR1").TOTAL += .ITEM("08").TOTAL
                .ITEM("08").EXENTO = 0
                .ITEM("08").GRAVADO = .ITEM("08").TOTAL - .ITEM("08").EXENTO
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' When not captured, the amount is 16 daily units (UMA or minimum wage, chosen by AplicaUma =
    ''' "SI"), less the concept 31 total. The result is added to PGR2 and is fully taxable.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Reset so that, when not captured and concept 31 is 0, the result is 0 rather
                ' than a stale value.
                .ITEM("08A").TOTAL = 0
                mTRABAJADOR.LoadKardexBasico()
                If .ITEM("08A").CAPTURADO Then
                    .ITEM("08A").TOTAL = .ITEM("08A").CAP1
                Else
                    ' Calcular monto para compensacion credito al salario
                    Dim Monto As Double = IIf(.ITEM("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 16
                    ' restar en caso de cuente con aportaciones vlountarias 31
                    If .ITEM("31").TOTAL <> 0 Then
                        ' For example, a daily unit of 100 gives 1600. With 400 in concept 31 the
                        ' result is 1200. If concept 31 exceeds the 1600, the result is negative
                        ' and that negative value flows into PGR2.
                        .ITEM("08A").TOTAL = Monto - .ITEM("31").TOTAL
                    End If
                End If
                .ITEM("PGR2").TOTAL += .ITEM("08A").TOTAL
                .ITEM("08A").EXENTO = 0
                .ITEM("08A").GRAVADO = .ITEM("08A").TOTAL - .ITEM("08A").EXENTO
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Overtime rows are first summed per week. Then, for each week, double, triple, holiday,
    ''' rest-day and fixed hours are priced and split into exempt and taxed parts. A single weekly
    ''' exempt budget (MontoImporteEXTRAS) is consumed in that order, and the exempt sums are added
    ''' to EXEN at the end.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mHExtra As CLS_TIEMPoEXTRA
        Dim NumSemanas As Double
        Dim ImporteEXTRAS As Double

        ' With no overtime collection the method returns before touching any concept.
        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If

        Try
            With mPERIODO
                With mCONCEPTOS
                    ' Only these three totals are reset. The Cap1 and Exento fields and the 17,
                    ' 18, 10C, EX17 and EX18 items are added onto, so they grow from whatever they
                    ' hold on entry.
                    .ITEM("10").TOTAL = 0
                    .ITEM("EX10").TOTAL = 0
                    .ITEM("11").TOTAL = 0

                    Dim NumPeriodo As Integer
                    Dim Semana1, NumDobles As Integer
                    Dim AcumEx As Double
                    Dim mExtrasSemanal As CLS_TIEMPoEXTRA
                    Dim mHorasEXT As Double()
                    Dim mHorasTpl As Double()
                    Dim mFestivo As Double()
                    Dim mDescanso As Double()
                    Dim mHorasFijas As Double()
                    Dim HorasSinExcenta As Integer

                    AcumEx = 0

                    Dim mExtrasSemana As CLS_TIEMPoEXTRA_COLLECTION
                    mExtrasSemana = New CLS_TIEMPoEXTRA_COLLECTION
                    ''=============================================================
                    '' obtine totales semanales
                    ''=============================================================
                    NumPeriodo = 0
                    ' Only consecutive rows with the same Semana are merged into one weekly
                    ' object, keyed by the week number as text, so the rows are expected to arrive
                    ' grouped by week. NumPeriodo counts rows, not weeks.
                    For Each mHExtra In mCONCEPTOSHrs
                        NumPeriodo += 1
                        ' Semana1 starts at 0 and holds the previous row's week. A change of week
                        ' starts a new weekly object; the same week fetches the object already
                        ' added.
                        If mHExtra.Semana <> Semana1 Then
                            mExtrasSemanal = New CLS_TIEMPoEXTRA
                            mExtrasSemanal.ClaveConcepto = mHExtra.Semana.ToString
                        Else
                            mExtrasSemanal = mExtrasSemana.Item(mHExtra.Semana.ToString)
                        End If

                        mExtrasSemanal.DescansoActuales += mHExtra.DescansoActuales
                        mExtrasSemanal.DescansoAnteriores += mHExtra.DescansoAnteriores
                        mExtrasSemanal.DescansoTotal += mHExtra.DescansoTotal

                        mExtrasSemanal.FestivoActual += mHExtra.FestivoActual
                        mExtrasSemanal.FestivoAnteriores += mHExtra.FestivoAnteriores
                        mExtrasSemanal.FestivoTotal += mHExtra.FestivoTotal

                        mExtrasSemanal.HorasExtraActuales += mHExtra.HorasExtraActuales
                        mExtrasSemanal.HorasExtraAnteriores += mHExtra.HorasExtraAnteriores
                        mExtrasSemanal.HorasExtraTotales += mHExtra.HorasExtraTotales

                        mExtrasSemanal.HorasExtra_fijas += mHExtra.HorasExtra_fijas
                        ' A week counts as truncated if any of its rows is truncated.
                        mExtrasSemanal.IsSemanaTrunca = mExtrasSemanal.IsSemanaTrunca Or mHExtra.IsSemanaTrunca

                        mExtrasSemanal.ClavePeriodo = mHExtra.ClavePeriodo
                        mExtrasSemanal.Semana = mHExtra.Semana

                        ' The object is added after its first row has been summed. Later rows of
                        ' the same week update it through the lookup above.
                        If mHExtra.Semana <> Semana1 Then mExtrasSemana.Add(mExtrasSemanal)
                        Semana1 = mHExtra.Semana
                    Next
                    Semana1 = 0

                    ''=============================================================
                    '' Obtine Montos
                    ''=============================================================
                    Dim MontoImporteEXTRAS As Double
                    Dim MontoExentoDiario As Double

                    ' The daily base for the exemption comes from concept 10's Exento_UMA flag and
                    ' applies to every kind of hours in the week.
                    MontoExentoDiario = IIf(.ITEM("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    For Each mHExtra In mExtrasSemana
                        ' ver solo si se toman en cuenta las horas extras
                        NumDobles = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        MontoImporteEXTRAS = MontoExentoDiario * NumDobles

                        ''-------------------------------
                        ''encera acumulados si cambio semana
                        ''-------------------------------
                        If mHExtra.Semana <> Semana1 Then
                            ' Restarts the exempt accumulator handed to the helpers at the start
                            ' of a new week.
                            AcumEx = 0
                        End If
                        '------------------------------------------

                        NumSemanas = NumPeriodo

                        ' The first 36 hours of the week are doubles and the rest are triples. For
                        ' example, 40 hours gives 36 doubles and 4 triples.
                        HorasSinExcenta = 36
                        mHExtra.HorasExtraDobles += IIf(mHExtra.HorasExtraActuales >= HorasSinExcenta, HorasSinExcenta, mHExtra.HorasExtraActuales)
                        mHExtra.HorasExtraTriples += IIf(mHExtra.HorasExtraActuales >= HorasSinExcenta, mHExtra.HorasExtraActuales - HorasSinExcenta, 0)

                        ' sin son horas de vacaciones
                        If Not mHExtra.IsSemanaTrunca Then
                            ' Dobles
                            mHorasEXT = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHExtra.HorasExtraDobles, 0, NumSemanas, AcumEx, .ITEM("10").Exento_UMA)
                            ' Reached only for weeks not flagged truncated. A truncated week adds
                            ' nothing to any concept and does not update Semana1.
                            .ITEM("10").Cap1 += mHExtra.HorasExtraDobles
                            .ITEM("10").Total += mHorasEXT(0)
                            ' Helper results are arrays: index 0 is the gross amount, index 1 the
                            ' exempt part, index 2 the taxed part, and index 3 the value added to
                            ' AcumEx. AcumEx is then passed to the holiday, rest-day and
                            ' fixed-hours helpers.
                            AcumEx += mHorasEXT(3)

                            ImporteEXTRAS = mHorasEXT(1)
                            ' The exempt part is limited by what remains of the weekly budget. For
                            ' example, with a budget of 500, an exempt part of 700 gives 500 and
                            ' empties the budget, while 300 gives 300 and leaves 200. PGR1
                            ' receives the taxed part only in the Else branch.
                            If ImporteEXTRAS >= MontoImporteEXTRAS Then
                                .ITEM("EX10").Total += MontoImporteEXTRAS
                                .ITEM("10").Exento += MontoImporteEXTRAS
                                .ITEM("10").Gravado = .ITEM("10").Total - .ITEM("10").Exento
                                MontoImporteEXTRAS = 0
                            Else
                                .ITEM("EX10").Total += mHorasEXT(1)
                                .ITEM("PGR1").Total += mHorasEXT(2)
                                .ITEM("10").Exento += mHorasEXT(1)
                                .ITEM("10").Gravado = .ITEM("10").Total - .ITEM("10").Exento

                                MontoImporteEXTRAS -= mHorasEXT(1)
                                MontoImporteEXTRAS = IIf(MontoImporteEXTRAS <= 0, 0, MontoImporteEXTRAS)
                            End If

                            ' horas Triples
                            mHorasTpl = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHExtra.HorasExtraTriples)
                            ' Triple hours are fully taxable, so the Exento of concept 11 is set
                            ' to 0 every week and the whole amount goes to PGR1.
                            .ITEM("11").Cap1 += mHExtra.HorasExtraTriples
                            .ITEM("11").Total += mHorasTpl(0)
                            .ITEM("PGR1").Total += mHorasTpl(2)
                            .ITEM("11").Exento = 0
                            .ITEM("11").Gravado = .ITEM("11").Total - .ITEM("11").Exento

                            ' Festivos 
                            mFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mHExtra.FestivoActual, 0, NumSemanas, AcumEx, .ITEM("17").Exento_UMA)
                            ' SUB_FESTIVO_ results are read with the same index layout as the
                            ' other helpers: 0 the amount, 1 the exempt part, 3 the value added to
                            ' AcumEx.
                            .ITEM("17").Cap1 += mHExtra.FestivoActual
                            .ITEM("17").Total += mFestivo(0)
                            AcumEx += mFestivo(3)

                            ImporteEXTRAS = mFestivo(1)
                            ' While exempt budget remains and the holiday has an amount with
                            ' current hours, the exempt part mFestivo(1), up to that budget, is taken and the
                            ' budget drops to 0. After that, rest-day and fixed hours in the same
                            ' week get no exemption.
                            If ImporteEXTRAS >= MontoImporteEXTRAS Or (MontoImporteEXTRAS > 0 And .ITEM("17").Total <> 0 And mHExtra.FestivoActual > 0) Then
                                If MontoImporteEXTRAS > 0 Then
                                    .ITEM("EX17").Total += Math.Min(mFestivo(1), MontoImporteEXTRAS)
                                    .ITEM("17").Exento += Math.Min(mFestivo(1), MontoImporteEXTRAS)
                                    .ITEM("17").Gravado = .ITEM("17").Total - .ITEM("17").Exento

                                    MontoImporteEXTRAS = 0
                                Else
                                    ' With the budget already at 0, this branch only recomputes
                                    ' the Gravado of concept 17.
                                    If .ITEM("17").Total <> 0 And ImporteEXTRAS > 0 Then
                                        .ITEM("EX17").Total += 0
                                        .ITEM("17").Exento += 0
                                        .ITEM("17").Gravado = .ITEM("17").Total - .ITEM("17").Exento

                                        MontoImporteEXTRAS = 0
                                    End If
                                End If
                            Else
                                ' Reached when the exempt part is below the remaining budget and
                                ' the special condition above does not hold. The whole exempt part
                                ' is then granted and the budget is reduced by it.
                                If ImporteEXTRAS <> 0 Then
                                    .ITEM("EX17").Total += ImporteEXTRAS
                                    .ITEM("17").Exento += ImporteEXTRAS
                                    .ITEM("17").Gravado = .ITEM("17").Total - .ITEM("17").Exento

                                    MontoImporteEXTRAS -= ImporteEXTRAS
                                    MontoImporteEXTRAS = IIf(MontoImporteEXTRAS <= 0, 0, MontoImporteEXTRAS)
                                Else
                                    If .ITEM("17").Total <> 0 And ImporteEXTRAS > 0 Then
                                        .ITEM("EX17").Total += 0
                                        .ITEM("17").Exento += 0
                                        .ITEM("17").Gravado = .ITEM("17").Total - .ITEM("17").Exento

                                        MontoImporteEXTRAS = 0
                                    End If
                                End If
                            End If

                            ' Descansos
                            mDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mHExtra.DescansoActuales, 0, NumSemanas, AcumEx, .ITEM("18").Exento_UMA)
                            .ITEM("18").Cap1 += mHExtra.DescansoActuales
                            .ITEM("18").Total += mDescanso(0)
                            AcumEx += mDescanso(3)

                            ImporteEXTRAS = mDescanso(1)
                            ' Rest-day hours take the remaining budget in the same way: all of it
                            ' if the exempt part covers it, only the exempt part if that is
                            ' smaller.
                            If ImporteEXTRAS >= MontoImporteEXTRAS And MontoImporteEXTRAS > 0 Then
                                .ITEM("EX18").Total += MontoImporteEXTRAS
                                .ITEM("18").Exento += MontoImporteEXTRAS
                                .ITEM("18").Gravado = .ITEM("18").Total - .ITEM("18").Exento
                                MontoImporteEXTRAS = 0
                            ElseIf ImporteEXTRAS > 0 And MontoImporteEXTRAS > 0 And ImporteEXTRAS < MontoImporteEXTRAS Then
                                .ITEM("EX18").Total += mDescanso(1)
                                .ITEM("18").Exento += mDescanso(1)
                                .ITEM("18").Gravado = .ITEM("18").Total - .ITEM("18").Exento
                                MontoImporteEXTRAS -= mDescanso(1)
                                MontoImporteEXTRAS = IIf(MontoImporteEXTRAS <= 0, 0, MontoImporteEXTRAS)
                            ' If concept 18 has any total, including one carried from an earlier
                            ' week, and neither case above applied, the budget is emptied, so
                            ' fixed hours this week get no exemption.
                            ElseIf .ITEM("18").Total <> 0 And ImporteEXTRAS >= 0 Then
                                .ITEM("EX18").Total += 0
                                .ITEM("18").Exento += 0
                                .ITEM("18").Gravado = .ITEM("18").Total - .ITEM("18").Exento
                                MontoImporteEXTRAS = 0
                            End If
                            ' Horas Fijas
                            mHorasFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mHExtra.HorasExtra_fijas, 0, NumSemanas, AcumEx, .ITEM("10C").Exento_UMA)
                            ' The exempt part of fixed hours is added to EX10, the same item the
                            ' double hours use. Unlike the other helpers, AcumEx is increased here
                            ' by index 1.
                            .ITEM("10C").Cap1 += mHExtra.HorasExtra_fijas
                            .ITEM("10C").Total += mHorasFijas(0)
                            AcumEx += mHorasFijas(1)

                            ImporteEXTRAS = mHorasFijas(1)
                            If ImporteEXTRAS >= MontoImporteEXTRAS And MontoImporteEXTRAS > 0 Then
                                .ITEM("EX10").Total += MontoImporteEXTRAS
                                .ITEM("10C").Exento += MontoImporteEXTRAS
                                .ITEM("10C").Gravado = .ITEM("10C").Total - .ITEM("10C").Exento
                                MontoImporteEXTRAS = 0
                            ElseIf ImporteEXTRAS > 0 And MontoImporteEXTRAS > 0 And ImporteEXTRAS < MontoImporteEXTRAS Then
                                .ITEM("EX10").Total += mHorasFijas(1)
                                .ITEM("10C").Exento += mHorasFijas(1)
                                .ITEM("10C").Gravado = .ITEM("10C").Total - .ITEM("10C").Exento
                                MontoImporteEXTRAS -= mHorasFijas(1)
                                MontoImporteEXTRAS = IIf(MontoImporteEXTRAS <= 0, 0, MontoImporteEXTRAS)
                            ' As with rest days, a non-zero 10C total with no exemption granted
                            ' empties the budget for the rest of the week.
                            ElseIf .ITEM("10C").Total <> 0 And ImporteEXTRAS >= 0 Then
                                .ITEM("EX10").Total += 0
                                .ITEM("10C").Exento += 0
                                .ITEM("10C").Gravado = .ITEM("10C").Total - .ITEM("10C").Exento
                                MontoImporteEXTRAS = 0
                            End If
                            Semana1 = mHExtra.Semana
                        End If
                    Next
                    ' EX10 was reset at the start of this method, but EX17 and EX18 were not.
                    ' Their full current totals are added to EXEN.
                    .ITEM("EXEN").total += .ITEM("EX10").total
                    .ITEM("EXEN").Total += .ITEM("EX17").TOTAL
                    .ITEM("EXEN").Total += .ITEM("EX18").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices triple hours at 3 times the hourly rate (daily wage / 8) and marks the whole amount
    ''' as taxed at index 2. Index 1 stays 0, so nothing is exempt. For example, a daily wage of 240
    ''' and 4 hours gives 30 × 3 × 4 = 360.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim mHorasEXT() As Double = New Double(3) {}
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    '3 horas c/u
                    mHorasEXT(0) = (.SueldoDiario / 8) * 3 * Horas
                    ' TOtal Gravado
                    mHorasEXT(2) = mHorasEXT(0)
                    ' Total Gravado
                    mHorasEXT(2) = mHorasEXT(0)
                End If
                ' With zero or negative hours every element is 0. On an exception the message is
                ' shown and the function returns Nothing.
                Return mHorasEXT
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices double hours at 2 × (daily wage / 8) per hour and splits them against a cap of 5 or
    ''' 10 daily bases. The exempt part is then trimmed so that, together with the incoming AcumEx,
    ''' it does not pass the cap. MontoAnterior and nExentos do not enter the result.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mHorasEXT() As Double = New Double(4) {}
        Dim MontoEXENTO As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Dim EXTRA_ As Double
                    ' Monto exento
                    EXTRA_ = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' multiplicar por 5 o 10 
                    Dim NumExentos As Double
                    ' The count matches NumDobles in the caller, so the cap equals the caller's
                    ' starting weekly budget.
                    NumExentos = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                    ' multiplicar estass 5 o 10 por el exento para obtener el monto exento
                    MontoEXENTO = EXTRA_ * NumExentos
                    ' obtiene horas normales  y triples
                    mHorasEXT(0) = (.SueldoDiario / 8) * 2 * Horas
                    ' cuando es por otro lado si el salario es menor al mínimo
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        ' A worker at or below the minimum wage has the whole amount exempt. Index
                        ' 2 stays 0, so the taxed part is 0.
                        mHorasEXT(1) = mHorasEXT(0)
                        ' total gravado
                        mHorasEXT(3) = mHorasEXT(0)
                    ElseIf mHorasEXT(0) / 2 <= MontoEXENTO Then
                        ' Salario Mayor al Mínimo
                        ' la suma de los exentos 2 días 2 días o lo que sea es menos que los exentos
                        mHorasEXT(1) = mHorasEXT(0) / 2 ' exento
                        ' Above the minimum wage, half is exempt while that half fits under the
                        ' cap. For example, a daily wage of 400 and 10 hours gives 1000, so 500 is
                        ' exempt and 500 taxed when the cap is 500.
                        mHorasEXT(2) = mHorasEXT(0) / 2 ' gravado
                        ' total gravado
                        mHorasEXT(3) = mHorasEXT(0) / 2
                    Else
                        ' Past the cap, the exempt part is the cap and the excess is taxed.
                        mHorasEXT(1) = MontoEXENTO
                        mHorasEXT(2) = mHorasEXT(0) - MontoEXENTO
                        mHorasEXT(3) = MontoEXENTO
                    End If
                    ' validamos contra el acumulado
                    If AcumEx + mHorasEXT(3) > MontoEXENTO Then
                        ' For example, with a cap of 500, AcumEx of 200 and a computed exempt part
                        ' of 500, the exempt part becomes 300 and index 3 becomes 500. Index 2 is
                        ' not recomputed, so in this case the exempt and taxed parts can add up to
                        ' less than index 0.
                        mHorasEXT(1) = MontoEXENTO - AcumEx
                        If mHorasEXT(1) < 0 Then
                            mHorasEXT(1) = 0
                        End If
                        mHorasEXT(3) = MontoEXENTO
                    Else
                        mHorasEXT(3) = AcumEx + mHorasEXT(3)
                    End If
                End If
                ' On an exception the message is shown and Nothing is returned, so the caller's
                ' indexing of the result then fails inside its own Try.
                Return mHorasEXT
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices fixed overtime hours at 2 × (daily wage / 7) per hour, with a cap of always 5 daily
    ''' bases regardless of the period category. The split into exempt and taxed parts depends only
    ''' on the wage, the amount and that cap.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mHorasEXT() As Double = New Double(4) {}
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Dim MontoEXENTO As Double
                    MontoEXENTO = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5
                    ' For example, a daily wage of 350 and 3 hours gives 50 × 2 × 3 = 300.
                    mHorasEXT(0) = (.SueldoDiario / 7) * 2 * Horas
                    ' cuando es por otro lado si el salario es menor al mínimo
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        ' At or below the minimum wage, the whole amount is exempt and index 2
                        ' stays 0.
                        mHorasEXT(1) = mHorasEXT(0)
                        ' total gravado
                        mHorasEXT(3) = mHorasEXT(0)
                    ElseIf mHorasEXT(0) / 2 <= MontoEXENTO Then
                        ' la suma de los exentos 2 días 2 días o lo que sea es menos que los exentos
                        mHorasEXT(1) = mHorasEXT(0) / 2 ' exento
                        mHorasEXT(2) = mHorasEXT(0) / 2 ' gravado
                        ' total gravado
                        mHorasEXT(3) = mHorasEXT(0) / 2
                    Else
                        mHorasEXT(1) = MontoEXENTO
                        mHorasEXT(2) = mHorasEXT(0) - MontoEXENTO
                        mHorasEXT(3) = MontoEXENTO
                    End If
                End If
                ' With zero or negative hours all elements are 0. On an exception, Nothing is
                ' returned after the message.
                Return mHorasEXT
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

End Class
