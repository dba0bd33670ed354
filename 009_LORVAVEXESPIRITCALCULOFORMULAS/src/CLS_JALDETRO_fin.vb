' Calculates a leaving worker's settlement payroll on top of CLS_JALDETRO. Each formula reads and
' writes CLS_CONCEPTO entries of mCONCEPTOS by string key, setting Total, the Cap1 to Cap3 inputs,
' Exento and Gravado. A concept flagged Capturado usually takes its amount from the captured caps.
' Otherwise the formula derives it from the worker, the period, the settlement record mFINIQUITO,
' the annual figures in mANUALES, the saved balances in mSALDOS, global tables and the gPARAMS02
' parameters. Formulas share running buckets such as PGR1, PGR3, EXEN and EX44 and exemption pools
' such as EX10, EX17 and EX18, so ProcesarCalculoFiniquito fixes the order: day counts,
' perceptions, exemptions, totals, tax and deductions, provisions and final totals. The formula
' methods hand back nothing, since their results live only in the concept objects, and they show
' their own errors in a message box so the run continues; only ProcesarCalculoFiniquito rethrows.
Imports ConsoftCore
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
''' <summary>
''' Adds the settlement versions of the payroll formulas to CLS_JALDETRO. d_51_ISPT_FIN_,
''' d_51_ISPT_ProyectaSUBSMen_FIN and c_DINCAP_DiasIncapacidadEGFIN are Overridable, so a derived
''' class can replace those steps while keeping the call order that ProcesarCalculoFiniquito sets.
''' </summary>
Public Class CLS_JALDETRO_fin
    Inherits CLS_JALDETRO

    Dim OPERACION As String
#Region "DEFINICION_DE_FORMULAS_FINIQUITOS"
    ''' <summary>
    ''' Turns pending days DPEND into pay on concept 05. Cap1 of 05 mirrors the day count, Total is
    ''' the days times the daily wage, and the whole amount is marked taxable and added to PGR1.
    ''' </summary>
    Public Function p_05_DiasPendientesFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Resetting DPEND first means an uncaptured settlement pays 0 pending days, while
                ' PGR1 is still added to.
                .Item("DPEND").Total = 0
                ' A captured DPEND pays only its Cap1 days. When Cap1 is 0, neither 05's Cap1 nor
                ' its Total is rewritten here, so the Total that 05 already held is what gets
                ' added to PGR1 below.
                If .Item("DPEND").Capturado = True Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                            .Item("DPEND").Total = .Item("DPEND").Total
                        End If
                        .Item("05").Cap1 = .Item("DPEND").Total
                        ' Pending days are paid at the daily wage and are taxable in full.
                        ' Example: 3 * 400 = 1200.
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' DPEND was zeroed just above, so on this path 05 ends with Cap1 0 and Total 0
                    ' and adds nothing to PGR1.
                    .Item("05").Cap1 = .Item("DPEND").Total
                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                End If
                ' PGR1 is a running total that several formulas in this class add to, so calling
                ' this method twice in one run adds 05 twice.
                .Item("PGR1").Total += .Item("05").Total
                ' Exento is forced to 0 after the total is known, so Gravado always equals the
                ' full 05 amount.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            ' The error is only shown. Control returns to the caller and the run continues with
            ' whatever 05 and PGR1 held when the step failed; the other formula methods here
            ' handle errors the same way.
            MessageBox.Show("p_05_DiasPendientesFIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices overtime concepts 10 and 11 and the day-based concepts 17 and 18, and splits each
    ''' into exempt and taxable parts. Exempt amounts go to EX10, EX17 and EX18. The taxable
    ''' remainder of each is added to PGR1, and Exento and Gravado are set on the concept itself.
    ''' The three exempt concepts draw on one pool, so they are handled in the order 10, 17, 18.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Only 10, 11 and EX10 are cleared up front. Concepts 17 and 18 and their EX17 and
                ' EX18 keep earlier values when not captured, and the 18 block reads EX17 either
                ' way.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                Dim mDIAS As Integer
                ' mDIAS comes from the hours keyed on concept 10 and is read before the Capturado
                ' check. Concepts 17 and 18 therefore size their pools from 10's hours even when
                ' 10 itself was not captured.
                mDIAS = IIf(.Item("10").Cap1 < 9, 1, 2)
                If .Item("10").Capturado = True Then
                    ' Cap1 holds hours to price and Cap2 a ready amount. A total is set only when
                    ' exactly one of the two is non-zero.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        ' Double-time pay is the hourly rate (daily wage / 8) times 2 times the
                        ' hours. Example: 400 / 8 * 2 * 6 hours = 600. If both Cap1 and Cap2 are
                        ' set, neither branch applies and the total stays at 0.
                        .Item("10").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If
                    ' A ready amount in Cap2 becomes the total unchanged and then goes through the
                    ' same exemption split as priced hours.
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    Dim mImporteEXENTO As Double
                    ' The exemption pool is 5 times the daily UMA or the minimum wage, chosen by
                    ' Exento_UMA, times mDIAS. Example: a base of 100 and 6 hours gives 100 * 5 *
                    ' 1 = 500; 9 or more hours double it to 1000.
                    mImporteEXENTO = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mDIAS
                    ' Workers at or below the minimum wage get the whole amount as exempt, and
                    ' nothing is added to PGR1 on this path.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ' Above the minimum wage, half the pay is exempt when that half fits in the
                    ' pool. Example: a total of 600 against a pool of 500 gives EX10 300, Exento
                    ' 300 and Gravado 300, and PGR1 grows by 300.
                    ElseIf .Item("10").Total / 2 <= mImporteEXENTO Then
                        .Item("EX10").Total = .Item("10").Total / 2
                        .Item("PGR1").Total += .Item("10").Total / 2
                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        .Item("EX10").Total = mImporteEXENTO
                        .Item("PGR1").Total += .Item("10").Total - mImporteEXENTO
                        .Item("10").Exento = mImporteEXENTO
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If
                End If

                ' Concept 11 reads only Cap1 hours. A Cap2 amount is ignored, and a captured Cap1
                ' of 0 gives a total of 0.
                If .Item("11").Capturado = True Then
                    ' Triple-time hours are always fully taxable and go straight into PGR1 with no
                    ' exemption.
                    .Item("11").Total = mTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ' Concept 17 prices whole days rather than hours: the daily wage times 2 times
                ' Cap1. Example: 400 * 2 * 1 day = 800. As for 10, a Cap2 amount is used only when
                ' Cap1 is 0.
                If .Item("17").Capturado = True Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    Dim mImporteEXENTO As Double
                    mImporteEXENTO = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mDIAS
                    ' Minimum-wage workers get the whole of 17 as exempt and nothing goes to PGR1,
                    ' however much of the pool EX10 has used.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    ' Concepts 10, 17 and 18 share one exemption pool. Each can exempt half its
                    ' amount, but only out of what earlier concepts left, so 10 must be calculated
                    ' before 17 and 17 before 18. Example: with a base of 100 and mDIAS 1 the pool
                    ' is 500. If EX10 is 300 and 17 totals 800, half of 17 plus EX10 is 700, which
                    ' is over 500. EX17 therefore gets 200 and the other 600 of concept 17 goes to
                    ' PGR1.
                    ElseIf .Item("17").Total / 2 + .Item("EX10").Total <= mImporteEXENTO Then
                        ' Example: with a pool of 500, EX10 100 and 17 totalling 600, 300 + 100
                        ' fits, so EX17 is 300 and the other 300 goes to PGR1.
                        .Item("EX17").Total = .Item("17").Total / 2
                        .Item("PGR1").Total += .Item("17").Total / 2
                        .Item("17").Exento = .Item("17").Total / 2
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        .Item("EX17").Total = mImporteEXENTO - .Item("EX10").Total
                        .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                        .Item("17").Exento = mImporteEXENTO - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                End If

                ' Concept 18 is priced like 17, in days at double the daily wage, but its
                ' exemption must fit beside both EX10 and EX17 in the shared pool.
                If .Item("18").Capturado = True Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    Dim mImporteEXENTO As Double
                    mImporteEXENTO = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mDIAS
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Half of 18 is exempt only if it fits beside EX10 and EX17 in the pool.
                        ' Example: with a pool of 500, EX10 300, EX17 200 and 18 totalling 400,
                        ' 200 + 500 exceeds 500, so EX18 is 500 - 300 - 200 = 0 and all 400 of 18
                        ' goes to PGR1.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= mImporteEXENTO Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = mImporteEXENTO - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = mImporteEXENTO - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' EX18 is floored at 0 once the earlier concepts have used the whole pool.
                        If .Item("EX18").Total <= 0 Then
                            .Item("EX18").Total = 0
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works out concept 20A, the vacation pay owed for the leaving year, together with its premium
    ''' 21 and the premium's exemption EX21. A captured 20A uses a Cap2 amount or Cap1 days.
    ''' Otherwise days accrue per calendar day from the last anniversary reached to the leaving
    ''' date. Both paths update DVAC and 21's caps, which p_21_PRIMA_VACACIONAL_FIN_ and later steps
    ''' read, and both add the taxable amounts to PGR1.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        With mTRABAJADOR
            With mPERIODO
                With mANUALES
                    With mCONCEPTOS
                        Try
                            Dim d1 As Date
                            Dim mDiasVacPorAño As Double
                            ' Day and month are both 01, so the date reads the same in any
                            ' culture. Counting starts on 1 January of the leaving year, or on the
                            ' hire date if that is later.
                            d1 = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                            If mFINIQUITO.FechaIngreso >= d1 Then d1 = mFINIQUITO.FechaIngreso
                            ' The absence and incapacity counts cover the window from d1 to the
                            ' leaving date and come from the worker's own absence table. If
                            ' GetAusentismos returns Nothing, both counts stay at their default of
                            ' 0.
                            Dim dtAUSENTISMOS As DataTable
                            Dim vlSql As String
                            Dim mNumAusentismos, mNumIncapacidades As Integer
                            dtAUSENTISMOS = mTRABAJADOR.GetAusentismos
                            If dtAUSENTISMOS IsNot Nothing Then
                                ' DataTable.Select needs date literals between # signs in
                                ' month/day/year order, whatever the regional settings are.
                                vlSql = "(fecha_ausentismo>=#" & Format(d1, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                                mNumAusentismos = dtAUSENTISMOS.Select(vlSql).Length

                                vlSql = "(fecha_ausentismo>=#" & Format(d1, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                                mNumIncapacidades = dtAUSENTISMOS.Select(vlSql).Length
                            End If
                            ' A captured 20A never accrues days, so the absence counts above
                            ' matter only on the uncaptured path.
                            If .Item("20A").Capturado = True Then
                                ' A Cap2 amount on its own is used as the pay and leaves DVAC and
                                ' 21's Cap1 untouched. If both caps are non-zero, none of the
                                ' branches applies and 20A's previous Total is what is added to
                                ' PGR1.
                                If .Item("20A").Cap2 <> 0 And .Item("20A").Cap1 = 0 Then
                                    .Item("20A").Total = .Item("20A").Cap2
                                ElseIf .Item("20A").Cap1 <> 0 And .Item("20A").Cap2 = 0 Then
                                    ' Example: 6 captured days * 400 = 2400, DVAC grows by 6 and
                                    ' 21's Cap1 becomes 6.
                                    .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario

                                    ' Captured days also feed DVAC and the premium's day count,
                                    ' which later steps read.
                                    .Item("DVAC").Total += .Item("20A").Cap1
                                    .Item("21").Cap1 = .Item("20A").Cap1
                                ' Both caps at 0 clears 20A, DVAC and the premium's day count, so
                                ' nothing is paid and no premium is derived below.
                                ElseIf .Item("20A").Cap1 = 0 And .Item("20A").Cap2 = 0 Then
                                    .Item("20A").Total = 0
                                    .Item("DVAC").Total = 0
                                    .Item("21").Cap1 = 0
                                End If
                                .Item("PGR1").Total += .Item("20A").Total

                                .Item("20A").Exento = 0
                                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                                ' Premium 21 is 20A times f_pvaca percent, and Cap2 records the
                                ' percent. Example: 1920 * 25 / 100 = 480. When 20A is 0, the
                                ' premium keeps whatever value it already had.
                                If .Item("20A").Total <> 0 Then
                                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                    .Item("21").Total = .Item("20A").Total * (mTRABAJADOR.f_pvaca / 100)
                                End If
                            Else
                                ' The "EXTRA" key computes nothing on this path, so 20A and 21
                                ' keep their previous values.
                                If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then
                                    ' dblDVACTomadoParcial is fixed at 0, so the accrued days
                                    ' below make up the whole vacation count.
                                    Dim dblDVACTomadoParcial As Double
                                    dblDVACTomadoParcial = 0
                                    Dim Fecha1erAniversario As Date
                                    ' The accrual starts from an anniversary of FechaIngreso found
                                    ' by fnUltimoAniversario. d1 above is used only for the
                                    ' absence window, not for this day count.
                                    Fecha1erAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                                    ' If the leaving date comes before the anniversary that was
                                    ' found, the count goes back one year to the anniversary
                                    ' actually reached.
                                    If mFINIQUITO.FechaBaja < Fecha1erAniversario Then Fecha1erAniversario = DateAdd(DateInterval.Year, -1, Fecha1erAniversario)
                                    Dim intDiasTrabajados As Integer
                                    ' The count includes both ends: an anniversary on 1 March and
                                    ' a leaving date on 10 March give 10 days.
                                    intDiasTrabajados = DateDiff(DateInterval.Day, Fecha1erAniversario, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday) + 1
                                    ' A positive Dias_AntiguedadVig replaces the calendar count
                                    ' completely.
                                    If mTRABAJADOR.Dias_AntiguedadVig > 0 Then
                                        intDiasTrabajados = mTRABAJADOR.Dias_AntiguedadVig
                                    End If
                                    ' For CE, SA, SE and CH only absences are subtracted. Other
                                    ' factor types subtract absences and incapacities, and only on
                                    ' payroll types 3, 5 and 6.
                                    If mTRABAJADOR.TipoFactor <> "CE" And mTRABAJADOR.TipoFactor <> "SA" And mTRABAJADOR.TipoFactor <> "SE" And mTRABAJADOR.TipoFactor <> "CH" Then
                                        If mPERIODO.TipoNomina = "3" Or mPERIODO.TipoNomina = "5" Or mPERIODO.TipoNomina = "6" Then
                                            intDiasTrabajados = intDiasTrabajados - (mNumAusentismos + mNumIncapacidades) 'si es nomina sindical no cuenta sus dias de incapacidades como trabajados para el calculo de la prima vacacional proporcional por tomar en cuenta
                                        End If
                                    Else
                                        intDiasTrabajados = intDiasTrabajados - (mNumAusentismos)
                                    End If
                                    ' PrestacionVacaciones is divided by 365 in every year, leap
                                    ' years included, to give the days earned per calendar day.
                                    mDiasVacPorAño = mTRABAJADOR.PrestacionVacaciones / 365
                                    Dim mDiasVac, mPrimaOtorgada, mMontoVacaciones As Double

                                    mDiasVac = dblDVACTomadoParcial
                                    ' Entitlement accrues per calendar day. Example: 12 days a
                                    ' year over 146 days gives 4.8 days, and 4.8 * 400 = 1920.
                                    mDiasVac += mDiasVacPorAño * intDiasTrabajados
                                    mMontoVacaciones = mDiasVac * mTRABAJADOR.SueldoDiario
                                    mPrimaOtorgada = .Item("20A").Total * (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                                    ' The accrued days replace DVAC and 20A's Cap1 outright,
                                    ' whereas the captured path adds Cap1 to DVAC.
                                    .Item("DVAC").Total = mDiasVac
                                    .Item("20A").Cap1 = mDiasVac
                                    .Item("20A").Total = mMontoVacaciones
                                    ' All of 20A is taxable, so its full amount goes to PGR1.
                                    .Item("PGR1").Total += mMontoVacaciones
                                    .Item("20A").Exento = 0
                                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                                    ' A captured premium takes its source in order: Cap1 days at
                                    ' f_pvaca, then a Cap2 percent applied to the accrued days,
                                    ' then a Cap3 amount. With all three at 0, the premium keeps
                                    ' its earlier total.
                                    If .Item("21").Capturado Then
                                        If .Item("21").Cap1 <> 0 Then
                                            ' Example: 5 captured days * 400 * 25 / 100 = 500, and
                                            ' Cap2 is then set to the percent used.
                                            .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                            .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                        ElseIf .Item("21").Cap2 <> 0 Then
                                            ' Example: 4.8 accrued days * 400 * 30 / 100 = 576,
                                            ' using the captured percent instead of f_pvaca.
                                            .Item("21").Total = mDiasVac * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                                        ElseIf .Item("21").Cap3 <> 0 Then
                                            ' A Cap3 amount is taken as the premium as it stands,
                                            ' with no days or percent applied.
                                            .Item("21").Total = .Item("21").Cap3
                                        End If
                                    Else
                                        ' An uncaptured premium is worked out from the same
                                        ' accrued days. Example: 4.8 * 400 * 25 / 100 = 480.
                                        .Item("21").Cap1 = mDiasVac
                                        .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                        .Item("21").Total = mDiasVac * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                    End If
                                End If
                            End If
                            ' The exemption step runs after either path whenever 21 is positive. A
                            ' zero or negative premium leaves EX21, Exento and Gravado as they
                            ' were.
                            Dim mImporteEXENTO, mACUMULADO As Double
                            If .Item("21").Total > 0 Then
                                ' The vacation premium can be exempt up to 15 times the daily UMA
                                ' or minimum wage, less what EX21 has already exempted this year.
                                ' In the year's first period the full ceiling is available.
                                mImporteEXENTO = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                                If mANUALES IsNot Nothing Then
                                    ' mConc is the annual entry for EX21, and its AcumuladoAnual
                                    ' is the exemption already used this year.
                                    Dim mConc As CLS_CONCEPTO = mANUALES.Item("EX21")
                                    If mPERIODO.IsAnioInicio Then
                                        mACUMULADO = mImporteEXENTO
                                    Else
                                        mACUMULADO = mImporteEXENTO - mConc.AcumuladoAnual
                                    End If
                                    ' Example: with a ceiling of 1500 and 1200 already exempt, 300
                                    ' is left. A premium of 480 then gets EX21 300, and 180 goes
                                    ' to PGR1. If more than the premium is left, the whole premium
                                    ' is exempt.
                                    If mACUMULADO < 0 Then mACUMULADO = 0
                                    ' When the remaining ceiling exactly equals the premium, the
                                    ' Else branch runs. It exempts the same amount and adds 0 to
                                    ' PGR1, so the result is the same.
                                    If mACUMULADO > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = mACUMULADO
                                        .Item("PGR1").Total += .Item("21").Total - mACUMULADO
                                        .Item("21").Exento = mACUMULADO
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                Else
                                    ' With no annual figures the full ceiling is used, so prior
                                    ' exemptions in the year are not taken into account on this
                                    ' path.
                                    If .Item("21").Total > mImporteEXENTO Then
                                        .Item("EX21").Total = mImporteEXENTO
                                        .Item("PGR1").Total += .Item("21").Total - mImporteEXENTO
                                        .Item("21").Exento = mImporteEXENTO
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If
                            End If


                        Catch ex As Exception
                            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
                        End Try
                    End With
                End With
            End With
        End With
    End Function

    ''' <summary>
    ''' Pays concept 20B, the balance of vacation days still owed, at the daily wage. The day count
    ''' comes from a capture or, when the settlement pays vacations, from the first matching row of
    ''' the global gdtVACACIONESSALDOS table, whose SALDO, PRESTACION and DURACION are kept in Cap1
    ''' to Cap3.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mTRABAJADOR
                With mFINIQUITO
                    With mCONCEPTOS
                        Dim r() As DataRow
                        ' These are Integers, so a fractional SALDO from the table is rounded to
                        ' whole days.
                        Dim dblVacSaldo, dblVacPrestacion, dblVacDuracion As Integer
                        dblVacSaldo = 0
                        dblVacPrestacion = 0
                        dblVacDuracion = 0
                        ' A captured balance replaces the table, and leaves Cap2 and Cap3 at 0.
                        If .Item("20B").Capturado = True Then
                            ' Example: a captured Cap1 of 6 days at a daily wage of 400 gives a
                            ' 20B total of 2400.
                            dblVacSaldo = .Item("20B").Cap1
                        Else
                            ' The balance is looked up only when PagaVac is "SI", and only the
                            ' first row for the worker is used.
                            If mFINIQUITO.PagaVac = "SI" Then
                                ' The filter compares CLAVE_TRABAJADOR with ClaveTrabajador
                                ' exactly as held in the settlement record, without trimming.
                                r = MOD_TABLAS.gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
                                If r.Length > 0 Then
                                    ' Each column value is converted to Integer on assignment. A
                                    ' null cell raises an error that the Catch shows, and the
                                    ' total below is then never reached.
                                    dblVacSaldo = r(0).Item("SALDO")
                                    dblVacPrestacion = r(0).Item("PRESTACION")
                                    dblVacDuracion = r(0).Item("DURACION")
                                    .Item("20B").Cap1 = dblVacSaldo
                                    .Item("20B").Cap2 = dblVacPrestacion
                                    .Item("20B").Cap3 = dblVacDuracion
                                End If
                            End If
                        End If
                        ' The caps are written again on every path. When nothing is found, or
                        ' PagaVac is not "SI", they end at 0 and the total becomes 0.
                        .Item("20B").Cap1 = dblVacSaldo
                        .Item("20B").Cap2 = dblVacPrestacion
                        .Item("20B").Cap3 = dblVacDuracion

                        ' The balance is paid at the daily wage and is fully taxable, but it is
                        ' not added to PGR1 here.
                        .Item("20B").Total = dblVacSaldo * mTRABAJADOR.SueldoDiario
                        .Item("20B").Exento = 0
                        .Item("20B").Gravado = .Item("20B").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Decides how premium 21 is priced once p_20A and p_20B have run. A captured 21 is taken from
    ''' its caps and exempted against the plain ceiling of 15 times the base. An uncaptured one is
    ''' recomputed by p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_, unless the settlement key is "EXTRA".
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS
                            ' When several caps are set, a Cap3 amount wins over Cap1 days and
                            ' over a Cap2 percent.
                            If .Item("21").Capturado = True Then
                                If .Item("21").Cap1 = 0 And .Item("21").Cap2 = 0 And .Item("21").Cap3 = 0 Then
                                    .Item("21").Total = 0
                                    .Item("21").Cap2 = 0
                                ElseIf .Item("21").Cap3 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap3
                                ElseIf .Item("21").Cap1 <> 0 Then
                                    ' Example: Cap1 of 5 days * 400 * 25 / 100 = 500, and Cap2 is
                                    ' overwritten with f_pvaca.
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                ElseIf .Item("21").Cap2 <> 0 Then
                                    ' With only a percent, the base is the two vacation totals 20
                                    ' and 20A. Example: (0 + 1920) * 25 / 100 = 480.
                                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap2 / 100)
                                End If
                                ' On this captured path the ceiling is not reduced by EX21's
                                ' annual figure, so earlier exemptions in the year are not
                                ' counted. Example: a ceiling of 1500 and a premium of 2000 exempt
                                ' 1500 and add 500 to PGR1.
                                Dim mImporteEXENTO As Double
                                mImporteEXENTO = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                                If .Item("21").Total > mImporteEXENTO Then
                                    .Item("EX21").Total = mImporteEXENTO
                                    .Item("PGR1").Total += .Item("21").Total - mImporteEXENTO
                                    .Item("21").Exento = mImporteEXENTO
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            Else
                                ' With the "EXTRA" key and no capture, 21 keeps the values that
                                ' p_20A left in it.
                                If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then
                                    If .Item("21").Capturado = True Then
                                        .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                        Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                    Else
                                        ' The proportional method overwrites 21's total, caps and
                                        ' EX21, so whatever p_20A set for an uncaptured premium is
                                        ' replaced.
                                        Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                    End If
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices premium 21 from 20A's day count or, when there is none, from a percent of the
    ''' vacation totals 20 and 20A. It then exempts the premium against 15 times the base less what
    ''' EX21 has already exempted this year. The taxable remainder goes to PGR1 and the exempt part
    ''' is added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mConcepto As CLS_CONCEPTO
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS
                            Dim mImporteEXENTO, mPrimaVacPagada As Double
                            mImporteEXENTO = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            ' mPrimaVacPagada holds 20A's Cap1, the vacation day count left by
                            ' p_20A, not an amount.
                            mPrimaVacPagada = .Item("20A").Cap1
                            If mPrimaVacPagada <> 0 Then
                                ' When 20A has a day count, the premium is those days times the
                                ' daily wage times f_pvaca percent. Example: 4.8 * 400 * 25 / 100
                                ' = 480.
                                .Item("21").Total = mPrimaVacPagada * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ' Cap1 and Cap2 record the day count and the percent that produced
                                ' the total; Cap3 is cleared on this path and holds the amount
                                ' base only on the other one.
                                .Item("21").Cap1 = mPrimaVacPagada
                                .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                .Item("21").Cap3 = 0
                            Else
                                ' Without a day count the premium is f_pvaca percent of the
                                ' vacation amounts 20 plus 20A, and that base is kept in Cap3.
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                                .Item("21").Cap1 = 0
                                .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                .Item("21").Cap3 = (.Item("20").Total + .Item("20A").Total)
                            End If

                            ' With annual figures, the room left is the ceiling less EX21's annual
                            ' figure, with the full ceiling in the year's first period and a floor
                            ' of 0.
                            If mCONCEPTOSANUALES IsNot Nothing Then
                                mConcepto = mCONCEPTOSANUALES.Item("EX21")
                                Dim mACUMMULADO As Double
                                If mPERIODO.IsAnioInicio Then
                                    mACUMMULADO = mImporteEXENTO
                                ElseIf mImporteEXENTO.ToString = mConcepto.AcumuladoAnual.ToString Then
                                    mACUMMULADO = 0
                                Else
                                    ' Example: a ceiling of 1500 with 1200 already exempt this
                                    ' year leaves 300 of room.
                                    mACUMMULADO = mImporteEXENTO - mConcepto.AcumuladoAnual
                                End If
                                If mACUMMULADO < 0 Then mACUMMULADO = 0
                                ' There are three outcomes. Room larger than the premium exempts
                                ' all of it. Some room exempts that much and taxes the rest. No
                                ' room leaves the whole premium taxable. Example: 300 of room on a
                                ' 480 premium gives EX21 300 and adds 180 to PGR1.
                                If mACUMMULADO > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                ElseIf mACUMMULADO > 0 Then
                                    .Item("EX21").Total = mACUMMULADO
                                    .Item("PGR1").Total += .Item("21").Total - mACUMMULADO
                                    .Item("21").Exento = mACUMMULADO
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    ' With no room left, EX21 and Exento are 0 and Gravado carries
                                    ' the whole premium.
                                    .Item("EX21").Total = 0
                                    .Item("21").Exento = 0
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            Else
                                ' Without annual figures the full ceiling applies. A premium of 0
                                ' or less falls to the Else branch, which copies it into EX21 and
                                ' Exento.
                                If .Item("21").Total > mImporteEXENTO And .Item("21").Total > 0 Then
                                    .Item("EX21").Total = mImporteEXENTO
                                    .Item("PGR1").Total += .Item("21").Total - mImporteEXENTO
                                    .Item("21").Exento = mImporteEXENTO
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                            ' EXEN grows only on this proportional path; the captured path of
                            ' p_21_PRIMA_VACACIONAL_FIN_ does not add to it.
                            .Item("EXEN").Total += .Item("EX21").Total
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices concept 30 from a capture, or in proportion to the days between the start of the
    ''' leaving year (or a later hire date) and the leaving date. The result is then exempted
    ''' against 30 times the base less EX30's annual figure. The split goes to EX30, Exento and
    ''' Gravado, and this method does not touch PGR1.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Captured order: Cap1 days at the daily wage, then a Cap2 amount, otherwise
                    ' 0.
                    If .Item("30").Capturado = True Then
                        If .Item("30").Cap1 <> 0 Then
                            .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                        ElseIf .Item("30").Cap2 <> 0 Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0
                        End If
                    Else
                        ' With the "EXTRA" key and no capture, 30 keeps its previous total, which
                        ' still goes through the exemption below.
                        If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then

                            Dim d1 As Date
                            Dim mdblAguinaldoDiario, mdblAguinaldo As Double
                            Dim mintDias As Integer
                            d1 = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                            If mFINIQUITO.FechaIngreso >= d1 Then d1 = mFINIQUITO.FechaIngreso

                            Dim dtAUSENTISMOS As DataTable
                            Dim vlSql As String
                            Dim mNumAusentismos, mNumIncapacidades As Integer
                            Dim intDiasTrabajados As Integer
                            intDiasTrabajados = 0
                            mNumAusentismos = 0
                            mNumIncapacidades = 0
                            dtAUSENTISMOS = mTRABAJADOR.GetAusentismos
                            If dtAUSENTISMOS IsNot Nothing Then
                                ' Only absence types F, P, X and S reduce the bonus days.
                                vlSql = "(fecha_ausentismo>=#" & Format(d1, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                                mNumAusentismos = dtAUSENTISMOS.Select(vlSql).Length
                            End If

                            If gdtINCAPACIDADES IsNot Nothing Then
                                vlSql = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "') and (fecha>='" & Format(d1, "dd/MM/yyyy") & "' and fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"
                                Dim rsIncapacidades() As DataRow = gdtINCAPACIDADES.Select(vlSql)
                                mNumIncapacidades = rsIncapacidades.Length
                            End If
                            ' Days run from the start date to the leaving date inclusive, minus
                            ' absences. Example: 1 January to 31 March in a non-leap year is 90
                            ' days.
                            intDiasTrabajados = DateDiff(DateInterval.Day, d1, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday) + 1 - mNumAusentismos
                            ' PrestacionAguinaldo is a yearly day count, spread over 365 calendar
                            ' days.
                            mdblAguinaldoDiario = mTRABAJADOR.PrestacionAguinaldo / 365
                            mintDias = intDiasTrabajados
                            ' Example: 15 days of bonus a year over 90 days gives 3.699 days, and
                            ' that times 400 = 1479.45.
                            mdblAguinaldo = mdblAguinaldoDiario * mintDias * mTRABAJADOR.SueldoDiario
                            ' Cap1 keeps the earned days and Total the amount, so with the example
                            ' figures Cap1 is 3.699.
                            .Item("30").Cap1 = mdblAguinaldoDiario * mintDias
                            .Item("30").Total = mdblAguinaldo
                        End If
                    End If

                    Dim mImporteEXENTO As Double
                    mImporteEXENTO = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                    ' The exemption is 30 times the base, less what EX30 has already exempted this
                    ' year, with a floor of 0.
                    mImporteEXENTO = mImporteEXENTO - mANUALES.Item("EX30").AcumuladoAnual
                    mImporteEXENTO = IIf(mImporteEXENTO < 0, 0, mImporteEXENTO)
                    ' Example: with 2000 of room, a total of 2500 gives EX30 2000 and Gravado 500,
                    ' and a total of 1479.45 is exempt in full.
                    If .Item("30").Total > mImporteEXENTO And mImporteEXENTO > 0 Then
                        .Item("EX30").Total = mImporteEXENTO
                        .Item("30").Exento = mImporteEXENTO
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf .Item("30").Total <= mImporteEXENTO And mImporteEXENTO > 0 Then
                        .Item("EX30").Total = .Item("30").Total
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf mImporteEXENTO = 0 Then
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
    ''' Prices indemnity concept 32 from a capture, or from the first non-zero figure of the
    ''' settlement record. Only Total and Cap1 are set in this method; Exento, Gravado and the PGR
    ''' buckets are left for later steps.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")
                ' The F05 key never takes the captured path. It always prices the settlement
                ' figures at the rate held in Cap3 instead of the daily wage.
                If .Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' Captured order: Cap1 days at the daily wage, then a Cap2 amount, then a Cap3
                    ' amount, otherwise 0.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        ' The first non-zero source wins: an amount, then months, then indemnity
                        ' days, then seniority days. Cap1 always ends up as a day count. Example:
                        ' an amount of 36000 at a wage of 400 gives Cap1 90.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months count as 30 days each. Example: 3 months give Cap1 90 and, at
                            ' 400, a total of 36000. If every source is 0, Cap1 and Total keep
                            ' their earlier values.
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            ' Example: 45 indemnity days * 400 = 18000, with Cap1 set to 45.
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf mFINIQUITO.ClaveFiniquito = "F05" Then
                        ' Cap3 is read here but never set by this method, so it must already hold
                        ' the rate from a capture or an earlier step. Example: 36000 at a Cap3 of
                        ' 450 gives Cap1 80.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * .Cap3
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * .Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices concept 32A, either as a fixed number of days per year of Antiguedad taken from the
    ''' settlement record or as a captured amount, and adds it to PGR3 in full.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim mImporteMaxExento As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Both captured caps are amounts, not days. Cap1 wins over Cap2, and with both at
                ' 0 the total is 0.
                If mCONCEPTOS.Item("32A").Capturado = True Then
                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If
                Else
                    ' The two 365 factors cancel out, leaving AntiguedadDias times Antiguedad.
                    ' Example: 20 * 5 = 100 days, and 100 * 400 = 40000.
                    mCONCEPTOS.Item("32A").Cap1 = ((mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365))
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                End If

                ' The amount goes into PGR3 and is taxable in full here; its exempt share is set
                ' later by c_EXENTOS_INDEMNIZACION_.
                .Item("PGR3").Total += .Item("32A").Total
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 32B is only ever a captured Cap1 amount. No exemption, Cap2 or PGR bucket is touched
    ''' here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Without a capture the total is left untouched.
                If .Item("32B").Capturado = True Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices concept 33 from a capture, or from PrimaAntiguedad days per year of Antiguedad at the
    ''' daily wage capped at twice the base. Exento and Gravado are not set in this method.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                ' AplicaUma "SI" on concept 33 picks the daily UMA as the base; any other value
                ' picks the minimum wage.
                Dim mImporteMaxExento As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If mCONCEPTOS.Item("33").Capturado = True Then
                    If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                        ' Captured days are priced at the same capped rate, so Cap1 days never pay
                        ' more than twice the base per day.
                        If mTRABAJADOR.SueldoDiario > (mImporteMaxExento * 2) Then
                            ' Example: with a base of 100 and a wage of 400, a Cap1 of 30 days
                            ' pays 30 * 200 = 6000.
                            mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (mImporteMaxExento * 2)
                        Else
                            mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                        ' A Cap2 amount is taken as it stands, with no cap.
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                    Else
                        mCONCEPTOS.Item("33").Total = 0
                    End If
                Else
                    ' The seniority premium is paid only when Antiguedad is at least 15; below
                    ' that, the uncaptured total is left as it was.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        ' The daily wage used is capped at twice the base. Example: with a base of
                        ' 100 and a wage of 400, the rate is 200, and 200 * 12 * 16 = 38400.
                        If mTRABAJADOR.SueldoDiario > (mImporteMaxExento * 2) Then
                            ' Cap1 records PrimaAntiguedad, the days per year, not the total days
                            ' paid.
                            mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS.Item("33").Total = (mImporteMaxExento * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                        Else
                            mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 40 over the period's paid days, capped and reduced by absences, at the base
    ''' times a per-day factor from gPARAMS02, or takes a captured amount instead. The premium is
    ''' marked fully taxable but is not added to PGR1 in this method.
    ''' </summary>
    Public Function p_40_PremioPuntualidad_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim dblMontoPremio As Double
            Dim mImporteMaxExento As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mCONC As CLS_CONCEPTO = mCONCEPTOS.Item("40")
            Dim mDias, mMaxDias As Double
            Dim dblImportePPXDia As Double
            ' A period category starting with "Q" allows up to 15 days; any other category allows
            ' 6.
            mMaxDias = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)
            ' CategoriaFactor "C" takes the Cp factor, and any other value takes the Sp factor.
            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                dblImportePPXDia = gPARAMS02.PremioPuntualidadCp
            Else
                dblImportePPXDia = gPARAMS02.PremioPuntualidadSp
            End If
            ' Captured caps are all amounts: the first non-zero of Cap1, Cap2 and Cap3 wins,
            ' otherwise 0.
            If mCONC.Capturado = True Then
                If mCONC.Cap1 <> 0 Then
                    mCONC.Total = mCONC.Cap1
                ElseIf mCONC.Cap2 <> 0 Then
                    mCONC.Total = mCONC.Cap2
                ElseIf mCONC.Cap3 <> 0 Then
                    mCONC.Total = mCONC.Cap3
                Else
                    mCONC.Total = 0
                End If
            Else
                ' The paid-day base adds DVIG, 20's Cap1, DPEND, DIASC, DIASZ and SEPD, so those
                ' must already be set. This is why the call comes after the day counts and p_05 in
                ' ProcesarCalculoFiniquito.
                mDias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("20").Cap1 + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DIASZ").Total + mCONCEPTOS.Item("SEPD").Total
                ' The day count is capped at 15 for "Q" periods and at 6 otherwise, before
                ' absences are taken off. Example: 16 days become 15, and 2 incapacity days leave
                ' 13.
                mDias = IIf(mDias > mMaxDias, mMaxDias, mDias)
                ' DIASS is taken off here and also cancels the premium below, so a suspension both
                ' cuts the days and zeroes the amount.
                mDias = mDias - mCONCEPTOS.Item("DINCAP").Total
                mDias = mDias - mCONCEPTOS.Item("DIASJ").Total
                mDias = mDias - mCONCEPTOS.Item("DIASR").Total
                mDias = mDias - mCONCEPTOS.Item("DIASS").Total
                mDias = mDias - mCONCEPTOS.Item("DIASX").Total
                ' The floor stops heavy absences from producing a negative premium, and Cap3
                ' records the days actually priced.
                mDias = IIf(mDias < 0, 0, mDias)
                mCONC.Cap3 = mDias
                ' The premium is days times the base times the per-day rate from the parameters.
                ' Example: 13 * 100 * 0.1 = 130.
                dblMontoPremio = mImporteMaxExento * mDias * dblImportePPXDia
                mCONC.Total = dblMontoPremio
                ' Any unjustified absence or suspension day cancels the premium completely, after
                ' it has been worked out.
                If mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASS").Total > 0 Then
                    mCONC.Total = 0
                End If
            End If
            mCONC.Exento = 0
            mCONC.Gravado = mCONC.Total - mCONC.Exento
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad_fin : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 41 over the same capped and reduced day count as concept 40, at the base
    ''' times a Cp or Sp factor, with no cancellation for absences. A captured amount replaces it.
    ''' The premium is marked fully taxable and is not added to PGR1 here.
    ''' </summary>
    Public Function p_41_PremioAsistencia_Fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim dblMontoPremioAsistencia As Double
            Dim mImporteMaxExento As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mCONC As CLS_CONCEPTO = mCONCEPTOS.Item("41")
            Dim mDias, mMaxDias As Double
            ' The same 15-day or 6-day cap as concept 40 applies, keyed on the first letter of
            ' Categoria.
            mMaxDias = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)
            If mCONC.Capturado = True Then
                If mCONC.Cap1 <> 0 Then
                    mCONC.Total = mCONC.Cap1
                ElseIf mCONC.Cap2 <> 0 Then
                    mCONC.Total = mCONC.Cap2
                ElseIf mCONC.Cap3 <> 0 Then
                    mCONC.Total = mCONC.Cap3
                Else
                    mCONC.Total = 0
                End If
            Else
                mDias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("20").Cap1 + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DIASZ").Total + mCONCEPTOS.Item("SEPD").Total
                mDias = IIf(mDias > mMaxDias, mMaxDias, mDias)
                mDias = mDias - mCONCEPTOS.Item("DINCAP").Total
                mDias = mDias - mCONCEPTOS.Item("DIASJ").Total
                mDias = mDias - mCONCEPTOS.Item("DIASR").Total
                mDias = mDias - mCONCEPTOS.Item("DIASS").Total
                mDias = mDias - mCONCEPTOS.Item("DIASX").Total
                mDias = IIf(mDias < 0, 0, mDias)
                ' Same day rule as the punctuality premium, but with no cancellation for absences.
                ' The rate is chosen by CategoriaFactor "C" or otherwise.
                dblMontoPremioAsistencia = mImporteMaxExento * mDias
                ' Example: 13 days * 100 = 1300, and a Cp factor of 0.1 gives 130.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    mCONC.Total = dblMontoPremioAsistencia * gPARAMS02.PremioAsistenciaCp
                Else
                    mCONC.Total = dblMontoPremioAsistencia * gPARAMS02.PremioAsistenciaSp
                End If
            End If
            mCONC.Exento = 0
            mCONC.Gravado = mCONC.Total - mCONC.Exento
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia_Fin : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays out concept 44 from a capture, or from saved balance 54 plus this run's concept 42.
    ''' Either way the whole amount is exempt and EX44 is set to it, and p_44A then adds to EX44.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    ' Exento equals Total, so the whole captured amount is exempt; Gravado is not
                    ' set in this method.
                    .Exento = .Total
                    ' Savings-fund payouts are treated as fully exempt, whether captured or taken
                    ' from the balance.
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' With no 54 balance, 42 is added to whatever Total and Exento already held.
                    ' Example: a balance of 5000 and 42 of 200 give a Total of 5200, all exempt.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    ' Concept 42 of this settlement is added on top of the stored balance. 44A
                    ' does the same, so 42 counts once on each side.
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
    ''' Pays out concept 44A, the company side, from a capture or from balance 54A plus concept 42,
    ''' all exempt, and adds that exemption to EX44.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado = True Then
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
                    ' Adds to the EX44 that p_44 has already set, so the two sides together give
                    ' the fund's exemption.
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    ' Example: a 54A balance of 5000 and 42 of 200 give 5200, and EX44 grows by
                    ' 5200 on top of p_44's share.
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices concept 45 and writes the exemption fields of concept 49 and EX49 alongside it. A
    ''' ceiling is prorated from 30.4 days of the base down to the paid days in the period and
    ''' rounded to whole units, and 45 is then set from its Cap1 with nothing exempt. The whole of
    ''' 45 is added to PGR1, and EX49, at 0, is added to EXEN.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim mImporteMaxExento, dblImporteVales As Double
                        Dim mDiasMes As Integer
                        Dim mDias, mImporteVPorDia, mRET, dblRedondeo As Double
                        ' The day base adds the worked, pending and paid-leave day counts and then
                        ' subtracts every absence and incapacity count. Those concepts must
                        ' already be filled when this runs.
                        mDias = .Item("DVIG").Total + .Item("DFXV").Total + .Item("DPEND").Total + .Item("DIASC").Total
                        mDias = mDias - .Item("DINCAP").Total
                        mDias = mDias - .Item("DIASF").Total
                        mDias = mDias - .Item("DIASJ").Total
                        mDias = mDias - .Item("DIASM").Total
                        mDias = mDias - .Item("DIAST").Total
                        mDias = mDias - .Item("DIASP").Total
                        mDias = mDias - .Item("DIASR").Total
                        mDias = mDias - .Item("DIASS").Total
                        mDias = mDias - .Item("DIASX").Total

                        ' mDiasMes is 28 to 31, the number of days in the month that holds
                        ' FechaInicial, and it prorates the monthly ceiling.
                        mDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        mImporteMaxExento = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30.4
                        ' A fraction strictly above .5 rounds up and exactly .5 rounds down.
                        ' Example: 103.74 * 30.4 = 3153.696 becomes 3154, and 3153.5 stays 3153.
                        If mImporteMaxExento - Convert.ToDouble(Decimal.Truncate(mImporteMaxExento)) > 0.5 Then
                            mImporteMaxExento = Convert.ToDouble(Decimal.Truncate(mImporteMaxExento) + 1)
                        Else
                            mImporteMaxExento = Convert.ToDouble(Decimal.Truncate(mImporteMaxExento))
                        End If

                        ' The monthly ceiling is prorated by the days in the month of
                        ' FechaInicial, then rounded the same way. Example: 3154 / 31 * 10 days =
                        ' 1017.42, which becomes 1017.
                        mImporteMaxExento = (mImporteMaxExento / mDiasMes) * mDias
                        If mImporteMaxExento - Convert.ToDouble(Decimal.Truncate(mImporteMaxExento)) > 0.5 Then
                            mImporteMaxExento = Convert.ToDouble(Decimal.Truncate(mImporteMaxExento) + 1)
                        Else
                            mImporteMaxExento = Convert.ToDouble(Decimal.Truncate(mImporteMaxExento))
                        End If
                        If .Item("45").Capturado = True Or .Item("45").Cap1 <> 0 Or .Item("45").Cap1 = 0 Then
                            ' The total is Cap1 as given, with no ceiling. Exento is 0, so PGR1
                            ' grows by the full amount.
                            .Item("45").Total = .Item("45").Cap1
                            dblRedondeo = 0
                            .Item("45").Exento = dblRedondeo
                            .Item("45").Gravado = .Item("45").Total - dblRedondeo
                            ' EX49 and concept 49's Exento are both set to the same 0, so 49's
                            ' Gravado becomes its whole Total.
                            .Item("EX49").Total = dblRedondeo
                            .Item("EXEN").Total += .Item("EX49").Total
                            .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total
                            .Item("49").Exento = dblRedondeo
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                        Else
                            mImporteVPorDia = 0
                            .Item("45").Total = 0
                            mRET = 0
                            ' A TipoTrabajador starting with "S" uses the Sp rate, and any other
                            ' uses the Cp rate.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                mRET = gPARAMS02.ValesDespensaSp
                            Else
                                mRET = gPARAMS02.ValesDespensaCp
                            End If
                            ' The amount is the daily wage times the days times the rate, rounded
                            ' like the ceiling. Example: 400 * 10 * 0.1 = 400.
                            mImporteVPorDia = mTRABAJADOR.SueldoDiario * mDias * mRET
                            If mImporteVPorDia - Convert.ToDouble(Decimal.Truncate(mImporteVPorDia)) > 0.5 Then
                                mImporteVPorDia = Convert.ToDouble(Decimal.Truncate(mImporteVPorDia) + 1)
                            Else
                                mImporteVPorDia = Convert.ToDouble(Decimal.Truncate(mImporteVPorDia))
                            End If
                            ' If the rounded amount exceeds the prorated ceiling, the ceiling is
                            ' paid instead. Example: 400 stays under a ceiling of 1017, so 400 is
                            ' paid.
                            If mImporteVPorDia > mImporteMaxExento Then mImporteVPorDia = mImporteMaxExento
                            dblImporteVales = mImporteVPorDia
                            .Item("45").Total = dblImporteVales

                            dblRedondeo = 0
                            .Item("45").Exento = dblRedondeo
                            .Item("45").Gravado = .Item("45").Total - dblRedondeo
                            .Item("EX49").Total = dblRedondeo
                            .Item("EXEN").Total += .Item("EX49").Total
                            .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total
                            .Item("49").Exento = dblRedondeo
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays out concept 49Y from a capture, where the first non-zero cap is an amount, or from
    ''' saved balance 64. No exemption or PGR bucket is set here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Y")
                If .Capturado = True Then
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
                    ' Without a 64 balance, the total keeps its previous value.
                    If mSALDOS.Item("64") IsNot Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Z")
                ' Interest is set only when captured; otherwise the total keeps its previous
                ' value.
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
    Public Function p_818_UNIFORME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A captured 818 takes Cap1 as the amount, without the 350 cap.
                    If .Item("818").Capturado = True Then
                        .Item("818").Total = .Item("818").Cap1
                    Else
                        If mANUALES.Item("60").AcumuladoAnual <> 0 Then
                            ' Three days of wage, capped at 350, and only when the annual 60
                            ' figure is not zero. Example: 100 * 3 = 300; 150 * 3 = 450 becomes
                            ' 350.
                            .Item("818").Total = IIf(mTRABAJADOR.SueldoDiario * 3 < 350, mTRABAJADOR.SueldoDiario * 3, 350)
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_818_UNIFORME_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works out tax concept 51 for the settlement. The period's PGR1 is projected to a month. The
    ''' tax IMP1 and the credit CRED are read from GetTablaImpuestos113 and GetTablaImpuestos115 for
    ''' that monthly income and prorated back to the paid days. The net goes to 51 when positive and
    ''' to 51A otherwise, and caps on PGR1, IMP1, CRED, 51 and 51A override the computed value at
    ''' each stage.
    ''' </summary>
    Public Overridable Function d_51_ISPT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS
                            Dim DiasMes, DiasVig, dblPercPercepciones1, dblPercPercepciones2, dblLimInferior, dblCuotaFija, dblExcedente, dblSumatoriaIMP1, dblISN As Double
                            Dim objTablas, objTablasIMSS, objTablasSubsidio As CLS_TABLAS_IMPUESTOS
                            ' DiasMes comes from DiasProyecta in the parameters, not from the
                            ' calendar.
                            DiasMes = gPARAMS02.DiasProyecta
                            ' The paid days are this settlement's worked, vacation and pending
                            ' days.
                            DiasVig = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                            dblPercPercepciones2 = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                            ' At month end the projection is the month's accumulated PGR1 plus
                            ' this settlement's PGR1. Otherwise this settlement's PGR1 is spread
                            ' over DiasVig and stretched to DiasMes. With no paid days the
                            ' projection is 0.
                            If mPERIODO.IsMesFin Then
                                dblPercPercepciones1 = mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total
                            Else
                                If DiasVig > 0 Then
                                    dblPercPercepciones1 = (.Item("PGR1").Total / (DiasVig)) * DiasMes
                                Else
                                    dblPercPercepciones1 = 0
                                End If
                            End If
                            ' A non-zero PGR1 cap replaces the taxable base and forces the per-day
                            ' projection, even at month end.
                            If .Item("PGR1").Cap1 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap1
                                dblPercPercepciones1 = (.Item("PGR1").Total / DiasVig) * DiasMes
                            ElseIf .Item("PGR1").Cap2 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap2
                                dblPercPercepciones1 = (.Item("PGR1").Total / DiasVig) * DiasMes
                            ElseIf .Item("PGR1").Cap3 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap3
                                dblPercPercepciones1 = (.Item("PGR1").Total / DiasVig) * DiasMes
                            End If
                            ' All three tax tables are looked up with the same projected monthly
                            ' income, so the bracket for the tax and the bracket for the credit
                            ' always agree.
                            objTablas = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dblPercPercepciones1)
                            objTablasIMSS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dblPercPercepciones1)
                            objTablasSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dblPercPercepciones1)
                            dblLimInferior = objTablas.LimiteInferior
                            dblCuotaFija = objTablas.CuotaFija
                            ' Excedente is stored as a percent, so it is divided by 100 before
                            ' use.
                            dblExcedente = objTablas.Excedente / 100

                            ' The monthly tax is the income above the lower limit times the rate,
                            ' plus the fixed fee.
                            dblSumatoriaIMP1 = ((dblPercPercepciones1 - dblLimInferior) * dblExcedente) + dblCuotaFija
                            ' The tax is worked out on a monthly projection and then scaled back
                            ' to the days actually paid. Example: PGR1 3000 over 10 days with
                            ' DiasMes 30.4 projects to 9120. With a lower limit of 8000, a 20%
                            ' rate and a fixed fee of 600, the monthly tax is 1120 * 0.2 + 600 =
                            ' 824, and 824 / 30.4 * 10 = 271.05.
                            .Item("IMP1").Total = (dblSumatoriaIMP1 / DiasMes) * DiasVig

                            ' Captured IMP1 caps replace the computed tax, with the first non-zero
                            ' one winning; with all caps at 0 the computed tax stands.
                            If .Item("IMP1").Capturado = True Then
                                If .Item("IMP1").Cap1 <> 0 Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap1
                                ElseIf .Item("IMP1").Cap2 <> 0 Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap2
                                ElseIf .Item("IMP1").Cap3 <> 0 Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap3
                                End If
                            End If
                            ' SUBS is set to 0 in this method, so only CRED offsets the tax below.
                            .Item("SUBS").Total = 0

                            dblISN = objTablasSubsidio.CuotaFija
                            ' The credit from the subsidy table is prorated the same way as the
                            ' tax, by DiasVig out of DiasMes.
                            .Item("CRED").Total = (dblISN / DiasMes) * DiasVig

                            ' CRED caps override the computed credit without a Capturado test,
                            ' with the first non-zero one winning.
                            If .Item("CRED").Cap1 <> 0 Then
                                .Item("CRED").Total = .Item("CRED").Cap1
                            ElseIf .Item("CRED").Cap2 <> 0 Then
                                .Item("CRED").Total = .Item("CRED").Cap2
                            ElseIf .Item("CRED").Cap3 <> 0 Then
                                .Item("CRED").Total = .Item("CRED").Cap3
                            End If
                            ' A positive net goes to 51 with 51A at zero. Otherwise 51 is zero and
                            ' 51A holds the difference, which is zero or negative.
                            If .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total) > 0 Then
                                ' Example: IMP1 271.05 and CRED 200 give 51 = 71.05 and 51A = 0,
                                ' while CRED 300 gives 51 = 0 and 51A = -28.95.
                                .Item("51").Total = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)
                                .Item("51A").Total = 0
                            Else
                                .Item("51").Total = 0
                                .Item("51A").Total = (.Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total))
                            End If
                            ' A captured 51 cap replaces the net even when the net was negative,
                            ' while 51A keeps the value set above.
                            If .Item("51").Capturado = True Then
                                If .Item("51").Cap1 <> 0 Then
                                    .Item("51").Total = .Item("51").Cap1
                                ElseIf .Item("51").Cap2 <> 0 Then
                                    .Item("51").Total = .Item("51").Cap2
                                ElseIf .Item("51").Cap3 <> 0 Then
                                    .Item("51").Total = .Item("51").Cap3
                                End If
                            End If
                            ' 51A caps override without a Capturado test, with the first non-zero
                            ' one winning.
                            If .Item("51A").Cap1 <> 0 Then
                                .Item("51A").Total = .Item("51A").Cap1
                            ElseIf .Item("51A").Cap2 <> 0 Then
                                .Item("51A").Total = .Item("51A").Cap2
                            ElseIf .Item("51A").Cap3 <> 0 Then
                                .Item("51A").Total = .Item("51A").Cap3
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_FIN_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Hands the whole settlement tax step to CalculaISRFiniquitoIncisoC, passing AplicaPagoSubs
    ''' from the settlement record. ProcesarCalculoFiniquito calls this method for the tax.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)

        Try
            Call CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works out deduction 52 from the integrated wage, the latest rate row of dbPORCIMSS and
    ''' several day bases. One part is charged on the wage above three times the base, two parts on
    ''' the full wage, and two parts on the wage capped at a multiple of the base. For workers at or
    ''' below the minimum wage the sum goes to PCOSM and 52 is 0, and a captured 52 takes Cap1
    ''' instead.
    ''' </summary>
    Public Function d_52_Imss_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mImporteMaxExento, mImporteMaxExentoCesantia As Double
                        ' Both bases follow AplicaUma on concept 52: "SI" picks the daily UMA, and
                        ' anything else picks the minimum wage.
                        mImporteMaxExento = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        mImporteMaxExentoCesantia = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim mCONC As CLS_CONCEPTO, mIMSS, mRETIRO, mCESANTIA, IVEJEZsdi, CVEJEZsdi As Double
                        Dim mCesSmgImss, mCesSmgInfo As Integer

                        Dim DiasMesImss As Integer
                        DiasMesImss = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim DiasVig, DiasAusentismosImss, DiasvigentesImss, DiasVentaja As Double
                        DiasAusentismosImss = mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASP").AcumuladoMensual
                        DiasAusentismosImss = DiasAusentismosImss - (mANUALES.Item("DIASM").AcumuladoMensual + mANUALES.Item("DIAST").AcumuladoMensual)
                        If DiasVentaja >= 7 Then
                            DiasAusentismosImss = DiasAusentismosImss - 7
                        Else
                            DiasAusentismosImss = 0
                        End If
                        DiasVentaja = .Item("DAUS").Total
                        DiasvigentesImss = DiasAusentismosImss + DiasVentaja
                        DiasvigentesImss = IIf(DiasvigentesImss < 0, 0, DiasvigentesImss)
                        DiasvigentesImss = 0
                        'Para poder tomar en cuenta sueldo de 7mo dia tanto en IMSS
                        DiasVig = .Item("DNOM").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("SEPD").Total + .Item("DFXV").Total + .Item("DPXP").Total + .Item("DIASZ").Total

                        If DiasMesImss = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                        End If

                        ' mCONC is concept 52 itself, so the assignments to mCONC.Total below set
                        ' the deduction.
                        mCONC = mCONCEPTOS.Item("52")
                        Dim DiasImssProyect, DiasImssProyect2, DiasRtProyect1, DiasMatPatProyect, DiasSubsidioProyect As Double
                        ' Incapacity and maternity days are taken off every day base. The two
                        ' bases used for disability and old age also subtract DiasVentaja.
                        DiasImssProyect = DiasVig - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                        DiasImssProyect2 = DiasVig - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                        DiasRtProyect1 = DiasVig - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                        DiasMatPatProyect = DiasVig - DiasVentaja - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                        DiasSubsidioProyect = DiasVig - DiasVentaja - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                        ' A captured 52 takes Cap1 as the amount and skips everything below, so
                        ' PCOSM and 52A are not touched.
                        If mCONC.Capturado = True Then
                            mCONC.Total = mCONC.Cap1
                        Else
                            Dim sd As Double
                            ' sd is the integrated wage used by the three uncapped parts below.
                            sd = mTRABAJADOR.SueldoIntegrado
                            ' The latest rate row dated on or before the period's end is used. A missing column
                            ' value counts as 0, and if no row matches, every rate stays 0.
                            Dim drPorcImss() As DataRow =
                            dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                            If drPorcImss.Length > 0 Then
                                Dim Reg As DataRow = drPorcImss(0)

                                ' cpt, pdt, crpt, ivt and cvt are percents and are divided by 100
                                ' below. cvst and ivst are multiples of the base used as wage
                                ' caps; they are stored as Integers, so a fractional value is
                                ' rounded.
                                mIMSS = IIf(Not IsDBNull(Reg("cpt")), Reg("cpt"), 0)
                                mRETIRO = IIf(Not IsDBNull(Reg("pdt")), Reg("pdt"), 0)
                                mCESANTIA = IIf(Not IsDBNull(Reg("crpt")), Reg("crpt"), 0)
                                IVEJEZsdi = IIf(Not IsDBNull(Reg("ivt")), Reg("ivt"), 0)
                                CVEJEZsdi = IIf(Not IsDBNull(Reg("cvt")), Reg("cvt"), 0)
                                mCesSmgImss = IIf(Not IsDBNull(Reg("cvst")), Reg("cvst"), 0)
                                mCesSmgInfo = IIf(Not IsDBNull(Reg("ivst")), Reg("ivst"), 0)
                            End If

                            Dim mImssTOT, mRetiroTOT, mCesantiaTOT, mInvalidezTOT, mCesVejezTOT As Double
                            ' Only the part of the integrated wage above three times the base is
                            ' charged at this rate, with a floor of 0. Example: (500 - 300) * 1% *
                            ' 15 days = 30.
                            mImssTOT = (sd - mImporteMaxExento * 3) * (mIMSS / 100) * DiasImssProyect
                            If mImssTOT < 0 Then mImssTOT = 0
                            ' These two parts use the full integrated wage with no cap or floor.
                            ' Example: 500 * 0.5 / 100 * 15 days = 37.5.
                            mRetiroTOT = sd * (mRETIRO / 100) * DiasImssProyect2
                            mCesantiaTOT = sd * (mCESANTIA / 100) * DiasRtProyect1

                            ' The wage used for disability is capped at a multiple of the base.
                            ' Example: with a base of 100 and a multiple of 25, a wage of 3000 is
                            ' charged as 2500.
                            If mTRABAJADOR.SueldoIntegrado >= mCesSmgInfo * mImporteMaxExento Then
                                mInvalidezTOT = mImporteMaxExento * mCesSmgInfo * (IVEJEZsdi / 100) * DiasMatPatProyect
                            Else
                                mInvalidezTOT = mTRABAJADOR.SueldoIntegrado * (IVEJEZsdi / 100) * DiasMatPatProyect
                            End If

                            ' The same cap rule applies here with the cvst multiple, the cvt rate
                            ' and the DiasSubsidioProyect day base.
                            If mTRABAJADOR.SueldoIntegrado >= mCesSmgImss * mImporteMaxExento Then
                                mCesVejezTOT = mImporteMaxExento * mCesSmgImss * (CVEJEZsdi / 100) * DiasSubsidioProyect
                            Else
                                mCesVejezTOT = mTRABAJADOR.SueldoIntegrado * (CVEJEZsdi / 100) * DiasSubsidioProyect
                            End If
                            If mImssTOT < 0 Then mImssTOT = 0

                            ' For workers at or below the minimum wage the worker is charged
                            ' nothing, and the whole contribution is recorded in PCOSM.
                            If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                                mCONC.Total = 0
                                .Item("PCOSM").Total = mImssTOT + mRetiroTOT + mCesantiaTOT + mInvalidezTOT + mCesVejezTOT
                            Else
                                ' 52A is cleared only on this branch; for minimum-wage workers it
                                ' keeps its earlier value.
                                mCONC.Total = mImssTOT + mRetiroTOT + mCesantiaTOT + mInvalidezTOT + mCesVejezTOT
                                mCONCEPTOS.Item("52A").Total = 0
                            End If


                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_52_Imss_fin : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction 53 is a captured Cap1 amount, or otherwise a copy of concept 45's total.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado = True Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    ' Mirrors concept 45, so it must run after p_45_ValesDespensa_FIN.
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mSaldoPrestamoLiq As Double
            mSaldoPrestamoLiq = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS
                With mCONCEPTOS.Item("54B")
                    ' Captured caps are all amounts: the first non-zero of Cap1, Cap2 and Cap3
                    ' wins, otherwise 0.
                    If .Capturado = True Then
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
                        ' With no 54 balance the total keeps its previous value, even when a 54A
                        ' balance exists; a missing 54A counts as 0.
                        If mSALDOS.Item("54") IsNot Nothing Then
                            ' The refund is both fund balances plus 42 once for each side, less
                            ' what 54B has already returned this year. Example: 5000 + 5000 + 2 *
                            ' 200 - 1000 = 9400. This step runs only when a 54 balance exists.
                            .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") IsNot Nothing, mSALDOS.Item("54A").Saldo, 0) + (mCONCEPTOS.Item("42").Total * 2) - mSaldoPrestamoLiq
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out deduction 56 from the worker's credit type and credit value over a day count.
    ''' Types 1 and 4 charge a percent of the integrated wage, type 2 a fixed monthly amount spread
    ''' over the month, and type 3 a number of base units per two-month period. A captured amount,
    ''' or Tipo_mov_infonavit 1, bypasses all of this.
    ''' </summary>
    Public Function d_56_CreditoInfonavit_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mPERIODO
                    Dim dblVSMGDF, DiasMes, DiasVig, mTotal, ValorDescuentoVSMDF As Double
                    Dim rsCatalogo() As DataRow
                    ValorDescuentoVSMDF = 0
                    ' DiasMes is the number of days in the month of FechaInicial, and only credit
                    ' type 2 uses it.
                    DiasMes = Date.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month)
                    With mCONCEPTOS.Item("56")
                        ' Captured caps are amounts: the first non-zero of Cap1, Cap2 and Cap3
                        ' wins, otherwise 0.
                        If .Capturado = True Then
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
                            ' Tipo_mov_infonavit 1 always gives a zero deduction, whatever the
                            ' credit type.
                            If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                                .Total = 0
                            Else
                                ' Credit types outside 1 to 4 leave 56 with its previous total.
                                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                                    If mTRABAJADOR.InfonavitProporcional Then
                                        ' With proportional credit, the days are counted from the
                                        ' credit's own figure. Every absence of the listed types
                                        ' and every I, M or T incapacity from the credit start to
                                        ' the period end is then subtracted, with a floor of 0.
                                        DiasVig = mTRABAJADOR.DiasCalculoInfonavit + mCONCEPTOS.Item("DFXV").Total + mCONCEPTOS.Item("SEPD").Total
                                        'Caso Falta retardo y descansos
                                        Dim mCve As String
                                        mCve = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                        ' gdtFALTAS rows are matched on cve146 and fha194, and
                                        ' absence types F, O, P, R and S are counted. The
                                        ' incapacity rows from gdtINCAPACIDADES are then added to
                                        ' the same count.
                                        Dim rsAusencias() As DataRow = gdtFALTAS.Select(mCve)
                                        Dim intAusencia As Integer
                                        intAusencia = rsAusencias.Length

                                        'Caso Incapacidades
                                        mCve = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                        rsAusencias = gdtINCAPACIDADES.Select(mCve)
                                        intAusencia += rsAusencias.Length
                                        DiasVig = DiasVig - intAusencia
                                        ' Example: DiasCalculoInfonavit 15, with no DFXV or SEPD,
                                        ' 2 absences and 1 incapacity, gives 12 days.
                                        If DiasVig <= 0 Then DiasVig = 0
                                    Else
                                        ' Without proportional credit, the day count is this
                                        ' settlement's paid days less DAUS and DINCAP. Example:
                                        ' DVIG 10, DPEND 3 and SEPD 2, less 1 DAUS, give 14.
                                        DiasVig = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DFXV").Total
                                        DiasVig = DiasVig - (mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DINCAP").Total)
                                    End If

                                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                        If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                            dblVSMGDF = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                            ' The integrated wage is expressed as a multiple of
                                            ' the daily UMA or minimum wage, chosen by AplicaUma
                                            ' on concept 56. Example: 500 / 100 = 5.
                                            Dim dblMtoVSMGDF As Double = mTRABAJADOR.SueldoIntegrado / dblVSMGDF
                                            ' The lower bound is exclusive and the upper bound
                                            ' inclusive, so a wage that sits exactly on a boundary
                                            ' falls in the lower bracket. When no row matches,
                                            ' ValorDescuentoVSMDF stays 0 and the deduction is 0.
                                            rsCatalogo = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & dblMtoVSMGDF & " AND Rango_superior >= " & dblMtoVSMGDF)

                                            If rsCatalogo.Length > 0 Then
                                                ' ValorCredito 20, 25 or 30 selects that column of
                                                ' the matched row; any other value is used directly
                                                ' as the percent.
                                                If mTRABAJADOR.ValorCredito = 20 Then
                                                    ValorDescuentoVSMDF = rsCatalogo(0)("20%")
                                                ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                                    ValorDescuentoVSMDF = rsCatalogo(0)("25%")
                                                ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                                    ValorDescuentoVSMDF = rsCatalogo(0)("30%")
                                                Else
                                                    ValorDescuentoVSMDF = mTRABAJADOR.ValorCredito
                                                End If
                                            End If
                                        Else
                                            ' Later credits skip the table and use ValorCredito
                                            ' directly as the percent.
                                            ValorDescuentoVSMDF = mTRABAJADOR.ValorCredito
                                        End If
                                        ' Credit types 1 and 4 take a percentage of the integrated
                                        ' wage times the days. Example: 20 * (500 * 15) / 100 =
                                        ' 1500.
                                        .Total = ((ValorDescuentoVSMDF * (mTRABAJADOR.SueldoIntegrado * DiasVig) / 100))
                                        mTotal = mTRABAJADOR.SueldoIntegrado
                                        ValorDescuentoVSMDF = ValorDescuentoVSMDF / 100
                                    ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                        If DiasMes > 0 Then
                                            ' A type 2 credit is a fixed monthly amount spread
                                            ' over the calendar days of the period's month.
                                            ' Example: 1000 / 30 * 15 = 500.
                                            .Total = (mTRABAJADOR.ValorCredito / DiasMes) * DiasVig
                                            mTotal = mTRABAJADOR.ValorCredito / 30
                                        Else
                                            .Total = 0
                                        End If

                                    ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                        ' The base follows concept 56's AplicaUma, the same flag
                                        ' that types 1 and 4 use.
                                        dblVSMGDF = IIf(.AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                        ' A type 3 credit is a number of UMA or minimum-wage
                                        ' units, doubled for the two-month period and spread over
                                        ' Dias_Bim. Example: 100 * 30 * 2 / 61 * 15 = 1475.41.
                                        .Total = ((dblVSMGDF * mTRABAJADOR.ValorCredito) * 2 / mPERIODO.Dias_Bim) * DiasVig
                                        mTotal = ((dblVSMGDF * mTRABAJADOR.ValorCredito) / 30)
                                    End If

                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavit_fin : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction 58C is a captured Cap1 amount, or 2% of the wage for this settlement's worked,
    ''' SEPD and pending days when CategoriaFactor is "S".
    ''' </summary>
    Public Function d_58C_CUOTA_POR_PORCENTAJE_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mANUALES
                    With mCONCEPTOS
                        ' It is cleared first, so every worker who does not qualify ends at 0
                        ' rather than keeping a value from earlier.
                        .Item("58C").Total = 0
                        If .Item("58C").Capturado = True Then
                            .Item("58C").Total = .Item("58C").Cap1
                        Else
                            If mTRABAJADOR.CategoriaFactor.Trim = "S" And (.Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total > 0) Then
                                ' The same three day concepts that passed the test are summed
                                ' again to give the days paid.
                                Dim DiasTrabajados = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total
                                Dim VigAcum = mANUALES.Item("DVIG").AcumuladoMensual
                                Dim SeptAcum = mANUALES.Item("SEPD").AcumuladoMensual
                                Dim PendAcum = mANUALES.Item("DPEND").AcumuladoMensual
                                ' Only CategoriaFactor "S" with paid days pays 2% of the wage for
                                ' those days. Example: 400 * 10 * 0.02 = 80.
                                .Item("58C").Total = ((mTRABAJADOR.SueldoDiario * DiasTrabajados) * 0.02)
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58C_CUOTA_POR_PORCENTAJE_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Charges deduction 59 as gPARAMS02.Alimentos per day, when DescuentoComedor is on and the
    ''' worker has not opted out. The days are this settlement's paid days, capped at 15 or 6 and
    ''' reduced by DINCAP, DFXV, DIASM and DIAST. A captured Cap1 amount replaces the calculation,
    ''' and every other path ends at 0.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_Fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mImporteMaxExento As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The day cap is 15 for a category starting with "Q" and 6 otherwise.
                    Dim mDiasMax As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)

                    Dim mDIAS As Integer

                    .Item("59").Total = 0
                    If .Item("59").Capturado = True Then
                        If .Item("59").Cap1 <> 0 Then
                            .Item("59").Total = .Item("59").Cap1
                        Else
                            .Item("59").Total = 0
                        End If
                    Else
                        ' mDIAS is an Integer, so the sum is rounded to an even midpoint on
                        ' assignment: 5.5 becomes 6 and 4.5 becomes 4.
                        mDIAS = (.Item("DVIG").Total + mCONCEPTOS.Item("20").Cap1 + .Item("DPEND").Total + .Item("DIASC").Total + .Item("DIASZ").Total)
                        ' The day count is capped before the deductions, as for the premiums.
                        mDIAS = IIf(mDIAS > mDiasMax, mDiasMax, mDIAS)
                        mDIAS = mDIAS - (.Item("DINCAP").Total + .Item("DFXV").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                        ' Cap2 records the day count even when no charge is made.
                        .Item("59").Cap2 = mDIAS

                        Dim RsExenta As String = ""
                        ' Only the first extra-data row for the trimmed worker key is read.
                        Dim d() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
                        If d.Length > 0 Then
                            RsExenta = IIf(Not IsDBNull(d(0).Item("uso_comedor")), d(0).Item("uso_comedor"), "")
                        End If

                        ' With no extra-data row, or a null uso_comedor, the worker is charged;
                        ' only a value starting with "N" opts out.
                        If gPARAMS02.DescuentoComedor = True And Mid(RsExenta.Trim.ToUpper, 1, 1) <> "N" Then
                            ' Example: 6 days * 50 = 300.
                            .Item("59").Total = gPARAMS02.Alimentos * mDIAS
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_Fin : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FUNCIONES_DE_INCIDENCIAS"
    ''' <summary>
    ''' SEPD set here feeds the day bases of p_40, p_41, d_52, d_56 and d_58C.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Cleared first so an uncaptured rest day is always 0 rather than a value left
                    ' from earlier.
                    .Item("SEPD").Total = 0
                    If .Item("SEPD").Capturado = True Then
                        .Item("SEPD").Total = .Item("SEPD").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia_fin (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts incapacity days DINCAP for the settlement, either from a captured Cap1 or, when
    ''' PagoVigencia is "NO", from the type "I" rows of gdtFALTAS in the cut-off or period window.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mCve As String
                        Dim mNumIncapacidades As Integer = 0
                        Dim mFECHAi, mFECHAf As Date
                        If mCONCEPTOS.Item("DINCAP").Capturado = True Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            ' Incapacity days are counted here only when PagoVigencia is "NO";
                            ' otherwise DINCAP keeps the value it had.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' TipoCorteIncapacidades "A" uses the period's cut-off dates; any
                                ' other value uses the period's own start and end dates.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mFECHAi = .FechaCorteInicial
                                    mFECHAf = .FechaCorteFinal
                                Else
                                    mFECHAi = .FechaInicial
                                    mFECHAf = .FechaFinal
                                End If
                                ' If the last movement falls inside the cut-off window, counting
                                ' starts from that date, so days before it are not charged.
                                If mTRABAJADOR.FechaUltimoMov >= mFECHAi And mTRABAJADOR.FechaUltimoMov <= mFECHAf Then
                                    mFECHAi = mTRABAJADOR.FechaUltimoMov
                                End If
                                mCve = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFECHAi, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHAf, "dd/MM/yyyy") & "') and (tipo ='I')"
                                Dim rsIncapacidades() As DataRow = gdtFALTAS.Select(mCve)
                                mNumIncapacidades = rsIncapacidades.Length
                                ' In an "S" period, six or more incapacity days are counted as 7.
                                If Mid(.Categoria.Trim, 1, 1) = "S" And mNumIncapacidades >= 6 Then
                                    mNumIncapacidades = 7
                                End If
                                ' Cap1 and Total both receive the count.
                                mCONCEPTOS.Item("DINCAP").Cap1 = mNumIncapacidades
                                mCONCEPTOS.Item("DINCAP").Total = mNumIncapacidades
                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets worked days DVIG from Cap1 when captured or non-zero. Otherwise DVIG is DiasTrabajados
    ''' less vacation days DVAC, with a 15-day limit under PagoConfianza at month end.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' A non-zero Cap1 is used even when the concept is not flagged as
                        ' captured.
                        If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado = True Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        Else
                            If gPARAMS02.PagoConfianza = True Then
                                If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
                                    If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                        ' With PagoConfianza, a non-SA worker at month end is paid
                                        ' at most 15 days less vacation days.
                                        .Item("DVIG").Total = 15 - .Item("DVAC").Total
                                    Else
                                        ' Example: 12 days worked and 3 vacation days give DVIG 9.
                                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                                    End If
                                Else
                                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                                End If
                            Else
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If
                        End If
                        ' DVIG never goes below 0, even when vacation days exceed the days worked.
                        If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absences DAUS in the period's cut-off window and subtracts them from DVIG, with a
    ''' floor of 0.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mMesint, mAnioint As Integer
                        mMesint = CInt(.FechaCorteFinal.Month.ToString) - 1
                        mAnioint = CInt(.FechaCorteFinal.Year.ToString)
                        If mMesint <= 0 Then
                            mMesint = 12
                            mAnioint -= 1
                        End If

                        Dim mFechaInicial = CDate("23/" & mMesint & "/" & mAnioint)
                        Dim mFechaFinal = CDate("22/" & .FechaCorteFinal.Month.ToString & "/" & .FechaCorteFinal.Year.ToString)
                        Dim dtAUSENTISMOS As DataTable
                        Dim vlSql As String
                        Dim mNumAusentismos As Integer
                        dtAUSENTISMOS = mTRABAJADOR.GetAusentismos
                        If dtAUSENTISMOS IsNot Nothing Then
                            ' The count includes types F, I, O, P, R, S and PE, so incapacities
                            ' and PE rows are taken off DVIG as well. Example: DVIG 12 with 3
                            ' matching rows gives 9.
                            vlSql = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                            mNumAusentismos = dtAUSENTISMOS.Select(vlSql).Length
                        End If
                        mCONCEPTOS.Item("DAUS").Total = 0
                        mCONCEPTOS.Item("DAUS").Total = mNumAusentismos
                        ' Absences are taken off DVIG here, so this must run after DVIG is set or
                        ' the subtraction is lost.
                        mCONCEPTOS.Item("DVIG").Total -= mCONCEPTOS.Item("DAUS").Total
                        If mCONCEPTOS.Item("DVIG").Total < 0 Then mCONCEPTOS.Item("DVIG").Total = 0
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Rounds the net TOTA, which is PERC less DEDU, to whole units and records the difference in
    ''' REDO. PERC and DEDU must already be totalled when this runs.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                Dim mVal, mRedondeo As Double
                ' Math.Round with no mode rounds a midpoint to the even neighbour, so 10.5 becomes
                ' 10 and 11.5 becomes 12.
                mVal = Math.Round(.Item("TOTA").Total, 0)
                ' mRedondeo is the unrounded net less the rounded one, so it is negative when the
                ' net rounds up.
                mRedondeo = .Item("TOTA").Total - mVal
                ' REDO is rounded to two decimals.
                mRedondeo = Math.Round(mRedondeo, 2)
                .Item("REDO").Total = mRedondeo
                .Item("TOTA").Total = mVal
                ' Adding the rounding difference to DEDU keeps PERC - DEDU equal to the rounded
                ' net. Example: a net of 1234.56 becomes 1235, REDO is -0.44 and DEDU falls by
                ' 0.44.
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Delegates to EXENTOS_INDEMNIZACION_G_ with the same worker, period and concepts, and shows
    ''' any error instead of passing it on.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Call EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

#Region "PROCESO"
    ''' <summary>
    ''' Runs one worker's whole settlement over the shared mCONCEPTOS in a fixed order. Day counts
    ''' come first, then perceptions, indemnities and their exemption, savings and vouchers,
    ''' perception totals, tax, deductions, provisions, and last the totals and the net. Each step
    ''' reads concepts that earlier steps set, so the order must be kept when steps are added or
    ''' moved.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mFINIQUITO As CLS_FINIQUITO, LiqPrestamos As Boolean)

        Try

            ' Day counts come first, because every perception and deduction below reads them.
            Call c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASJ_DiasFaltaJustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call c_SEPD_SeptimoDia_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02J_DESCANSO_X_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call P_02K_PERMISOS_AL_50(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02L_FaltaJust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02M_DiasPagadosMas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_04A_DESPENSA_CONTRATO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Must follow the day counts, because the premiums and vouchers below read DPEND.
            Call p_05_DiasPendientesFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call P_05A_DESC_FESTIVO_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_09_HorasNoTrabajadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Overtime runs after the pay steps, so its taxable share is already in PGR1 before
            ' the totals.
            Call p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            Call p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            Call p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call P_12A_BONOS_EJECT_2006(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call P_15A_TRANSPORTE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call P_16C_CAMAS_EXTRAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call P_16D_TURNO_SENCILLO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call P_17A_DESC_FECT_X_VAC_SDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Runs before p_21 because the premium reads 20A's day count and total.
            Call p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO, mANUALES)
            Call p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Must follow p_20A and p_20B, whose vacation days and amounts are the premium's base.
            Call p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_23A_SEGURO_DE_VIDA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_25_VACACIONES_NO_DISPONIBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_29A_DIF_DE_SALARIO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_30 reads EX30's annual figure from mANUALES and takes FechaIngreso and FechaBaja
            ' from mFINIQUITO.
            Call p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            Call p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_31A_GRATIFICACION_ESPECIAL(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' The indemnity steps run in the order 32, 32A, 32B, 33.
            Call p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Runs after 32, 32A and 33 so the indemnity exemption sees all three amounts.
            Call c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Premiums 40 and 41 read DVIG, 20's Cap1, DPEND and the absence counts, so they
            ' follow the day and vacation steps.
            Call p_40_PremioPuntualidad_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call p_40A_DESPENSA_C_MONTO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41_PremioAsistencia_Fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' 44 sets EX44 with = and 44A then adds to it, so this call must stay before p_44A or
            ' the fund exemption loses the worker's share.
            Call p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Call p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' Concept 45 reads DPEND and the absence counts set at the start of the run.
            Call p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_47_REMBOLSO_GAS_MEDI(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_48_INDEM_X_RIESGO_ENFE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Call p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_818_UNIFORME_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC, EXEN and PGR1 are totalled before the deductions, because the tax projection
            ' reads PGR1.
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' LiqPrestamos reaches only fnAplicaSaldoSyDeducciones; the literal "F" goes to it, to
            ' fnAplicaPercepciones and to p_01_Sueldo.
            Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' The tax step runs here and not earlier, because it needs the final PGR1.
            Call d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Call d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' d_52 uses the paid-day and incapacity counts set at the start, and d_56 below uses
            ' DAUS and DINCAP.
            Call d_52_Imss_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call d_53A_CUOTA_SIND_EXTRAORD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call d_53B_C_SINDICAL_ORDINARIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call d_53C_CUOTASINDPRODEFUNCION(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call d_56_CreditoInfonavit_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_58C_CUOTA_POR_PORCENTAJE_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call d_59_COMEDOREMPLEADOS_Fin(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Call d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call d_67B_DEUDORES_DIVERSOS2(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_73_CuotaEMME_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The provisions run after all the deductions.
            Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Totals are worked out again after the deductions and provisions, so the net below
            ' uses final figures.
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' These last two steps run on the final totals.
            Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            ' Errors not caught inside a formula reach this handler. After the message, Throw
            ' passes the same exception on to the caller with its stack trace intact.
            Throw
        End Try

    End Sub
#End Region

End Class
