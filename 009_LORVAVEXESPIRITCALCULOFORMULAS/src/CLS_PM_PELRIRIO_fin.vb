' Computes one worker's final settlement by filling entries of a concept collection keyed by short
' codes such as "10", "EX10", "PGR1" or "DVIG". ProcesarCalculoFiniquito sets the order. Day
' counters come first, then earnings with their exempt and taxable split, then totals and tax,
' then deductions, provisions and the net amount. Later steps read totals that earlier steps left
' in the same collection. For example, EX10 feeds the caps for 17 and 18, concept 42 feeds 44, 44A
' and 54B, and PGR1 must be complete before tax runs, so reordering calls changes results. A
' captured entry (Capturado with Cap1, Cap2 or Cap3) usually takes the place of the computed
' amount, and rates, caps and absence rows come from gPARAMS02 and the shared gdt tables.
Imports ConsoftLogic
Imports ConsoftCore
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports System.Windows.Forms


''' <summary>
''' Final-pay formulas layered on CLS_PM_PELRIRIO. Each method fills Total, and usually Exento and
''' Gravado, for one concept key in mCONCEPTOS. Many methods add their taxable share into PGR1. Each
''' method catches its own exceptions and shows a message box, so the run keeps going with whatever
''' was written before the failure.
''' </summary>
Public Class CLS_PM_PELRIRIO_fin
    Inherits CLS_PM_PELRIRIO

    Private OPERACION As String

    ''' <summary>
    ''' Computes double overtime (10), triple overtime (11) and the 17 and 18 items. It splits each
    ''' into exempt and taxable parts and adds the taxable parts to PGR1. Concepts 10, 17 and 18
    ''' draw on a single exempt cap, each consuming what is left after the earlier ones, so they
    ''' must be handled in this order. mCONCEPTOSHrs is not read here.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

          With mTRABAJADOR : With mCONCEPTOS
                    ' Zeroing these first means a concept whose captured fields match neither
                    ' formula ends with Total 0 and not a value from an earlier run.
                    .Item("10").Total = 0
                    .Item("11").Total = 0
                    .Item("EX10").Total = 0
                    ' The captured hour count for 10 picks the cap multiplier. Cap1 = 6 gives 1,
                    ' and Cap1 = 10 gives 2, doubling the exempt ceiling used for 10, 17 and 18
                    ' alike.
                    Dim double_horas As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)

                    Dim MontoHoraExtraDoble As Double
                    If .Item("10").Capturado = True Then
                        If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                            ' Cap1 alone holds hours: the hourly rate is SueldoDiario / 8, paid
                            ' double. Example: a daily wage of 400 and Cap1 = 4 give 50 × 2 × 4 =
                            ' 400.
                            .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1
                        End If

                        ' Cap2 alone is a direct amount. When Cap1 and Cap2 are both set or both
                        ' zero, Total stays at the 0 written above.
                        If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                            .Item("10").Total = .Item("10").Cap2
                        End If

                        ' Exempt ceiling: the UMA daily value when Exento_UMA is set, else the
                        ' minimum wage, times 5 times double_horas. Example: a base of 100 and
                        ' double_horas 2 give 1000.
                        MontoHoraExtraDoble = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * double_horas
                        ' A worker at or below the minimum wage has the whole amount exempt, and
                        ' nothing is added to PGR1 in this branch.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            .Item("EX10").Total = .Item("10").Total
                            .Item("10").Exento = .Item("10").Total
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else

                            ' Half the pay is exempt while that half fits under the ceiling.
                            ' Example: Total 400 and ceiling 500 give exempt 200 and PGR1 += 200.
                            ' Total 1200 gives exempt 500 and PGR1 += 700.
                            If .Item("10").Total / 2 <= MontoHoraExtraDoble Then
                                .Item("EX10").Total = .Item("10").Total / 2
                                .Item("PGR1").Total += .Item("10").Total / 2

                                .Item("10").Exento = .Item("10").Total / 2
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            Else
                                .Item("EX10").Total = MontoHoraExtraDoble
                                .Item("PGR1").Total += .Item("10").Total - MontoHoraExtraDoble

                                .Item("10").Exento = MontoHoraExtraDoble
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            End If
                        End If
                    End If

                    If .Item("11").Capturado = True Then
                        ' Triple time pays the hourly rate × 3 × Cap1 hours and is fully taxable.
                        ' Example: a daily wage of 400 and 2 hours give 50 × 3 × 2 = 300, all
                        ' added to PGR1.
                        .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1
                        .Item("PGR1").Total += .Item("11").Total

                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                    End If


                    ' Concept 17 uses the daily wage, not the hourly rate, doubled per Cap1 unit.
                    ' Its exemption follows the same half-up-to-ceiling rule, less what EX10
                    ' already used.
                    If .Item("17").Capturado = True Then
                        If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                            .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                        End If

                        If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                            .Item("17").Total = .Item("17").Cap2
                        End If

                        MontoHoraExtraDoble = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * double_horas

                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            .Item("EX17").Total = .Item("17").Total
                            .Item("17").Exento = .Item("17").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else

                            ' The ceiling is shared with EX10. Example: ceiling 500, EX10 300 and
                            ' 17 Total 600 give 300 + 300 > 500, so EX17 = 200 and PGR1 += 400.
                            If .Item("17").Total / 2 + .Item("EX10").Total <= MontoHoraExtraDoble Then
                                .Item("EX17").Total = .Item("17").Total / 2
                                .Item("PGR1").Total += .Item("17").Total / 2

                                .Item("17").Exento = .Item("17").Total / 2
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            Else
                                .Item("EX17").Total = MontoHoraExtraDoble - .Item("EX10").Total
                                .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total

                                .Item("17").Exento = MontoHoraExtraDoble - .Item("EX10").Total
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                            End If
                        End If
                    End If

                    ' Concept 18 repeats the 17 rule, and its share of the ceiling is what remains
                    ' after both EX10 and EX17.
                    If .Item("18").Capturado = True Then
                        If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                            .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                        End If

                        If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                            .Item("18").Total = .Item("18").Cap2
                        End If

                        MontoHoraExtraDoble = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * double_horas

                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            .Item("EX18").Total = .Item("18").Total
                            .Item("18").Exento = .Item("18").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else

                            ' Example: ceiling 1000, EX10 300, EX17 200 and 18 Total 800 give 400
                            ' + 500 ≤ 1000, so half (400) is exempt and 400 goes to PGR1.
                            If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= MontoHoraExtraDoble Then
                                .Item("EX18").Total = .Item("18").Total / 2
                                .Item("PGR1").Total += .Item("18").Total / 2

                                .Item("18").Exento = .Item("18").Total / 2
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            Else
                                .Item("EX18").Total = MontoHoraExtraDoble - .Item("EX10").Total - .Item("EX17").Total
                                .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total

                                .Item("18").Exento = MontoHoraExtraDoble - .Item("EX10").Total - .Item("EX17").Total
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                            End If

                            ' When EX10 and EX17 already exceed the ceiling, the subtraction above
                            ' goes below zero, and EX18 is raised back to 0 here.
                            If .Item("EX18").Total <= 0 Then
                                .Item("EX18").Total = 0
                            End If

                        End If
                    End If


                End With
            End With

        Catch ex As Exception

            ' Shows the error and returns. Values written before the failure stay in mCONCEPTOS,
            ' and the caller's sequence carries on.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Computes the Sunday premium (19) from captured Sundays. The exempt part is one base daily
    ''' amount per Sunday, and the rest is added to PGR1. With nothing captured the concept is left
    ''' unchanged.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

          With mCONCEPTOS
                If .Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And Not .Item("19").Capturado Then
                    ' se calcula automaticamente
                Else
                    ' capturados
                    If .Item("19").Cap2 <> 0 Then
                        ' Cap2 counts Sundays paid at SueldoDiario × PrimaDominical. Example: 2
                        ' Sundays, a daily wage of 400 and a rate of 0.25 give 200.
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                        Dim MontoPrimaDominical As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Exempt up to the base daily value per Sunday. Example: base 100 and 2
                        ' Sundays give a limit of 200. A Total of 300 splits into 200 exempt and
                        ' 100 added to PGR1, and a Total of 200 is fully exempt.
                        If .Item("19").Total > MontoPrimaDominical * .Item("19").Cap2 Then
                            .Item("EX19").Total = MontoPrimaDominical * .Item("19").Cap2
                            .Item("PGR1").Total += (.Item("19").Total - MontoPrimaDominical * .Item("19").Cap2)

                            .Item("19").Exento = MontoPrimaDominical * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                        End If

                    ' Only the Cap1 path checks the exclusion lists and the rest days. A Cap2
                    ' entry is paid without those checks.
                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' As in the payroll, a code excludes the worker only as a whole
                        ' comma-wrapped entry of the parameter list.
                        If (InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",")) Then
                            ' An exclusion clears Capturado and exits, leaving whatever Total,
                            ' EX19 and PGR1 held before.
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        If (InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",")) Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        If (InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",")) Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        ' A worker whose first or second rest day is DOMINGO gets no premium.
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        ' Same formula and exemption as the Cap2 path, with Cap1 as the count of
                        ' Sundays.
                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim MontoPrimaDominical As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If .Item("19").Total > MontoPrimaDominical * .Item("19").Cap1 Then
                            .Item("EX19").Total = MontoPrimaDominical * .Item("19").Cap1
                            .Item("PGR1").Total += (.Item("19").Total - MontoPrimaDominical * .Item("19").Cap1)

                            .Item("19").Exento = MontoPrimaDominical * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                        End If

                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes proportional vacation pay (20A), fully taxable. It stores the day count in 20A.Cap1
    ''' and DVAC. It may also seed 21.Cap1 so the vacation premium later uses that same day count.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    ' Captured: Cap1 is days at the daily wage, otherwise Cap2 is a direct amount.
                    If .Item("20A").Capturado = True Then
                        If .Item("20A").Cap1 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("20A").Total = .Item("20A").Cap2
                        End If
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    Else
                        Dim aniversario As Date

                        ' For every settlement key other than F09, days accrue from the
                        ' anniversary date up to the exit date.
                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                            ' periodo vacacional......
                            Dim VacacionesPeriodoMonto As Double = 0

                            aniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                            ' If the exit falls before the anniversary date returned above, the
                            ' start moves back one year so the span never runs negative.
                            If mFINIQUITO.FechaBaja < aniversario Then aniversario = DateAdd(DateInterval.Year, -1, aniversario)

                            Dim AntiguedadDias As Integer
                            ' The day count includes both ends. Example: an anniversary on 1 March
                            ' and an exit on 10 March give 10 days.
                            AntiguedadDias = DateDiff(DateInterval.Day, aniversario, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1

                            Dim vacacionesDiasAnual As Double
                            Dim VacacionesDiasPeriodo As Double

                            ' Daily accrual is the yearly vacation entitlement / 365. Example: 12
                            ' days a year over 73 days gives 12 / 365 × 73 = 2.4 days.
                            vacacionesDiasAnual = mTRABAJADOR.PrestacionVacaciones / 365

                            VacacionesDiasPeriodo = VacacionesPeriodoMonto
                            VacacionesDiasPeriodo += vacacionesDiasAnual * AntiguedadDias

                            Dim VacacionesMonto As Double = VacacionesDiasPeriodo * mTRABAJADOR.SueldoDiario
                            Dim PrimaVacacionalMonto As Double = (.Item("20A").Total * mTRABAJADOR.PrestacionPrimaVacacional / 100)

                            ' Cap1 keeps the fractional day count. DVAC and 21.Cap1 are filled
                            ' from it below.
                            .Item("20A").Cap1 = VacacionesDiasPeriodo
                            .Item("20A").Total = VacacionesMonto

                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                            Dim auxAntig As Integer

                            ' For F09, whole years of service are used, with both ends counted.
                            ' Example: 800 days become 801 \ 365 = 2. Zero years are raised to 1
                            ' so the factor lookup always gets a positive key.
                            auxAntig = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                            auxAntig \= 365
                            auxAntig = System.Convert.ToInt32(System.Decimal.Truncate(CDec(auxAntig)))
                            auxAntig = IIf(auxAntig <= 0, 1, auxAntig)

                            Dim Vacaciones_dias As Double = 0
                            ' The day count comes from the first row's VACACIONES_DIF, with DBNull
                            ' treated as 0. A Nothing table leaves 0 days. A table with no rows
                            ' fails on Rows(0), and the catch below handles it.
                            Dim _VacacionesRS As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", auxAntig)
                            If _VacacionesRS IsNot Nothing Then
                                Dim _row As DataRow = _VacacionesRS.Rows(0)
                                Vacaciones_dias = IIf(Not IsDBNull(_row("VACACIONES_DIF")), _row("VACACIONES_DIF"), 0)
                            End If

                            .Item("20A").Cap1 = Vacaciones_dias
                            .Item("20A").Total = Vacaciones_dias * mTRABAJADOR.SueldoDiario

                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        End If
                    End If
                    ' DVAC receives the days in every branch, including a captured entry, where
                    ' Cap1 may hold days or 0 if Cap2 was the amount.
                    mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1

                    ' validar prima vacacional
                    If mCONCEPTOS.Item("21").Cap3 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                        If mCONCEPTOS.Item("21").Cap1 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                            mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                            mCONCEPTOS.Item("21").Capturado = True
                        End If
                    End If


                Catch ex As Exception
                    ' On failure, DVAC and concept 21 may not have been updated, because they come
                    ' after the vacation amount.
                    MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Pays the outstanding vacation balance (20B) at the daily wage, fully taxable. The balance
    ''' comes from Cap1 when captured, or from gdtVACACIONESSALDOS when the settlement pays
    ''' vacations.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        Try

          With mTRABAJADOR : With mFINIQUITO : With mCONCEPTOS

                    Dim _VACACIONES() As DataRow
                    Dim VacacionesSaldoDias As Integer = 0
                    Dim PrestacionVacaciones As Integer = 0
                    Dim DuracionVacaciones As Integer = 0

                    ' When 20B is captured, Cap2 and Cap3 are overwritten with 0 below, because
                    ' only the balance is kept in this case.
                    If .Item("20B").Capturado Then
                        VacacionesSaldoDias = .Item("20B").Cap1
                    Else
                        If mFINIQUITO.PagaVac = "SI" Then
                            ' Single quotes in the worker key are doubled so the Select filter
                            ' stays a valid string literal.
                            _VACACIONES = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                            If _VACACIONES.Length > 0 Then
                                ' Only the first matching row is used. The Integer variables round
                                ' fractional values on assignment, so a SALDO of 2.5 becomes 2
                                ' under VB's round-half-to-even rule.
                                VacacionesSaldoDias = _VACACIONES(0).Item("SALDO")
                                PrestacionVacaciones = _VACACIONES(0).Item("PRESTACION")
                                DuracionVacaciones = _VACACIONES(0).Item("DURACION")

                                .Item("20B").Cap1 = VacacionesSaldoDias
                                .Item("20B").Cap2 = PrestacionVacaciones
                                .Item("20B").Cap3 = DuracionVacaciones
                            End If
                        End If
                    End If

                    ' Written back every time, so a worker with no balance row, or with PagaVac
                    ' other than "SI", ends with zeros and Total 0.
                    .Item("20B").Cap1 = VacacionesSaldoDias
                    .Item("20B").Cap2 = PrestacionVacaciones
                    .Item("20B").Cap3 = DuracionVacaciones
                    .Item("20B").Total = VacacionesSaldoDias * mTRABAJADOR.SueldoDiario

                    .Item("20B").Exento = 0
                    .Item("20B").Gravado = .Item("20B").Total

                End With : End With : End With

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Chooses how the vacation premium (21) is computed. A captured entry, or one with Cap3 set,
    ''' goes to the captured routine with Cap2 filled from f_pvaca. Any other entry goes to the
    ''' proportional routine.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

          With mCONCEPTOS : With mTRABAJADOR : With mPERIODO : With mCONCEPTOSANUALES
                    If mCONCEPTOS.Item("21").Capturado Or mCONCEPTOS.Item("21").Cap3 <> 0 Then
                        ' Cap2 is written before the call so the captured routine sees the
                        ' worker's premium percentage.
                        mCONCEPTOS.Item("21").Cap2 = mTRABAJADOR.f_pvaca
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        Exit Function
                    End If
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End With : End With : End With : End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the year-end bonus (30) for the part of the year worked, or takes a captured
    ''' amount. It splits the result against 30 base days, less the exemption already used this year
    ''' in mANUALES.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
          With mTRABAJADOR : With mCONCEPTOS
                    Dim auxAguinaldoDias As Double
                    Dim auxAguinaldoMonto As Double
                    Dim auxAguinaldoCapturado As Double

                    If .Item("30").Capturado Then
                        ' Captured Cap1 and Cap2 are both taken as amounts. Cap1 wins when
                        ' nonzero.
                        If .Item("30").Cap1 <> 0 Then
                            .Item("30").Total = .Item("30").Cap1
                        ElseIf .Item("30").Cap2 <> 0 Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0
                        End If
                    Else
                        ' No Capturados
                        ' Proporcionar
                        Dim inicio As Date = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                        If mFINIQUITO.FechaIngreso >= inicio Then inicio = mFINIQUITO.FechaIngreso

                        Dim AntiguedadDias As Integer
                        Dim tdAusentismos As DataTable
                        Dim query As String
                        Dim Faltas As Integer = 0
                        Dim Incapacidades As Integer = 0

                        tdAusentismos = mTRABAJADOR.GetAusentismos
                        If tdAusentismos IsNot Nothing Then
                            ' Absences of types F, P, X and S between the start and the exit date
                            ' are counted. DataTable.Select expects #MM/dd/yyyy# date literals.
                            query = "(fecha_ausentismo>=#" & Format(inicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            Faltas = tdAusentismos.Select(query).Length
                        End If

                        If gdtINCAPACIDADES IsNot Nothing Then
                            ' Incapacity rows from the shared gdtINCAPACIDADES table for this
                            ' worker within the same dates are added to the days deducted.
                            query = "(CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave, "'", "''") & "') and (fecha>='" & Format(inicio, "dd/MM/yyyy") & "' and fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"
                            Incapacidades = gdtINCAPACIDADES.Select(query).Length
                        End If


                        ' Example: 1 January to 31 March gives 90 days. With 5 absences that
                        ' leaves 85, and with 15 bonus days a year: 15 / 365 × 85 ≈ 3.49 days, × a
                        ' daily wage of 400 ≈ 1397.26.
                        AntiguedadDias = DateDiff(DateInterval.Day, inicio, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                        AntiguedadDias = AntiguedadDias - (Faltas + Incapacidades)

                        Dim proporcion As Double = mTRABAJADOR.PrestacionAguinaldo / 365
                        Dim DiasTrabajados As Integer = AntiguedadDias
                        auxAguinaldoDias = proporcion * DiasTrabajados

                        auxAguinaldoMonto = auxAguinaldoDias * mTRABAJADOR.SueldoDiario

                        .Item("30").Cap1 = proporcion * DiasTrabajados
                        .Item("30").Total = auxAguinaldoMonto

                    End If
                    ' The exempt ceiling is 30 base days less what EX30 already accumulated this
                    ' year, floored at 0. Example: base 100 gives 3000. With 1000 used, 2000
                    ' remains, so a Total of 2500 splits into 2000 exempt and 500 taxable.
                    auxAguinaldoCapturado = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                    auxAguinaldoCapturado = auxAguinaldoCapturado - mANUALES.Item("EX30").AcumuladoAnual

                    auxAguinaldoCapturado = IIf(auxAguinaldoCapturado < 0, 0, auxAguinaldoCapturado)

                    If .Item("30").Total > auxAguinaldoCapturado And auxAguinaldoCapturado > 0 Then
                        .Item("EX30").Total = auxAguinaldoCapturado

                        .Item("30").Exento = auxAguinaldoCapturado
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                    ElseIf .Item("30").Total <= auxAguinaldoCapturado And auxAguinaldoCapturado > 0 Then
                        .Item("EX30").Total = .Item("30").Total

                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                    ElseIf auxAguinaldoCapturado = 0 Then
                        .Item("EX30").Total = 0

                        .Item("30").Exento = 0
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the indemnity amount (32) from a captured entry or from the settlement's amount, months
    ''' or days, in that order. Exento and Gravado are not set here. The exemption step runs later
    ''' in ProcesarCalculoFiniquito.
    ''' </summary>
    Public Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        Try

          With mTRABAJADOR : With mCONCEPTOS
                    ' Captured: Cap1 is days at the daily wage, otherwise Cap2 is an amount.
                    ' Either way the method exits before the settlement fields are read.
                    If .Item("32").Capturado Then
                        If .Item("32").Cap1 <> 0 Then
                            .Item("32").Total = .Item("32").Cap1 * mTRABAJADOR.SueldoDiario

                        ElseIf .Item("32").Cap2 <> 0 Then
                            .Item("32").Total = .Item("32").Cap2
                        Else
                            .Item("32").Total = 0
                        End If
                        Exit Function
                    End If
                    ' Cap1 is back-filled with equivalent days. Example: an amount of 12000 at a
                    ' daily wage of 400 gives Cap1 = 30.
                    If mFINIQUITO.IndemnizacionMonto <> 0 Then
                        .Item("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                        .Item("32").Total = mFINIQUITO.IndemnizacionMonto
                        Exit Function
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months count as 30 days each. Example: 3 months at 400 a day give 90
                        ' days and 36000.
                        .Item("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Item("32").Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                        Exit Function
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Item("32").Cap1 = mFINIQUITO.IndeminizacionDias
                        .Item("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        Exit Function
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes indemnity 32A from captured fields. Otherwise it uses service years, for settlement
    ''' F03 or for workers with 15 or more years of Antiguedad. The result is always fully taxable.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        Try
          With mCONCEPTOS
                    Dim MontoIndemnizacion As Double = IIf(.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If .Item("32A").Capturado Then
                        ' Captured Cap1 is days at the daily wage, otherwise Cap2 is a direct
                        ' amount.
                        If .Item("32A").Cap1 <> 0 Then
                            .Item("32A").Total = mTRABAJADOR.SueldoDiario * .Item("32A").Cap1
                        ElseIf .Item("32A").Cap2 <> 0 Then
                            .Item("32A").Total = .Item("32A").Cap2
                        Else
                            .Item("32A").Total = 0
                        End If
                    Else

                        ' -------- Aqui es cuado (ClaveFiniquito = F03) 
                        Dim AniosTrabajados As Double
                        ' Service years come from AntiguedadDias / 365. A fraction of 0.49 or more
                        ' rounds up to the next whole year, otherwise the fractional value is
                        ' kept. Example: 1000 days give 2.74, so 3 years. 800 days give 2.19,
                        ' which stays 2.19.
                        If mFINIQUITO.ClaveFiniquito = "F03" Then
                            AniosTrabajados = mFINIQUITO.AntiguedadDias
                            AniosTrabajados = AniosTrabajados / 365
                            AniosTrabajados = If(AniosTrabajados - (System.Decimal.Truncate(AniosTrabajados)) >= 0.49, (System.Decimal.Truncate(AniosTrabajados) + 1), (mFINIQUITO.AntiguedadDias / 365))

                            ' Cap1 is the years above × Antiguedad × 365. Example: 3 years and an
                            ' Antiguedad of 2 give 3 × 730 = 2190, paid at the daily wage.
                            .Item("32A").Cap1 = AniosTrabajados * (mTRABAJADOR.Antiguedad * 365)
                            .Item("32A").Total = mTRABAJADOR.SueldoDiario * .Item("32A").Cap1
                        End If

                        ' -------- Aqui es cuado (15 o mas años laborados o menor cantidad de dias indemnizablers) 
                        If mTRABAJADOR.Antiguedad >= 15 Then
                            AniosTrabajados = mFINIQUITO.AntiguedadDias
                            AniosTrabajados = AniosTrabajados / 365
                            AniosTrabajados = If(AniosTrabajados - (System.Decimal.Truncate(AniosTrabajados)) >= 0.49, (System.Decimal.Truncate(AniosTrabajados) + 1), (mFINIQUITO.AntiguedadDias / 365))

                            .Item("32A").Cap1 = AniosTrabajados * (mTRABAJADOR.Antiguedad * 365)
                            .Item("32A").Total = mTRABAJADOR.SueldoDiario * .Item("32A").Cap1

                        End If
                    End If
                    .Item("32A").Exento = 0
                    .Item("32A").Gravado = .Item("32A").Total - .Item("32A").Exento
                End With

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes the retirement bonus (32B) from captured Cap1 as an amount. Otherwise it is left as it
    ''' was, and no exempt or taxable split is made here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

          With mCONCEPTOS
                    If .Item("32B").Capturado = True Then
                        .Item("32B").Total = .Item("32B").Cap1
                    End If
                End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the seniority premium (33). The daily rate is capped at twice the base daily value,
    ''' chosen by AplicaUma = "SI". The amount comes from captured days or from the settlement's
    ''' premium days per year times Antiguedad.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try

          With mCONCEPTOS
                    Dim PrimaAntiguedadMonto As Double

                    PrimaAntiguedadMonto = IIf(.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    If .Item("33").Capturado Then
                        If .Item("33").Cap1 <> 0 Then
                            ' Captured days are paid at the lower of the daily wage and twice the
                            ' base. Example: base 100 and a daily wage of 400 give 200 per day.
                            If mTRABAJADOR.SueldoDiario > (PrimaAntiguedadMonto * 2) Then
                                .Item("33").Total = .Item("33").Cap1 * (PrimaAntiguedadMonto * 2)
                            Else
                                .Item("33").Total = .Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                            End If

                        ElseIf .Item("33").Cap2 <> 0 Then
                            .Item("33").Total = .Item("33").Cap2
                        Else
                            .Item("33").Total = 0
                        End If
                    Else
                        ' Example: a rate of 200, 12 premium days and an Antiguedad of 5 give 200
                        ' × 12 × 5 = 12000. Cap1 records the premium days, not the total days.
                        If mTRABAJADOR.SueldoDiario > (PrimaAntiguedadMonto * 2) Then
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = (PrimaAntiguedadMonto * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                        Else
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                        End If
                    End If
                End With

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the punctuality bonus (40B) from captured Cap1, or keeps any Total already present. It
    ''' adds the whole amount to PGR1 as taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

          With mCONCEPTOS
                    If .Item("40B").Capturado = True Then .Item("40B").Total = .Item("40B").Cap1
                    ' Added to PGR1 even when nothing is captured, so a Total left by an earlier
                    ' step is also counted.
                    .Item("PGR1").Total += .Item("40B").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End With

        Catch ex As Exception

            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Sets the attendance bonus (41A) from captured Cap2, or from Cap1 when Cap2 is zero. It
    ''' copies the amount to 53E and adds it in full to PGR1.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
          With mCONCEPTOS
                    If .Item("41A").Capturado = True Then
                        If .Item("41A").Cap2 <> 0 Then
                            .Item("41A").Total = .Item("41A").Cap2
                        Else
                            .Item("41A").Total = .Item("41A").Cap1
                        End If
                        ' 53E is only updated on the captured path. Otherwise it keeps its earlier
                        ' value.
                        .Item("53E").Total = .Item("41A").Total
                    End If
                    .Item("PGR1").Total += .Item("41A").Total
                    .Item("41A").Exento = 0
                    .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
                End With

        Catch ex As Exception

            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Pays attendance bonus 41C as captured days at the daily wage. It also mirrors the amount
    ''' into 40B as fully taxable, and adds 41C to PGR1.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

          With mTRABAJADOR : With mCONCEPTOS
                    If .Item("41C").Capturado = True Then
                        .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                        ' 40B is overwritten, not added to, and its own PGR1 contribution is not
                        ' added here.
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                    .Item("PGR1").Total += .Item("41C").Total
                    .Item("41C").Exento = 0
                    .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
                End With : End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Liquidates the worker's savings fund (44) as a fully exempt amount. It starts EX44 with it,
    ''' and p_44A_LiquidacionFondoAhorroEmpresa adds to EX44 afterwards, so the two must run in that
    ''' order.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

        Try

          With mCONCEPTOS.Item("44")
                    If .Capturado Then
                        ' Captured: the first nonzero of Cap1, Cap2 or Cap3 is the amount.
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                        .Exento = .Total
                        ' Plain assignment resets EX44 here. The employer part adds to it later.
                        mCONCEPTOS.Item("EX44").Total = .Exento
                    Else
                        ' Balance 54 plus this period's 42 contribution. Example: a balance of
                        ' 5000 and 42 = 300 give 5300, all exempt. Without a 54 balance, 42 is
                        ' added onto whatever 44 already held.
                        If Not mSALDOS.Item("54") Is Nothing Then
                            .Total = mSALDOS.Item("54").Saldo
                            .Exento = mSALDOS.Item("54").Saldo
                        End If
                        .Total += mCONCEPTOS.Item("42").Total
                        .Exento += mCONCEPTOS.Item("42").Total
                        mCONCEPTOS.Item("EX44").Total = .Exento
                    End If
                End With

        Catch ex As Exception

            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Liquidates the employer's savings fund (44A) in the same way as 44, using balance 54A. It
    ''' adds its exempt amount onto EX44.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

        Try

          With mCONCEPTOS.Item("44A")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                        .Exento = .Total
                        ' Accumulates into EX44, so a second run without resetting EX44 would
                        ' count this amount twice.
                        mCONCEPTOS.Item("EX44").Total += .Exento
                    Else
                        If Not mSALDOS.Item("54A") Is Nothing Then
                            .Total = mSALDOS.Item("54A").Saldo
                            .Exento = mSALDOS.Item("54A").Saldo
                        End If
                        .Total += mCONCEPTOS.Item("42").Total
                        .Exento += mCONCEPTOS.Item("42").Total
                        ' Example: EX44 of 5300 from 44, plus 5300 here, gives 10600.
                        mCONCEPTOS.Item("EX44").Total += .Exento
                    End If
                End With

        Catch ex As Exception

            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes food vouchers (45) from worked days and a wage factor, or takes captured Cap1. It
    ''' limits the exempt part to the base daily value per day after the month's earlier vouchers,
    ''' puts that in EX49 and EXEN, and adds the rest to PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mPERIODO : With mTRABAJADOR : With mANUALES : With mCONCEPTOS

                        CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)

                        Dim ValesDespensaDiasTrabajados As Integer

                        ' trabajadores que continuan  o se dan de alta en el periodo
                        If mCONCEPTOS.Item("DVIG").Total <> 0 And mCONCEPTOS.Item("DNOM").Total = 0 Then
                            ValesDespensaDiasTrabajados = mCONCEPTOS.Item("DVIG").Total
                        ElseIf (mCONCEPTOS.Item("DVIG").Total = 0 And mCONCEPTOS.Item("DNOM").Total <> 0) Then
                            ValesDespensaDiasTrabajados = mCONCEPTOS.Item("DNOM").Total
                            '  trabajadores dados de baja el periodo con dias nomina

                        ElseIf mCONCEPTOS.Item("DVIG").Total <> 0 And mCONCEPTOS.Item("DNOM").Total <> 0 Then
                            ValesDespensaDiasTrabajados = mCONCEPTOS.Item("DNOM").Total
                        End If

                        ' Seventh-day and pending days are added. Example: DNOM 13, SEPD 2 and
                        ' DPEND 0 give 15.
                        ValesDespensaDiasTrabajados = ValesDespensaDiasTrabajados + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                        Dim auxValesDespensaMonto As Double
                        ' Monthly cap = base × 30, then prorated per day, which comes to base ×
                        ' days. Example: base 100 and 15 days give 1500.
                        auxValesDespensaMonto = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                        auxValesDespensaMonto = (auxValesDespensaMonto / 30) * ValesDespensaDiasTrabajados

                        Dim ValesDespensaMonto As Double = 0
                        .Item("45").Total = ValesDespensaMonto
                        If .Item("45").Capturado Then
                            ValesDespensaMonto = .Item("45").Cap1
                        Else
                            Dim Factor As Double
                            ' Workers whose type starts with "S" use the ValesDespensaSp factor,
                            ' all others ValesDespensaCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                Factor = gPARAMS02.ValesDespensaSp
                            Else
                                Factor = gPARAMS02.ValesDespensaCp
                            End If
                            ' Example: a daily wage of 400 × 15 days × a factor of 0.1 = 600.
                            ValesDespensaMonto = mTRABAJADOR.SueldoDiario * ValesDespensaDiasTrabajados * Factor
                        End If
                        .Item("45").Total = ValesDespensaMonto

                        ' The exempt split runs only for a nonzero amount with Cap2 zero.
                        ' Otherwise EX49, EXEN and PGR1 are left unchanged.
                        If ValesDespensaMonto <> 0 And .Item("45").Cap2 = 0 Then
                            ' If this amount plus the month's accumulated 45 exceeds the cap, the
                            ' local amount is replaced by the full cap.
                            If auxValesDespensaMonto > 0 AndAlso ValesDespensaMonto + mANUALES.Item("45").AcumuladoMensual > auxValesDespensaMonto Then
                                ValesDespensaMonto = auxValesDespensaMonto
                            End If
                            ' Rounds to a whole number: a fraction above .5 goes up and exactly .5
                            ' goes down. Example: 600.6 gives 601, and 600.5 gives 600.
                            If ValesDespensaMonto - System.Decimal.Truncate(ValesDespensaMonto) > 0.5 Then
                                ValesDespensaMonto = System.Decimal.Truncate(ValesDespensaMonto) + 1
                            Else
                                ValesDespensaMonto = System.Decimal.Truncate(ValesDespensaMonto)
                            End If

                            ' Exempt share is 45's Total while Total plus the month's accumulated
                            ' amount fits the cap, otherwise the cap itself. Example: 600 + 500 ≤
                            ' 1500 gives 600 exempt and 0 added to PGR1.
                            Dim VDProrrateo As Double = IIf((.Item("45").Total + mANUALES.Item("45").AcumuladoMensual) <= auxValesDespensaMonto, .Item("45").Total, auxValesDespensaMonto)
                            .Item("EX49").Total = VDProrrateo
                            .Item("EXEN").Total += .Item("EX49").Total
                            .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)

                            .Item("49").Exento = VDProrrateo
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                        End If

                    End With : End With : End With : End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN " & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the voucher complement (45A) only when captured. Cap2 is a direct amount. Otherwise
    ''' Cap1 is a monthly amount prorated over the adjusted days and capped at 30 base days. The
    ''' whole result is taxable and added to PGR1.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

          With mTRABAJADOR : With mANUALES : With mPERIODO : With mCONCEPTOS
                    ' Reset first, so an uncaptured complement contributes 0 to PGR1.
                    .Item("45A").Total = 0

                    mTRABAJADOR.LoadKardexBasico()

                    Dim totdiasMes As Double = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    Dim DiasTrabVDespensaComp As Double

                    ' dias vales de despensa para el complemento....
                    DiasTrabVDespensaComp = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                    DiasTrabVDespensaComp = DiasTrabVDespensaComp - .Item("DAUS").Total
                    DiasTrabVDespensaComp = DiasTrabVDespensaComp + .Item("DIASO").Total

                    Dim DiasVDespensaProrrateado As Double

                    ' dias vales de despensa para el complemento....
                    DiasVDespensaProrrateado = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                    DiasVDespensaProrrateado = DiasVDespensaProrrateado - mANUALES.Item("DAUS").AcumuladoMensual
                    DiasVDespensaProrrateado = DiasVDespensaProrrateado + mANUALES.Item("DIASO").AcumuladoMensual

                    Dim Factor As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Cap = 30 base days, rounded to a whole amount. Example: 103.74 × 30 = 3112.2
                    ' gives 3112.
                    Dim VDespensaProrrateado As Double = Factor * 30
                    VDespensaProrrateado = Math.Round(VDespensaProrrateado, 0)

                    If .Item("45A").Capturado Then
                        'mejoras v4.8 no procesara complemento 
                        If .Item("45A").Cap2 <> 0 Then
                            .Item("45A").Total = .Item("45A").Cap2
                        Else
                            ' Example: a Cap1 of 1500 and 20 adjusted days give 1500 / 30 × 20 =
                            ' 1000, kept below the cap.
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * DiasTrabVDespensaComp
                            If .Item("45A").Total > VDespensaProrrateado Then .Item("45A").Total = VDespensaProrrateado
                        End If
                    End If

                    .Item("PGR1").Total += .Item("45A").Total

                    .Item("45A").Exento = 0
                    .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

                End With : End With : End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Liquidates the savings box (49Y) from captured Cap1, or else from the balance under key 64.
    ''' With neither, the concept keeps its earlier Total.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try

          With mCONCEPTOS.Item("49Y")
                    If .Capturado Then
                        .Total = .Cap1
                    ElseIf Not mSALDOS.Item("64") Is Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets savings-box interest (49Z) only from captured Cap1. Otherwise it is left as it was.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try

          With mCONCEPTOS.Item("49Z")
                    If .Capturado Then
                        .Total = .Cap1
                    End If
                End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable entry point for settlement income tax. It passes through to
    ''' CalculaISRFiniquitoIncisoC and reports any failure in a message box.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, AplicaPagoSubs As Boolean)
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sets the voucher deduction (53): captured Cap1, otherwise it mirrors 45's Total, with a
    ''' negative 45 becoming 0.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

          With mCONCEPTOS
                    If .Item("53").Capturado Then
                        .Item("53").Total = .Item("53").Cap1
                    ElseIf .Item("45").Total < 0 Then
                        .Item("53").Total = 0
                    Else
                        .Item("53").Total = .Item("45").Total
                    End If
                End With

        Catch ex As Exception

            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the savings-fund refund deduction (54B). It takes captured fields, or the worker
    ''' and employer balances plus twice the period's 42 contribution, less what 54B already
    ''' deducted this year.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim acumuladoFondoP As Double = mANUALES.Item("54B").AcumuladoAnual

            With mCONCEPTOS : With mCONCEPTOS.Item("54B")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        If Not mSALDOS.Item("54") Is Nothing Then
                            ' Example: balances of 5000 and 5000, 42 = 300 and 0 already deducted
                            ' give 5000 + 5000 + 600 − 0 = 10600. A missing 54A counts as 0, while
                            ' a missing 54 leaves 54B unchanged.
                            .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") Is Nothing, 0, mSALDOS.Item("54A").Saldo) + (mCONCEPTOS.Item("42").Total * 2) - acumuladoFondoP
                        End If
                    End If
                End With : End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the union fee (58) only from captured Cap1, or for workers still active (DVIG
    ''' nonzero) in category "S". It uses the fixed CuotaSindicalMonto when set, otherwise 3% of the
    ''' daily wage per day.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

          With mTRABAJADOR : With mCONCEPTOS
                    Dim CuotaSindicalTope As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("58").Total = 0

                    ' ------------- se calcula la sindical con el 3% del la base sindical-----------
                    If .Item("58").Capturado = True Then
                        .Item("58").Total = .Item("58").Cap1
                    ElseIf .Item("DVIG").Total <> 0 Then    ' solo los que continuan en la empresa y no se calcula automatico
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        Else
                            If mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                                Dim SindicalDias As Double
                                ' Union days are worked plus pending days less absences. Example:
                                ' 15 + 0 − 1 = 14 days at a daily wage of 400 × 0.03 = 168.
                                SindicalDias = .Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total
                                .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * SindicalDias

                            End If
                        End If
                    End If
                End With : End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Tops the 58A deduction up to a monthly total of 69. It applies only for company keys 009 or
    ''' 012, category "S" workers with at least one payroll day. A captured Cap1 takes its place.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

          With mCONCEPTOS : With mANUALES : With mTRABAJADOR
                    If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso (.CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1) Then
                        If mCONCEPTOS.Item("58A").Capturado = True Then
                            mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                        Else
                            If mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                ' Example: 40 already deducted this month gives 29. At 69 or more
                                ' the Total is left as it was.
                                mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                            End If
                        End If
                    End If
                End With : End With : End With

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 58A for deduction 58B, with a monthly total of 5. Example: 2 already deducted
    ''' gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

          With mCONCEPTOS : With mANUALES : With mTRABAJADOR
                    If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso (.CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1) Then
                        If mCONCEPTOS.Item("58B").Capturado = True Then
                            mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                        Else
                            If mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                            End If
                        End If
                    End If
                End With : End With : End With

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Tops the housing-insurance deduction (66) up to the bimonthly PolizaSeguroInfonavit amount,
    ''' only when credit deduction 56 is nonzero. It is otherwise forced to 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
          With mCONCEPTOS : With mANUALES
                    ' -------- el concepto 66 se procesaba no importando si el trabajador continuaba laborando o era dado de baja
                    If mCONCEPTOS.Item("56").Total <> 0 Then
                        If mCONCEPTOS.Item("66").Capturado Then
                            mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                        Else
                            If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                ' Example: a policy of 15 with 10 already deducted this bimester
                                ' gives 5.
                                mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                            Else
                                mCONCEPTOS.Item("66").Total = 0
                            End If
                        End If
                    Else
                        ' solo para que no acumule en el poliza+sinfonavit
                        mCONCEPTOS.Item("66").Total = 0
                    End If

                End With : End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts incapacity days (DINCAP) as absences of type 'I' within the cut-off or period dates,
    ''' or uses captured Cap1.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

          With mTRABAJADOR : With mPERIODO : With mCONCEPTOS
                    Dim inicial As Date
                    Dim final As Date

                    Dim tdAusentismos As DataTable
                    Dim Incapacidades As Integer = 0
                    Dim query As String

                    If .Item("DINCAP").Capturado Then
                        .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    Else
                        ' TipoCorteIncapacidades "A" uses the cut-off dates, any other value uses
                        ' the period dates.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            inicial = mPERIODO.FechaCorteInicial
                            final = mPERIODO.FechaCorteFinal
                        Else
                            inicial = mPERIODO.FechaInicial
                            final = mPERIODO.FechaFinal
                        End If

                        ' A movement date inside the range moves the start to it, so days before
                        ' the latest movement are not counted.
                        If mTRABAJADOR.FechaUltimoMov >= inicial And mTRABAJADOR.FechaUltimoMov <= final Then
                            inicial = mTRABAJADOR.FechaUltimoMov
                        End If

                        tdAusentismos = mTRABAJADOR.GetAusentismos
                        If tdAusentismos IsNot Nothing Then
                            query = "(fecha_ausentismo>=#" & Format(inicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(final, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                            Incapacidades = tdAusentismos.Select(query).Length
                        End If

                        ' dias ingresados por incapacidades
                        .Item("DINCAP").Total = Incapacidades

                    End If
                End With : End With : End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absence days (DIASF) from gdtFALTAS rows for the worker, only when
    ''' PagoVigencia is "NO". A captured Cap1 takes its place, and otherwise DIASF is left
    ''' unchanged.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
          With mTRABAJADOR : With mPERIODO : With mCONCEPTOS
                    Dim DiasFaltas As Integer = 0
                    If .Item("DIASF").Capturado Then
                        .Item("DIASF").Total = .Item("DIASF").Cap1
                        Exit Function
                    End If

                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim query As String
                        Dim inicial As Date
                        Dim final As Date
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            inicial = mPERIODO.FechaCorteInicial
                            final = mPERIODO.FechaCorteFinal
                        Else
                            inicial = mPERIODO.FechaInicial
                            final = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= inicial And mTRABAJADOR.FechaUltimoMov <= final Then
                            inicial = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Rows are matched on the cve146 column against the worker key, with
                        ' quotes doubled.
                        query = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "')"
                        DiasFaltas = gdtFALTAS.Select(query).Length

                        ' Payroll type "1" is limited to 6 absence days. Example: 8 rows count as
                        ' 6.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasFaltas > 6 Then
                            DiasFaltas = 6
                        End If
                        .Item("DIASF").Cap1 = DiasFaltas
                        .Item("DIASF").Total = DiasFaltas
                    End If
                End With : End With : End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes worked days (DVIG) as days worked less vacation days, or takes Cap1 when set or
    ''' captured. It is clamped at 0, so DVAC must already be filled.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

          With mTRABAJADOR : With mPERIODO : With mCONCEPTOS
                    If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1

                    ElseIf gPARAMS02.PagoConfianza Then

                        ' With PagoConfianza set, a non-"SA" worker in a month-end period of 15 or
                        ' more days who worked over 15 days is limited to 15. Example: 16 worked
                        ' and DVAC 3 give 12.
                        If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
                            If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                        End If

                    Else
                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                    End If
                    If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                End With : End With : End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absences of the listed types between the period's cut-off dates into DAUS and
    ''' subtracts them from DVIG. DVIG must already hold worked days when this runs.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

          With mTRABAJADOR : With mPERIODO : With mCONCEPTOS
                    Dim AuxMes As Integer = CInt(mPERIODO.FechaCorteFinal.Month.ToString) - 1
                    Dim AuxAnio As Integer = mPERIODO.FechaCorteFinal.Year.ToString

                    If AuxMes <= 0 Then
                        AuxMes = 12
                        AuxAnio = AuxAnio - 1
                    End If

                    Dim AuxInicial As Date = CDate("23" & "/" & AuxMes & "/" & AuxAnio)
                    Dim AuxFinal As Date = CDate("22" & "/" & mPERIODO.FechaCorteFinal.Month.ToString & "/" & mPERIODO.FechaCorteFinal.Year.ToString)

                    Dim tdAusentismos As DataTable
                    Dim faltas As Integer = 0
                    Dim query As String


                    'obtengo los ausentismos del periodo anterior para descontarlo al acumulado
                    tdAusentismos = mTRABAJADOR.GetAusentismos
                    If tdAusentismos IsNot Nothing Then
                        query = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                        faltas = tdAusentismos.Select(query).Length
                    End If

                    .Item("DAUS").Total = 0

                    .Item("DAUS").Total = faltas
                    .Item("DVIG").Total -= .Item("DAUS").Total

                    ' Clamped so absences exceeding worked days leave DVIG at 0.
                    If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0

                End With : End With : End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds net pay (TOTA = PERC − DEDU) to a whole amount. The leftover cents go to REDO and
    ''' into DEDU so that PERC − DEDU still equals TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                ' Example: 1234.56 rounds to 1235, and the leftover −0.44 goes to REDO and is
                ' added to DEDU, giving PERC − DEDU = 1235. Math.Round rounds a .5 to the even
                ' number, so 1234.5 becomes 1234.
                Dim aux As Double = System.Math.Round(.Item("TOTA").Total, 0)
                Dim sobrante As Double = .Item("TOTA").Total - aux
                sobrante = System.Math.Round(sobrante, 2)

                .Item("REDO").Total = sobrante
                .Item("TOTA").Total = aux
                .Item("DEDU").Total += .Item("REDO").Total
            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Wraps EXENTOS_INDEMNIZACION_G_ so a failure is shown and the settlement sequence continues.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs one worker's whole settlement against the shared collections in a fixed order. Each
    ''' step reads totals the earlier ones wrote. Unlike the single-concept methods, it rethrows
    ''' after showing an error, so the caller learns of the failure.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO, LiqPrestamos As Boolean)
        Try

            ' Day counters run first because the amount routines read DIASF, DINCAP, DAUS, DVAC,
            ' DVIG and DNOM.
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The seventh-day counter is only computed for weekly periods, so SEPD is otherwise
            ' left as the other steps find it.
            If mPERIODO.Categoria.Trim = "SEMANAL" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Overtime fills EX10, and the 17 and 18 exemptions depend on it, all inside this one
            ' call.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Proportional vacations run before the vacation premium because they may seed 21.Cap1
            ' and mark it captured.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' The indemnity exemption runs after 32, 32A, 32B and 33 are all set.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Fund contribution 42 must be computed before the fund liquidations and the 54B
            ' refund, which add it in.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ' The worker fund runs before the employer fund because it assigns EX44 and the
            ' employer step adds to it.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)


            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Totals of perceptions, exempt and taxable income follow every step that adds to PGR1
            ' or EXEN, so tax sees the full taxable base.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' Income tax runs once PGR1 is final. AplicaPagoSubs comes from the settlement record.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The housing credit and its insurance are only deducted for a worker with worked days
            ' in the period.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Perceptions and deductions are totalled again after every deduction so the payment
            ' and percentage steps use final figures.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            ' Rethrows after the message so the caller can stop or roll back instead of saving a
            ' partial settlement.
            Throw
        End Try
    End Sub

End Class
