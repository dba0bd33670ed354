''' <summary>
''' Settlement formulas layered over CLS_TELVEDEX. Each method reads and writes concepts in
''' mCONCEPTOS by code. When a concept is marked Capturado, its captured values (Cap1 to Cap3)
''' take priority over the computed value. Errors are shown in a message box and swallowed, so
''' the next step runs on whatever totals were left.
''' </summary>
Public Class CLS_TELVEDEX_fin
    Inherits CLS_TELVEDEX

    Private OPERACION As String

    ''' <summary>
    ''' Pays pending days through concept 05, but only when DPEND is captured with a nonzero Cap1.
    ''' Otherwise DPEND ends at 0 and 05 keeps whatever Total it already had. That Total is still
    ''' added to PGR1 and split into Exento and Gravado. Example: Cap1 6 in a category starting with
    ''' S gives DPEND 6 × 1.1666 = 6.9996 days. At SueldoDiario 300, concept 05 then totals 2099.88.
    ''' </summary>
    Public Function p_05_DiasPendientesFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                ' DPEND is cleared before anything else so days from an earlier run never survive.
                ' p_40, p_41, p_45, d_51, d_52, d_56 and d_59 all read DPEND.Total later in the
                ' settlement.
                .Item("DPEND").Total = 0

                ' Only a captured DPEND produces pending days. A captured DPEND with Cap1 = 0 also
                ' leaves DPEND at 0 and 05 untouched.
                If (.Item("DPEND").Capturado = True) Then
                    If (.Item("DPEND").Cap1 <> 0) Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1

                        ' Mid(..., 1, 1) takes the first character of the category. Only
                        ' categories starting with "S" scale the captured days, so 5 days become
                        ' 5.833.
                        If (Mid(mPERIODO.Categoria, 1, 1) = "S") Then
                            .Item("DPEND").Total = .Item("DPEND").Total * 1.1666
                        End If

                        ' 05.Cap1 receives the scaled days, not the raw capture. The day count
                        ' shown for 05 therefore matches the days used to price it.
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If

                End If

                ' PGR1 is a running taxable base that many methods add to with +=. 05 is added in
                ' full because its Exento is fixed at 0 just below. This line runs whether or not
                ' DPEND was captured.
                .Item("PGR1").Total += .Item("05").Total


                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DiasPendientesFIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices captured overtime concepts 10 (per hour, doubled), 11 (per hour, tripled), 17 and 18
    ''' (per day, doubled), then splits 10, 17 and 18 into exempt amounts (EX10, EX17, EX18) and the
    ''' part added to PGR1. A single exempt ceiling is shared in sequence: 17 may only use what 10
    ''' left and 18 only what 10 and 17 left. The three blocks therefore have to stay in this order.
    ''' Concepts not marked Capturado are not priced here.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim TRABAJADOR As CLS_TRABAJADOR

            With mCONCEPTOS

                TRABAJADOR = mTRABAJADOR

                ' Only 10, 11 and EX10 are reset. 17, 18, EX17 and EX18 keep earlier values unless
                ' their own captured blocks below overwrite them.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                Dim dbeTipoHorasDobles As Integer
                ' The ceiling multiplier comes from concept 10's captured hours: Cap1 8 gives 1
                ' and Cap1 9 gives 2. The same factor is reused for 17 and 18.
                dbeTipoHorasDobles = IIf(.Item("10").Cap1 < 9, 1, 2)

                If (.Item("10").Capturado = True) Then
                    'Se capturo por Cantidad de Hrs.
                    If (.Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0) Then
                        ' The hourly rate is SueldoDiario / 8, paid double. SueldoDiario 400 and
                        ' Cap1 5 hours give 50 × 2 × 5 = 500.
                        .Item("10").Total = (TRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    End If

                    'Se capturo por Monto
                    If (.Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0) Then
                        ' An amount capture uses Cap2 as the full payment for 10.
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    Dim dblTotExentoLey As Double
                    ' Exempt ceiling = daily UMA or minimum wage (Exento_UMA picks which) × 5 ×
                    ' the factor. With a daily base of 100 this is 500 for factor 1 and 1000 for
                    ' factor 2.
                    dblTotExentoLey = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * dbeTipoHorasDobles
                    ' At or below the minimum wage, all of 10 is exempt and nothing reaches PGR1.
                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total

                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else

                        ' Above the minimum wage, half of the pay is exempt up to the ceiling.
                        ' With ceiling 500, Total 800 gives EX10 400 and PGR1 +400. Total 1200
                        ' gives EX10 500 and PGR1 +700.
                        If .Item("10").Total / 2 <= dblTotExentoLey Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2

                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = dblTotExentoLey
                            .Item("PGR1").Total += (.Item("10").Total - dblTotExentoLey)

                            .Item("10").Exento = dblTotExentoLey
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If

                    End If

                End If

                ' Triple hours are priced at SueldoDiario / 8 × 3 per hour, with no exempt share.
                ' SueldoDiario 400 and Cap1 2 give 300, all added to PGR1.
                If (.Item("11").Capturado = True) Then
                    'Se capturo por Cantidad de Hrs.
                    .Item("11").Total = (TRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1

                    .Item("PGR1").Total += .Item("11").Total

                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                End If


                If (.Item("17").Capturado = True) Then
                    'Se capturo por Cantidad de Hrs.
                    If (.Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0) Then
                        ' Unlike 10, 17 is priced per day rather than per hour. SueldoDiario 400
                        ' and Cap1 1.5 give 400 × 2 × 1.5 = 1200.
                        .Item("17").Total = TRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If

                    'Se capturo por Monto
                    If (.Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0) Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    Dim dblTotExentoLey As Double
                    dblTotExentoLey = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * dbeTipoHorasDobles
                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total

                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Half of 17 plus the exemption 10 already used must fit under the
                        ' ceiling. Example: ceiling 500, EX10 400 and 17 Total 300 give 150 + 400
                        ' = 550, which is over. EX17 becomes 100 and PGR1 gains 200.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= dblTotExentoLey Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2

                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' The remainder of the ceiling after EX10 becomes 17's exemption, and
                            ' everything above it is taxable.
                            .Item("EX17").Total = dblTotExentoLey - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)

                            .Item("17").Exento = dblTotExentoLey - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If


                If (.Item("18").Capturado = True) Then
                    'Se capturo por Cantidad de Hrs.
                    If (.Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0) Then
                        ' 18 is priced like 17: SueldoDiario × 2 × Cap1 days, or Cap2 as an
                        ' amount.
                        .Item("18").Total = TRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If

                    'Se capturo por Monto
                    If (.Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0) Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    Dim dblTotExentoLey As Double
                    dblTotExentoLey = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * dbeTipoHorasDobles
                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' 18 competes for whatever EX10 and EX17 left of the same ceiling.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= dblTotExentoLey Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2

                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' Ceiling 500 with EX10 400 and EX17 100 leaves 0, so all of 18 is
                            ' added to PGR1.
                            .Item("EX18").Total = dblTotExentoLey - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)

                            .Item("18").Exento = dblTotExentoLey - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If

                        ' The floor is applied to EX18 only, and only in the above-minimum branch.
                        If .Item("EX18").Total <= 0 Then .Item("EX18").Total = 0
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Prices proportional vacations (20A) and, on its non-captured path, the vacation premium 21,
    ''' then splits 21 against the yearly exempt ceiling. A captured 20A is either an amount (Cap2)
    ''' or days (Cap1). Otherwise days accrue at PrestacionVacaciones / 365 per day since the last
    ''' anniversary, less absences. The results land in DVAC, PGR1, 20A.Cap1 and 21.Cap1/Cap2.
    ''' p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_ reads these later in ProcesarCalculoFiniquito.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                          ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' With nested With blocks only the innermost target, mCONCEPTOS, answers the bare .Item
        ' calls below. The outer three do not change which collection is read.
        With mTRABAJADOR
            With mPERIODO
                With mANUALES
                    With mCONCEPTOS
                        Try

                            Dim dtFechaIni As Date
                            ' The year start comes from the leave date, not from the system
                            ' clock. "01/01/" reads the same under day-first and month-first
                            ' cultures.
                            dtFechaIni = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                            ' When the hire date falls in the leave year, the absence window
                            ' starts at hiring instead of at the start of that year.
                            If mFINIQUITO.FechaIngreso >= dtFechaIni Then
                                dtFechaIni = mFINIQUITO.FechaIngreso
                            End If

                            Dim dtAusentismos As DataTable
                            Dim strFiltro As String
                            Dim IntDiasFaltas As Integer
                            Dim IntDiasAsistencia As Integer

                            ' If no absence table comes back, both counters stay at their Integer
                            ' default of 0 and no days are subtracted.
                            dtAusentismos = mTRABAJADOR.GetAusentismos()
                            If dtAusentismos IsNot Nothing Then
                                ' DataTable.Select expects date literals between # signs in
                                ' month/day/year order whatever the culture, hence the MM/dd/yyyy
                                ' format. Types F, P, X and S count as faltas here.
                                strFiltro = "(fecha_ausentismo>=#" & Format(dtFechaIni, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"

                                ' The number of matching rows is used directly as a number of
                                ' days.
                                IntDiasFaltas = dtAusentismos.Select(strFiltro).Length

                                strFiltro = "(fecha_ausentismo>=#" & Format(dtFechaIni, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"

                                IntDiasAsistencia = dtAusentismos.Select(strFiltro).Length
                            End If

                            If (.Item("20A").Capturado = True) Then
                                ' A captured amount in Cap2 with Cap1 empty is taken as is. DVAC
                                ' and 21 are not touched on this path.
                                If (.Item("20A").Cap2 <> 0 And .Item("20A").Cap1 = 0) Then
                                    .Item("20A").Total = .Item("20A").Cap2

                                    'Se capturo los dias aproximados 
                                ElseIf (.Item("20A").Cap1 <> 0 And .Item("20A").Cap2 = 0) Then
                                    ' Captured days are priced at SueldoDiario: 6 days at 400 give
                                    ' 2400. The days are added to DVAC and copied to 21.Cap1 for
                                    ' the premium.
                                    .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                                    .Item("DVAC").Total += .Item("20A").Cap1

                                    .Item("21").Cap1 = .Item("20A").Cap1

                                ElseIf (.Item("20A").Cap1 = 0 And .Item("20A").Cap2 = 0) Then
                                    ' With both captures empty, 20A, DVAC and 21.Cap1 are cleared.
                                    ' With both captures set, no branch runs and 20A keeps its
                                    ' previous Total.
                                    .Item("20A").Total = 0


                                    .Item("DVAC").Total = 0
                                    .Item("21").Cap1 = 0

                                End If


                                ' The whole captured 20A is taxable: its Exento is fixed at 0 just
                                ' below.
                                .Item("PGR1").Total += .Item("20A").Total

                                .Item("20A").Exento = 0
                                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento


                                ' The premium is priced here as a percentage of the 20A money.
                                ' 2400 with f_pvaca 25 gives 600. This happens even when 21 itself
                                ' is not captured.
                                If (.Item("20A").Total <> 0) Then
                                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                    .Item("21").Total = .Item("20A").Total * (mTRABAJADOR.f_pvaca / 100)
                                End If
                            Else
                                Dim decDiasVac As Double
                                Dim dblAcumDiasVac As Double

                                decDiasVac = 0
                                ' For EXTRA settlements no vacations accrue. 20A, DVAC and 21 keep
                                ' what they had, and the 21 split at the end still runs if 21 is
                                ' positive.
                                If (mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA") Then

                                    'determinar el dia de aniversario cercano
                                    Dim dtAniversario As Date
                                    dtAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                                    ' Stepping back one year when the leave date precedes the
                                    ' anniversary keeps the window start on or before the leave
                                    ' date.
                                    If mFINIQUITO.FechaBaja < dtAniversario Then
                                        dtAniversario = DateAdd(DateInterval.Year, -1, dtAniversario)
                                    End If

                                    Dim IntDias As Integer
                                    ' DateDiff + 1 counts both ends, so anniversary and leave on
                                    ' the same day give 1. A positive Dias_AntiguedadVig replaces
                                    ' the computed count entirely.
                                    IntDias = DateDiff(DateInterval.Day, dtAniversario, mFINIQUITO.FechaBaja) + 1
                                    If mTRABAJADOR.Dias_AntiguedadVig > 0 Then
                                        IntDias = mTRABAJADOR.Dias_AntiguedadVig
                                    End If

                                    ' For any TipoFactor other than CE, SA, SE and CH, absences
                                    ' reduce the days only in payroll types 3, 5 and 6, and then
                                    ' both faltas and I-type days count. For those four factors
                                    ' only faltas are subtracted, in every payroll type.
                                    If mTRABAJADOR.TipoFactor <> "CE" And mTRABAJADOR.TipoFactor <> "SA" And mTRABAJADOR.TipoFactor <> "SE" And mTRABAJADOR.TipoFactor <> "CH" Then
                                        If (mPERIODO.TipoNomina = "3") Or (mPERIODO.TipoNomina = "5") Or (mPERIODO.TipoNomina = "6") Then
                                            IntDias = IntDias - (IntDiasFaltas + IntDiasAsistencia)
                                        End If
                                    Else
                                        IntDias = IntDias - IntDiasFaltas
                                    End If

                                    Dim dblPrestacionVacaciones_Cad_Dia As Double
                                    ' Accrual per day: 12 days a year / 365 ≈ 0.032877, so 200
                                    ' days in the window give about 6.575 vacation days.
                                    dblPrestacionVacaciones_Cad_Dia = mTRABAJADOR.PrestacionVacaciones / 365


                                    ' decDiasVac is always 0 at this point, so the accrual starts
                                    ' from zero.
                                    dblAcumDiasVac = decDiasVac
                                    With mTRABAJADOR
                                        dblAcumDiasVac += dblPrestacionVacaciones_Cad_Dia * IntDias
                                    End With

                                    Dim decAcumVac As Double
                                    ' Money = accrued days × SueldoDiario: 6.575 × 400 = 2630.
                                    decAcumVac = dblAcumDiasVac * mTRABAJADOR.SueldoDiario

                                    Dim CONTENOS_SOLO_DIAS_DE_VACACIONES_20A As Double
                                    Dim CONTENOS_SOLO_DIAS_DE_VACACIONES_21 As Double

                                    CONTENOS_SOLO_DIAS_DE_VACACIONES_20A = .Item("20A").Total
                                    Dim dblPORC As Double
                                    dblPORC = (mTRABAJADOR.PrestacionPrimaVacacional / 100)
                                    CONTENOS_SOLO_DIAS_DE_VACACIONES_21 = CONTENOS_SOLO_DIAS_DE_VACACIONES_20A * dblPORC


                                    ' DVAC is overwritten here, not added to. 20A.Cap1 keeps the
                                    ' accrued days, and p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_
                                    ' later uses them as its day base.
                                    .Item("DVAC").Total = dblAcumDiasVac
                                    .Item("20A").Cap1 = dblAcumDiasVac

                                    .Item("20A").Total = decAcumVac

                                    ' Accrued vacation money is fully taxable, since its Exento is
                                    ' 0.
                                    .Item("PGR1").Total += decAcumVac

                                    .Item("20A").Exento = 0
                                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                                    ' For a captured 21 the day capture in Cap1 wins over the
                                    ' other fields. 6 days at 400 with f_pvaca 25 give 6 × 400 ×
                                    ' 0.25 = 600.
                                    If (.Item("21").Capturado = True) Then
                                        'se capturo por dias
                                        If .Item("21").Cap1 <> 0 Then
                                            .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * (mTRABAJADOR.f_pvaca / 100)
                                            .Item("21").Cap2 = mTRABAJADOR.f_pvaca

                                        ElseIf .Item("21").Cap2 <> 0 Then   'se capturo el porcetaje de prima vacacional
                                            .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * (.Item("21").Cap2 / 100)
                                        ElseIf .Item("21").Cap3 <> 0 Then  'se capturo directamente la prima vacacional 
                                            ' A directly captured premium amount in Cap3 is used
                                            ' as is.
                                            .Item("21").Total = .Item("21").Cap3
                                        End If
                                    Else
                                        ' Without a capture the premium is priced on the accrued
                                        ' days: 6.575 × 400 × 0.25 = 657.5. The days and rate are
                                        ' recorded in Cap1 and Cap2.
                                        .Item("21").Cap1 = dblAcumDiasVac
                                        .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                        .Item("21").Total = (dblAcumDiasVac * mTRABAJADOR.SueldoDiario) * (mTRABAJADOR.f_pvaca / 100)
                                    End If
                                End If
                            End If


                            ' This split runs after every path above, captured or accrued,
                            ' whenever 21 ends up positive.
                            If .Item("21").Total > 0 Then

                                ' Yearly exempt ceiling for the premium = 15 × daily UMA or
                                ' minimum wage. A daily base of 100 gives 1500.
                                Dim dblExentoLey As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)


                                'Verifica si tiene alguna prima vacacinal Exenta en el Acumulador
                                'En caso de que exista alguna deduce su valor del Exento Legal 
                                If (Not mANUALES Is Nothing) Then
                                    Dim conceptoEX21 As CLS_CONCEPTO
                                    conceptoEX21 = mANUALES.Item("EX21")
                                    Dim dblRest As Double
                                    ' In the first period of the year the full ceiling is
                                    ' available. Otherwise the EX21 already accumulated this year
                                    ' in mANUALES is subtracted: 1500 − 1000 leaves 500.
                                    If mPERIODO.IsAnioInicio Then
                                        dblRest = dblExentoLey
                                    Else
                                        dblRest = dblExentoLey - conceptoEX21.AcumuladoAnual
                                    End If

                                    ' If earlier exemptions already exceed the ceiling, nothing
                                    ' more is exempt.
                                    If dblRest < 0 Then dblRest = 0

                                    ' Premium 600 with 500 remaining gives EX21 500 and PGR1 +100.
                                    ' Premium 400 with 500 remaining is fully exempt.
                                    If dblRest > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total

                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = dblRest
                                        .Item("PGR1").Total += (.Item("21").Total - dblRest)

                                        .Item("21").Exento = dblRest
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                Else
                                    ' Without annual data the full ceiling is compared: premium
                                    ' 1800 against 1500 exempts 1500 and adds 300 to PGR1.
                                    If .Item("21").Total > dblExentoLey Then
                                        .Item("EX21").Total = dblExentoLey
                                        .Item("PGR1").Total += (.Item("21").Total - dblExentoLey)

                                        .Item("21").Exento = dblExentoLey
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
    ''' Pays the unused vacation balance (20B) as days × SueldoDiario, fully taxable. Days come from
    ''' a captured Cap1, or else from the worker's first row in gdtVACACIONESSALDOS when the
    ''' settlement's PagaVac is "SI". In every other case the days are 0. Nothing is added to PGR1
    ''' here.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Try

            With mCONCEPTOS
                Dim drVac() As DataRow
                Dim intDiasSaldoVac As Integer
                Dim intPrestacion As Integer
                Dim intDuracion As Integer

                intDiasSaldoVac = 0
                intPrestacion = 0
                intDuracion = 0

                If .Item("20B").Capturado Then
                    ' The capture goes into an Integer, so a fractional Cap1 is rounded to whole
                    ' days on assignment.
                    intDiasSaldoVac = .Item("20B").Cap1
                ElseIf mFINIQUITO.PagaVac = "SI" Then

                    ' Rows are matched on the worker key, and only the first match is read.
                    drVac = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
                    If drVac.Length > 0 Then
                        intDiasSaldoVac = drVac(0).Item("SALDO")
                        intPrestacion = drVac(0).Item("PRESTACION")
                        intDuracion = drVac(0).Item("DURACION")

                        .Item("20B").Cap1 = intDiasSaldoVac
                        .Item("20B").Cap2 = intPrestacion
                        .Item("20B").Cap3 = intDuracion
                    End If

                End If

                ' Cap1 to Cap3 are rewritten from the locals on every path. A captured 20B
                ' therefore ends with Cap2 and Cap3 at 0, and only the table path leaves
                ' PRESTACION and DURACION in them.
                .Item("20B").Cap1 = intDiasSaldoVac
                .Item("20B").Cap2 = intPrestacion
                .Item("20B").Cap3 = intDuracion

                ' 8 days at SueldoDiario 400 give 3200, all Gravado.
                .Item("20B").Total = intDiasSaldoVac * mTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total


            End With

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets the settlement vacation premium (21). A captured 21 is priced from Cap3 (amount), then
    ''' Cap1 (days), then Cap2 (percent of 20 plus 20A). It is then split against the 15-day ceiling
    ''' without looking at annual accumulations. A non-captured 21 is handed to
    ''' p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_, unless the settlement key is EXTRA, in which case
    ''' 21 is left as earlier steps set it.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If .Item("21").Capturado = True Then
                            ' With every capture field empty, the premium and its recorded rate
                            ' are cleared.
                            If .Item("21").Cap1 = 0 And .Item("21").Cap2 = 0 And .Item("21").Cap3 = 0 Then
                                .Item("21").Total = 0
                                .Item("21").Cap2 = 0
                            ' Here Cap3 (amount) is checked before Cap1 (days), which is the
                            ' reverse of the order in p_20A_VacacionesProporcion.
                            ElseIf .Item("21").Cap3 <> 0 Then
                                .Item("21").Total = .Item("21").Cap3
                            ElseIf .Item("21").Cap1 <> 0 Then
                                ' 6 days × 400 × 25 / 100 = 600, and the rate used is written back
                                ' to Cap2.
                                .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * (mTRABAJADOR.f_pvaca / 100)
                                .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                            ElseIf .Item("21").Cap2 <> 0 Then
                                ' A percentage capture applies to the 20 and 20A money: (2000 +
                                ' 2630) × 25 / 100 = 1157.5.
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap2 / 100)
                            End If


                            ' The full 15-day ceiling is compared here. mCONCEPTOSANUALES is not
                            ' consulted on the captured path.
                            Dim dblExentoLey As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            If .Item("21").Total > dblExentoLey Then
                                .Item("EX21").Total = dblExentoLey
                                .Item("PGR1").Total += (.Item("21").Total - dblExentoLey)

                                .Item("21").Exento = dblExentoLey
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = .Item("21").Total

                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        Else
                            ' Exit Function leaves 21 exactly as p_20A_VacacionesProporcion or
                            ' earlier steps left it.
                            If mFINIQUITO.ClaveFiniquito.Trim = "EXTRA" Then
                                ' No aplica prima vacacional 
                                ' SOLO PAGO DE LIQUIDACION POR SALDO DE VACACIONES.
                                Exit Function
                            End If

                            If .Item("21").Capturado = True Then
                                .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            Else
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If
                        End If

                    End With

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices 21 from the vacation days p_20A_VacacionesProporcion stored in 20A.Cap1. When that is
    ''' 0, it prices 21 as a percentage of the 20 and 20A money. It then splits the premium against
    ''' the 15-day ceiling less the year's EX21 accumulations and adds EX21 to EXEN. It must run
    ''' after p_20A_VacacionesProporcion because it reads that method's results.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim dblExentoLey As Double
        Dim dblDif As Double
        Dim dblDeducAct As Double

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        dblExentoLey = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                        dblDeducAct = .Item("20A").Cap1
                        If dblDeducAct <> 0 Then
                            ' Day-based premium: 6.575 days × 400 × 25 / 100 = 657.5. Cap1 and
                            ' Cap2 record the days and rate, and Cap3 is cleared.
                            .Item("21").Total = (dblDeducAct * mTRABAJADOR.SueldoDiario) * (mTRABAJADOR.f_pvaca / 100)

                            .Item("21").Cap1 = dblDeducAct
                            .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                            .Item("21").Cap3 = 0
                        Else
                            ' Without days, the percentage applies to the vacation money, and Cap3
                            ' keeps that base. 20 of 2000 and 20A of 630 at 25% give 657.5.
                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                            .Item("21").Cap1 = 0
                            .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                            .Item("21").Cap3 = (.Item("20").Total + .Item("20A").Total)
                        End If

                        If (Not mCONCEPTOSANUALES Is Nothing) Then
                            Dim conceptoEX21 As CLS_CONCEPTO
                            conceptoEX21 = mCONCEPTOSANUALES.Item("EX21")
                            dblDif = 0
                            If mPERIODO.IsAnioInicio Then
                                dblDif = dblExentoLey
                            Else
                                ' Comparing printed forms gives a remainder of 0 whenever they
                                ' match. The subtraction would give the same for equal values.
                                If (dblExentoLey.ToString = conceptoEX21.AcumuladoAnual.ToString) Then
                                    dblDif = 0
                                Else
                                    dblDif = dblExentoLey - conceptoEX21.AcumuladoAnual
                                End If

                            End If
                            ' A negative remainder, meaning the year's exemption is already spent,
                            ' is treated as nothing left.
                            If dblDif < 0 Then dblDif = 0
                            ' Remaining 800 against a premium of 657.5 makes it fully exempt.
                            ' Remaining 500 gives EX21 500 and PGR1 +157.5.
                            If dblDif > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total

                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf dblDif > 0 Then
                                .Item("EX21").Total = dblDif
                                .Item("PGR1").Total += (.Item("21").Total - dblDif)

                                .Item("21").Exento = dblDif
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                ' With no remaining allowance, the premium is entirely Gravado.
                                .Item("EX21").Total = 0

                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        Else
                            ' Without annual data the full ceiling applies: premium 1800 against
                            ' 1500 gives EX21 1500 and PGR1 +300.
                            If .Item("21").Total > dblExentoLey And .Item("21").Total > 0 Then
                                .Item("EX21").Total = dblExentoLey
                                .Item("PGR1").Total += (.Item("21").Total - dblExentoLey)
                                .Item("21").Exento = dblExentoLey
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            Else
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If

                        End If

                        ' EXEN accumulates with +=, so each call of this method adds its EX21 once
                        ' more.
                        .Item("EXEN").Total += .Item("EX21").Total
                    End With

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Prices the proportional year-end bonus (30). A captured 30 is days (Cap1 × SueldoDiario) or
    ''' an amount (Cap2). Otherwise it accrues from the start of the leave year, or the hire date if
    ''' later, to the leave date, less faltas, at PrestacionAguinaldo / 365 days per day. EXTRA
    ''' settlements keep their existing 30. Every path then splits 30 against a 30-day ceiling less
    ''' the year's EX30 already exempted. The taxable part is stored in Gravado but not added to
    ''' PGR1 here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Try
            Dim TRABAJADOR As CLS_TRABAJADOR

            With mCONCEPTOS

                TRABAJADOR = mTRABAJADOR

                If (.Item("30").Capturado = True) Then

                    ' Cap1 days take priority over a Cap2 amount, and an empty capture zeroes the
                    ' bonus.
                    If (.Item("30").Cap1 <> 0) Then
                        .Item("30").Total = .Item("30").Cap1 * TRABAJADOR.SueldoDiario
                    ElseIf (.Item("30").Cap2 <> 0) Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then

                    Dim dtFechaIni As Date

                    ' Same year start as in p_20A_VacacionesProporcion, taken from the leave
                    ' date.
                    dtFechaIni = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                    ' Hired during the leave year means the bonus accrues only from the hire date.
                    If mFINIQUITO.FechaIngreso >= dtFechaIni Then
                        dtFechaIni = mFINIQUITO.FechaIngreso
                    End If

                    Dim dtAusentismos As DataTable
                    Dim strFiltro As String
                    Dim IntDiasFaltas As Integer

                    IntDiasFaltas = 0
                    dtAusentismos = TRABAJADOR.GetAusentismos()
                    If dtAusentismos IsNot Nothing Then
                        strFiltro = "(fecha_ausentismo>=#" & Format(dtFechaIni, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        ' Only F, P, X and S rows reduce bonus days. I-type rows are not
                        ' subtracted here, unlike the vacation accrual for some payroll types.
                        IntDiasFaltas = dtAusentismos.Select(strFiltro).Length
                    End If

                    If gdtINCAPACIDADES IsNot Nothing Then
                        strFiltro = "(CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave & "') and (fecha>='" & _
                                                            Format(dtFechaIni, "dd/MM/yyyy") & "' and fecha<='" & _
                                                            Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"

                        Dim IntDiasIncapacidad As Integer
                        IntDiasIncapacidad = gdtINCAPACIDADES.Select(strFiltro).Length
                    End If

                    Dim decDiasAgui As Double
                    Dim IntDias As Integer


                    ' An inclusive window of 181 days with 3 faltas gives 178 days.
                    IntDias = (DateDiff(DateInterval.Day, dtFechaIni, mFINIQUITO.FechaBaja) + 1) - IntDiasFaltas

                    ' A 15-day bonus accrues 15 / 365 ≈ 0.041096 days per day. 178 days give about
                    ' 7.315 bonus days, or about 2926.03 at SueldoDiario 400.
                    decDiasAgui = TRABAJADOR.PrestacionAguinaldo / 365

                    Dim DblAguiAntesISR As Double
                    Dim IntDiasAgui As Integer

                    IntDiasAgui = IntDias
                    DblAguiAntesISR = decDiasAgui * IntDiasAgui * TRABAJADOR.SueldoDiario

                    ' Cap1 records the accrued bonus days, not money.
                    .Item("30").Cap1 = decDiasAgui * IntDiasAgui

                    .Item("30").Total = DblAguiAntesISR

                End If

                'Determina el Monto de Exento Legal 

                Dim dblAntExentoLey As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' The exempt allowance shrinks by what was already exempted as EX30 this year. A
                ' daily base of 100 gives 3000, and 500 already used leaves 2500.
                dblAntExentoLey -= mANUALES.Item("EX30").AcumuladoAnual                  'RESTA AL EXCENTO LEGAL,  LA CANTIDAD DE EXENTOS DE AGUINALDO 
                ' Overused allowances are clamped to 0 instead of going negative.
                dblAntExentoLey = IIf(dblAntExentoLey < 0, 0, dblAntExentoLey)

                ' A bonus of 2926.03 with 2500 left gives EX30 2500 and Gravado 426.03. A bonus of
                ' 2000 is fully exempt. With nothing left, all of it is Gravado.
                If .Item("30").Total > dblAntExentoLey And dblAntExentoLey > 0 Then

                    .Item("EX30").Total = dblAntExentoLey
                    .Item("30").Exento = dblAntExentoLey
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                ElseIf .Item("30").Total <= dblAntExentoLey And dblAntExentoLey > 0 Then

                    .Item("EX30").Total = .Item("30").Total

                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf dblAntExentoLey = 0 Then

                    .Item("EX30").Total = 0

                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the indemnity (32). A captured 32 is priced from Cap1 days × SueldoDiario, else Cap2,
    ''' else Cap3 as an amount, unless the settlement key is F05. Otherwise settlement fields are
    ''' tried in order: AntiguedadMonto, IndemnizacionMeses (× 30 days), IndeminizacionDias,
    ''' AntiguedadDias. The first nonzero one wins, and if all are 0, 32 keeps its previous Total.
    ''' No exempt split happens here. c_EXENTOS_INDEMNIZACION_ runs later in
    ''' ProcesarCalculoFiniquito for that.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim ConceptoIndemnizacion As CLS_CONCEPTO

            ConceptoIndemnizacion = mCONCEPTOS.Item("32")

            With ConceptoIndemnizacion
                ' A captured 32 is honoured only outside F05. An F05 settlement falls to the Else
                ' branch even when 32 is captured.
                If (.Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05") Then
                    'se capturo por cantidad de dias
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf (.Cap2 <> 0) Then
                        'se capturo la indemnizacion por dias
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        'se capturo la indmnizacion por el monto total
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then      'NO INDEMNIZACION POR RENUNCIA VOLUNTARIA   

                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' Cap1 is derived back from the amount: 12000 / SueldoDiario 400 = 30
                            ' days.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            'se capturo la indemnizacion por meses
                            .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                            ' 3 months → 90 days → 90 × 400 = 36000.
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            'se captura la indemnizacion por dias 
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    Else                                            'POR RENUNCIA VOLUNTARIA 
                        ' On the F05 path the daily rate is 32's own Cap3 instead of SueldoDiario.
                        ' 45 days with Cap3 400 give 18000.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            'se capturo la indemnizacion por meses
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * (.Cap3)
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            'se captura la indemnizacion por dias 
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
    ''' Sets 32A. A captured value is taken from Cap1 or else Cap2 as an amount. Otherwise Cap1
    ''' holds a day count built from the settlement's AntiguedadDias and the worker's Antiguedad,
    ''' and Total is that count × SueldoDiario. 32A is then added to PGR3 and left fully taxable.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS

                Dim intTopeGratif As Double
                intTopeGratif = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                If mCONCEPTOS.Item("32A").Capturado Then
                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If
                Else
                    ' AntiguedadDias / 365 × 20: 1095 days are 3 years, so 60 days, or 24000 at
                    ' 400.
                    mCONCEPTOS.Item("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                End If


                ' 32A feeds PGR3 with +=, not PGR1, so it does not enter the base d_51 projects.
                .Item("PGR3").Total += .Item("32A").Total

                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only a captured 32B is set, from Cap1. Otherwise 32B is left as found, with no exempt split.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the seniority premium (33) on a daily base capped at twice the daily UMA or minimum
    ''' wage (AplicaUma picks which). With a base of 100, a SueldoDiario of 400 is priced at 200,
    ''' while 150 stays 150. A captured 33 uses Cap1 days × the capped base, or a Cap2 amount. If 33
    ''' is not captured, it is priced only when Antiguedad is at least 15, and otherwise keeps its
    ''' earlier value.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim intExLegal As Double
        Try

            intExLegal = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS.Item("33")
                If mCONCEPTOS.Item("33").Capturado = True Then
                    If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                        If mTRABAJADOR.SueldoDiario > intExLegal * 2 Then
                            mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (intExLegal * 2)
                        Else
                            mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                    Else
                        mCONCEPTOS.Item("33").Total = 0
                    End If

                ElseIf mTRABAJADOR.Antiguedad >= 15 Then
                    If mTRABAJADOR.SueldoDiario > intExLegal * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Capped base × PrimaAntiguedad days × Antiguedad: 200 × 12 × 16 = 38400.
                        ' Cap1 records PrimaAntiguedad.
                        mCONCEPTOS.Item("33").Total = intExLegal * 2 * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the punctuality bonus (40). A captured 40 takes the first nonzero of Cap1 to Cap3.
    ''' Otherwise days from DVIG, 20.Cap1, DIASC, DIASZ and SEPD are capped at the period length,
    ''' and DPEND is added after the cap. The bonus is SueldoDiario × days × a rate picked by
    ''' CategoriaFactor. Any DIASF or DIASS days cancel it. The bonus is fully taxable and nothing
    ''' is added to PGR1 here.
    ''' </summary>
    Public Function p_40_PremioPuntualidad_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim dblImporteXDiaTrab As Double
            Dim dblDiasPagaPremio As Double

            Dim IntUma As Double
            IntUma = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS.Item("40")
                ' Categories starting with "Q" allow 15 days, and every other category allows 6.
                dblDiasPagaPremio = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)
                Dim MontoPremioXDia As Double

                ' CategoriaFactor "C" uses PremioPuntualidadCp, and any other value uses
                ' PremioPuntualidadSp.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    MontoPremioXDia = gPARAMS02.PremioPuntualidadCp
                Else
                    MontoPremioXDia = gPARAMS02.PremioPuntualidadSp
                End If

                If (.Capturado = True) Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    Dim dblDiasTrabajados As Double

                    dblDiasTrabajados = mCONCEPTOS.Item("DVIG").Total + _
                                        mCONCEPTOS.Item("20").Cap1 + _
                                        mCONCEPTOS.Item("DIASC").Total + _
                                        mCONCEPTOS.Item("DIASZ").Total + _
                                        mCONCEPTOS.Item("SEPD").Total

                    ' 17 days in a Q period are capped to 15.
                    dblDiasTrabajados = IIf(dblDiasTrabajados > dblDiasPagaPremio, dblDiasPagaPremio, dblDiasTrabajados)


                    ' DPEND is added after the cap, so 15 + 2 pending days give 17.
                    dblDiasTrabajados = dblDiasTrabajados + mCONCEPTOS.Item("DPEND").Total


                    dblDiasTrabajados = IIf(dblDiasTrabajados < 0, 0, dblDiasTrabajados)


                    dblImporteXDiaTrab = mTRABAJADOR.SueldoDiario * dblDiasTrabajados

                    ' 400 × 17 days × a rate of 0.1 gives 680.
                    .Total = dblImporteXDiaTrab * MontoPremioXDia

                    ' A single unjustified absence or suspension day removes the whole bonus.
                    If (mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASS").Total > 0) Then
                        .Total = 0
                    End If

                End If


                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad_fin : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets the attendance bonus (41). The day count is built as in p_40_PremioPuntualidad_fin, but
    ''' it is priced on the daily UMA or minimum wage instead of SueldoDiario, and absences do not
    ''' cancel it. A captured 41 takes the first nonzero of Cap1 to Cap3. The bonus is fully taxable
    ''' and nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_41_PremioAsistencia_Fin(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim intUma As Double
            intUma = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim dblImporteXDiaTrab As Double
            Dim dblDiasPagaPremio As Double

            With mCONCEPTOS.Item("41")
                dblDiasPagaPremio = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)


                If (.Capturado = True) Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    Dim dblDiasTrabajados As Double

                    dblDiasTrabajados = mCONCEPTOS.Item("DVIG").Total + _
                                                                            mCONCEPTOS.Item("20").Cap1 + _
                                                                            mCONCEPTOS.Item("DIASC").Total + _
                                                                            mCONCEPTOS.Item("DIASZ").Total + _
                                                                            mCONCEPTOS.Item("SEPD").Total

                    dblDiasTrabajados = IIf(dblDiasTrabajados > dblDiasPagaPremio, dblDiasPagaPremio, dblDiasTrabajados)

                    dblDiasTrabajados = dblDiasTrabajados + mCONCEPTOS.Item("DPEND").Total

                    dblDiasTrabajados = IIf(dblDiasTrabajados < 0, 0, dblDiasTrabajados)

                    ' A daily base of 100 × 15 days gives 1500, and a rate of 0.1 then gives 150.
                    dblImporteXDiaTrab = intUma * dblDiasTrabajados
                    ' Cap3 records the days behind the computed bonus. It is only read back as an
                    ' amount when 41 is captured.
                    .Cap3 = dblDiasTrabajados


                    ' CategoriaFactor "C" picks PremioAsistenciaCp, and any other value picks
                    ' PremioAsistenciaSp.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Total = dblImporteXDiaTrab * gPARAMS02.PremioAsistenciaCp
                    Else
                        .Total = dblImporteXDiaTrab * gPARAMS02.PremioAsistenciaSp
                    End If


                End If

                .Exento = 0
                .Gravado = .Total - .Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia_Fin : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Pays out the worker's savings fund (44), all of it exempt. A captured 44 takes the first
    ''' nonzero Cap. Otherwise it is saldo 54 plus this period's 42. EX44 is assigned with = here,
    ''' while p_44A_LiquidacionFondoAhorroEmpresa adds to it with +=, so this method has to run
    ''' first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                            ByVal mPERIODO As CLS_PERIODO,
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS.Item("44")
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
                    ' A captured payout is fully exempt, and EX44 starts from it.
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento

                Else
                    'Es el saldo 54=TOTAL DEL FONDO DESCONTADO TRABAJADOR 
                    If (Not mSALDOS.Item("54") Is Nothing) Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    ' Saldo 5000 plus 42 of 250 gives 5250, all exempt and carried into EX44.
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
    ''' Pays out the company's savings-fund share (44A) from saldo 54A plus this period's 42, or
    ''' from a capture. It is all exempt. The exemption is added onto the EX44 that
    ''' p_44_LiquidacionFondoAhorroTrabajador started.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                               ByVal mPERIODO As CLS_PERIODO,
                                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION)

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
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    'Es el saldo 54A=TOTAL DEL FONDO APORTADO EMPRESA 
                    If (Not mSALDOS.Item("54A") Is Nothing) Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    ' The same concept 42 used by 44 is added here again. With saldo 54A of 5000
                    ' and 42 of 250, EX44 grows from 5250 to 10500.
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
    ''' Sets pantry vouchers (45). Days worked are DVIG, DFXV, DPEND and DIASC less incapacity and
    ''' the absence day concepts. A ceiling of 30.4 daily UMA or minimum-wage units is rounded,
    ''' prorated by days worked over the calendar days of the period's starting month, and rounded
    ''' again. The voucher amount is set fully taxable, and EX49, EXEN, PGR1 and the 49 split are
    ''' updated.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        Dim dblTotUni As Double
                        Dim dblExento As Double


                        Dim dblDiasTrabajados As Double

                        dblDiasTrabajados = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DFXV").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total
                        dblDiasTrabajados = dblDiasTrabajados - mCONCEPTOS.Item("DINCAP").Total
                        dblDiasTrabajados = dblDiasTrabajados - mCONCEPTOS.Item("DIASF").Total
                        dblDiasTrabajados = dblDiasTrabajados - mCONCEPTOS.Item("DIASJ").Total
                        dblDiasTrabajados = dblDiasTrabajados - mCONCEPTOS.Item("DIASM").Total
                        dblDiasTrabajados = dblDiasTrabajados - mCONCEPTOS.Item("DIAST").Total
                        dblDiasTrabajados = dblDiasTrabajados - mCONCEPTOS.Item("DIASP").Total
                        dblDiasTrabajados = dblDiasTrabajados - mCONCEPTOS.Item("DIASR").Total
                        dblDiasTrabajados = dblDiasTrabajados - mCONCEPTOS.Item("DIASS").Total
                        ' A 15-day period with 1 incapacity day and 1 falta leaves 13 days.
                        dblDiasTrabajados = dblDiasTrabajados - mCONCEPTOS.Item("DIASX").Total


                        ' This is the length of the month containing FechaInicial: 28 to 31.
                        Dim IntDiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        dblTotUni = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30.4     'Obtiene el Total del Exento
                        ' The fraction is compared with 0.5 strictly, so an exact .5 truncates:
                        ' 3040.5 → 3040 and 3041.6 → 3042.
                        If dblTotUni - Decimal.Truncate(dblTotUni) > 0.5 Then
                            dblTotUni = Decimal.Truncate(dblTotUni) + 1
                        Else
                            dblTotUni = Decimal.Truncate(dblTotUni)
                        End If

                        ' A monthly ceiling of 3042 over a 30-day month for 15 days gives 1521.
                        dblTotUni = (dblTotUni / IntDiasMes) * dblDiasTrabajados

                        If dblTotUni - Decimal.Truncate(dblTotUni) > 0.5 Then
                            dblTotUni = Decimal.Truncate(dblTotUni) + 1
                        Else
                            dblTotUni = Decimal.Truncate(dblTotUni)
                        End If

                        If (.Item("45").Capturado = True) Or (.Item("45").Cap1 <> 0) Or (.Item("45").Cap1 = 0) Then

                            ' On this path 45 is taken from Cap1. It is fully taxable because EX49
                            ' is 0, so EXEN gains nothing and PGR1 gains the whole 45.
                            .Item("45").Total = .Item("45").Cap1

                            dblExento = 0
                            .Item("45").Exento = dblExento
                            .Item("45").Gravado = .Item("45").Total - dblExento

                            .Item("EX49").Total = dblExento
                            .Item("EXEN").Total += .Item("EX49").Total

                            .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total


                            ' 49's split is recalculated from its own Total with Exento 0, so all
                            ' of 49 becomes Gravado.
                            .Item("49").Exento = dblExento
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento


                        Else
                            Dim dblMontoVales As Double

                            dblMontoVales = 0

                            .Item("45").Total = 0
                            Dim estrategia As Double = 0

                            ' A TipoTrabajador starting with "S" uses ValesDespensaSp, and any
                            ' other value uses ValesDespensaCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                estrategia = gPARAMS02.ValesDespensaSp
                            Else
                                estrategia = gPARAMS02.ValesDespensaCp
                            End If
                            ' 400 × 15 days × a rate of 0.1 gives 600.
                            dblMontoVales = mTRABAJADOR.SueldoDiario * dblDiasTrabajados * estrategia


                            If dblMontoVales - Decimal.Truncate(dblMontoVales) > 0.5 Then
                                dblMontoVales = Decimal.Truncate(dblMontoVales) + 1
                            Else
                                dblMontoVales = Decimal.Truncate(dblMontoVales)
                            End If

                            ' 600 under a ceiling of 1521 is kept, while 1800 would be cut to
                            ' 1521.
                            If dblMontoVales > dblTotUni Then
                                dblMontoVales = dblTotUni
                            End If


                            .Item("45").Total = dblMontoVales

                            dblExento = 0
                            .Item("45").Exento = dblExento
                            .Item("45").Gravado = .Item("45").Total - dblExento

                            .Item("EX49").Total = dblExento
                            .Item("EXEN").Total += .Item("EX49").Total

                            .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)

                            .Item("49").Exento = dblExento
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
    ''' Savings-box payout (49Y). If captured, the first nonzero Cap is used. Otherwise it is
    ''' taken from saldo 64 when mSALDOS holds it.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            ' Only Total is set here. No Exento, Gravado, EX or PGR1 figure is written for 49Y.
            With mCONCEPTOS.Item("49Y")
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
                    'Es el saldo excento 64= Caja de ahorro 
                    If (Not mSALDOS.Item("64") Is Nothing) Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If


                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets interest on the savings box (49Z) only when captured, taking the first nonzero Cap. A
    ''' non-captured 49Z keeps whatever Total it had.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS.Item("49Z")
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

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets the uniform concept (818). A captured 818 takes Cap1. Otherwise it is set only when
    ''' concept 60 has a nonzero annual accumulation, as three days of SueldoDiario capped at 350.
    ''' SueldoDiario 100 gives 300, and 150 gives 350.
    ''' </summary>
    Public Function p_818_UNIFORME_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If (.Item("818").Capturado = True) Then
                        .Item("818").Total = .Item("818").Cap1
                    Else

                        If (mANUALES.Item("60").AcumuladoAnual <> 0) Then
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
    ''' Computes tax on the taxable base PGR1 by projecting it to DiasProyecta days. Taxable days
    ''' are DVIG + DVAC + DPEND. The monthly tax from table 113 is the excess over the lower limit ×
    ''' its rate, plus the fixed fee. That tax and the credit from table 115's fixed fee are scaled
    ''' back to the actual days. A positive net goes to 51 and a negative net to 51A. Nonzero Cap
    ''' values on PGR1, IMP1, CRED, 51 and 51A override the computed figures.
    ''' </summary>
    Public Overridable Function d_51_ISPT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                 ByVal mPERIODO As CLS_PERIODO,
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim tablaImpuestos1 As CLS_TABLAS_IMPUESTOS
            Dim tablaImpuestos2 As CLS_TABLAS_IMPUESTOS
            Dim tablaImpuestos3 As CLS_TABLAS_IMPUESTOS
            Dim acumuladoGravado As Double
            Dim LimiteInferior As Double
            Dim CuotaFija As Double
            Dim Exced As Double
            Dim ImpuestoMensual As Double
            Dim subsidioMensual As Double
            Dim ImpuestoProyectado As Double
            Dim DiasProyecta As Double

            Dim TRABAJADOR As CLS_TRABAJADOR
            With mCONCEPTOS
                TRABAJADOR = mTRABAJADOR

                DiasProyecta = gPARAMS02.DiasProyecta
                acumuladoGravado = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                Dim acumMesGravado As Double
                acumMesGravado = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                ' At month end the month's accumulated PGR1 plus this PGR1 is used as the monthly
                ' base without projection. Otherwise PGR1 is projected, and with no taxable days
                ' the base is 0.
                If mPERIODO.IsMesFin = True Then
                    ImpuestoProyectado = mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total
                ElseIf acumuladoGravado > 0 Then
                    ' PGR1 3000 over 15 days with DiasProyecta 30.4 projects to 200 × 30.4 = 6080.
                    ImpuestoProyectado = .Item("PGR1").Total / acumuladoGravado * DiasProyecta
                Else
                    ImpuestoProyectado = 0
                End If

                ' PGR1 overrides are checked without regard to Capturado. When one applies, the
                ' base is re-projected from the override, including at month end.
                If (.Item("PGR1").Cap1 <> 0) Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    ImpuestoProyectado = IIf(acumuladoGravado > 0, .Item("PGR1").Total / acumuladoGravado * DiasProyecta, 0)
                ElseIf (.Item("PGR1").Cap2 <> 0) Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    ImpuestoProyectado = IIf(acumuladoGravado > 0, .Item("PGR1").Total / acumuladoGravado * DiasProyecta, 0)
                ElseIf (.Item("PGR1").Cap3 <> 0) Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    ImpuestoProyectado = IIf(acumuladoGravado > 0, .Item("PGR1").Total / acumuladoGravado * DiasProyecta, 0)
                End If

                tablaImpuestos1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ImpuestoProyectado)
                tablaImpuestos2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ImpuestoProyectado)
                tablaImpuestos3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ImpuestoProyectado)
                LimiteInferior = tablaImpuestos1.LimiteInferior
                CuotaFija = tablaImpuestos1.CuotaFija
                Exced = tablaImpuestos1.Excedente / 100
                ' Base 6080, lower limit 5000, rate 10% and fixed fee 300 give 408 a month. IMP1 =
                ' 408 / 30.4 × 15 ≈ 201.32.
                ImpuestoMensual = ((ImpuestoProyectado - LimiteInferior) * Exced) + CuotaFija
                .Item("IMP1").Total = ImpuestoMensual / DiasProyecta * acumuladoGravado
                If .Item("IMP1").Capturado Then
                    If (.Item("IMP1").Cap1 <> 0) Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf (.Item("IMP1").Cap2 <> 0) Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf (.Item("IMP1").Cap3 <> 0) Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If
                End If
                ' SUBS is forced to 0, so only CRED offsets the tax.
                .Item("SUBS").Total = 0
                subsidioMensual = tablaImpuestos3.CuotaFija
                ' A fixed fee of 304 gives a credit of 304 / 30.4 × 15 = 150. CRED overrides apply
                ' without a Capturado check.
                .Item("CRED").Total = subsidioMensual / DiasProyecta * acumuladoGravado
                If (.Item("CRED").Cap1 <> 0) Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf (.Item("CRED").Cap2 <> 0) Then
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf (.Item("CRED").Cap3 <> 0) Then
                    .Item("CRED").Total = .Item("CRED").Cap3
                End If
                Dim impuesto As Double
                ' IMP1 201.32 less CRED 150 gives 51 = 51.32. Against a CRED of 250, 51A = −48.68
                ' is stored as a negative value.
                impuesto = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)
                If impuesto > 0 Then
                    .Item("51").Total = impuesto
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = impuesto
                End If
                If .Item("51").Capturado Then
                    If (.Item("51").Cap1 <> 0) Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf (.Item("51").Cap2 <> 0) Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf (.Item("51").Cap3 <> 0) Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If
                ' 51A overrides apply whether or not 51A is marked Capturado.
                If (.Item("51A").Cap1 <> 0) Then
                    .Item("51A").Total = .Item("51A").Cap1
                ElseIf (.Item("51A").Cap2 <> 0) Then
                    .Item("51A").Total = .Item("51A").Cap2
                ElseIf (.Item("51A").Cap3 <> 0) Then
                    .Item("51A").Total = .Item("51A").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_FIN_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Hands the settlement tax to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC.
    ''' ProcesarCalculoFiniquito calls this method with the settlement's AplicaPagoSubs. Being
    ''' Overridable, a subclass can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                 ByVal mPERIODO As CLS_PERIODO,
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the worker's social-security deduction (52) from SueldoIntegrado and the newest
    ''' rate row in dbPORCIMSS dated up to the period end. Rates cpt, pdt and crpt apply to the full
    ''' SDI, cpt only to the part above three times the UMA or minimum-wage base. ivt and cvt apply
    ''' to an SDI capped at ivst or cvst times that base. Workers at or below minimum wage get 52 =
    ''' 0 and the amount is moved to PCOSM. A captured 52 simply takes Cap1.
    ''' </summary>
    Public Function d_52_Imss_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim cpt As Double
        Dim pdt As Double
        Dim crpt As Double
        Dim ivt As Double
        Dim cvt As Double
        Dim cvst As Integer
        Dim ivst As Integer
        Dim intDiasMes As Double

        Try
            Dim conceptoImss As CLS_CONCEPTO
            With mCONCEPTOS
                With mTRABAJADOR

                    Dim intTopeGratif As Double
                    intTopeGratif = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    Dim intUMA As Double
                    intUMA = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    Dim DIAS_A_PAGAR_TOTAL_DEL_MES As Double
                    Dim SDI_TRABAJADOR As Double
                    Dim Dias_PAGADOS_No_Laborados_PRIMA_DOMI As Double

                    DIAS_A_PAGAR_TOTAL_DEL_MES = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    Dias_PAGADOS_No_Laborados_PRIMA_DOMI = mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASP").AcumuladoMensual
                    Dias_PAGADOS_No_Laborados_PRIMA_DOMI -= mANUALES.Item("DIASM").AcumuladoMensual + mANUALES.Item("DIAST").AcumuladoMensual


                    If intDiasMes >= 7 Then

                        Dias_PAGADOS_No_Laborados_PRIMA_DOMI = Dias_PAGADOS_No_Laborados_PRIMA_DOMI - 7
                    Else
                        Dias_PAGADOS_No_Laborados_PRIMA_DOMI = 0
                    End If


                    Dim TotCptoHrsDomi As Double
                    Dim HRSSASt As Double

                    TotCptoHrsDomi = mCONCEPTOS.Item("DAUS").Total

                    HRSSASt = Dias_PAGADOS_No_Laborados_PRIMA_DOMI + TotCptoHrsDomi


                    HRSSASt = IIf(HRSSASt < 0, 0, HRSSASt)

                    HRSSASt = 0

                    Dim TotCptoHrsLab As Double

                    ' Paid days are summed from the day concepts that count as worked for this
                    ' deduction.
                    TotCptoHrsLab = mCONCEPTOS.Item("DNOM").Total + _
                                    mCONCEPTOS.Item("DPEND").Total + _
                                   mCONCEPTOS.Item("DIASC").Total + _
                                   mCONCEPTOS.Item("SEPD").Total + _
                                   mCONCEPTOS.Item("DFXV").Total + _
                                   mCONCEPTOS.Item("DPXP").Total + _
                                   mCONCEPTOS.Item("DIASZ").Total

                    'Pago Prima Dominical de Confianza 


                    Dim PagaPrimaDominicalConfianza As Boolean
                    PagaPrimaDominicalConfianza = DIAS_A_PAGAR_TOTAL_DEL_MES = 31 And _
                                                  Mid(mPERIODO.Categoria, 1, 1) = "Q" And _
                                                  mPERIODO.IsMesFin And _
                                                  Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And _
                                                  gPARAMS02.PagoConfianza


                    conceptoImss = mCONCEPTOS.Item("52")

                    Dim dblDiasCpt As Double
                    Dim dblDiasPdt As Double
                    Dim dblDiasCrpt As Double
                    Dim dblDiasIvt As Double
                    Dim dblDiasCvt As Double

                    ' The same working-day count serves cpt, pdt and crpt: paid days less
                    ' incapacity, DIASM and DIAST days.
                    dblDiasCpt = TotCptoHrsLab - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                    dblDiasPdt = TotCptoHrsLab - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                    dblDiasCrpt = TotCptoHrsLab - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                    ' The ivt and cvt counts also drop the DAUS absence days, so 15 paid days with
                    ' 2 absences leave 13 days for these two rates.
                    dblDiasIvt = TotCptoHrsLab - TotCptoHrsDomi - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                    dblDiasCvt = TotCptoHrsLab - TotCptoHrsDomi - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)

                    Dim AcumSalMinGzoQuinc As Double
                    Dim AcumCtasInd As Double
                    Dim AcumCtasPat As Double
                    Dim AcumPrestDinero As Double

                    Dim TotalImpSueldoMensual As Double


                    If conceptoImss.Capturado = True Then

                        conceptoImss.Total = conceptoImss.Cap1
                    Else
                        SDI_TRABAJADOR = .SueldoIntegrado

                        ' Picks the latest rate row dated up to the period's end, taking the newest first.
                        Dim rowsf() As DataRow = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                        If (rowsf.Length > 0) Then
                            Dim rowf As DataRow = rowsf(0)
                            ' A null rate column reads as 0. If no row matches at all, every rate
                            ' stays 0 and 52 comes out 0. cvst and ivst are Integers, so
                            ' fractional multipliers are rounded on assignment.
                            cpt = IIf(Not IsDBNull(rowf.Item("cpt")), rowf.Item("cpt"), 0)
                            pdt = IIf(Not IsDBNull(rowf.Item("pdt")), rowf.Item("pdt"), 0)
                            crpt = IIf(Not IsDBNull(rowf.Item("crpt")), rowf.Item("crpt"), 0)

                            ivt = IIf(Not IsDBNull(rowf.Item("ivt")), rowf.Item("ivt"), 0)
                            cvt = IIf(Not IsDBNull(rowf.Item("cvt")), rowf.Item("cvt"), 0)
                            cvst = IIf(Not IsDBNull(rowf.Item("cvst")), rowf.Item("cvst"), 0)
                            ivst = IIf(Not IsDBNull(rowf.Item("ivst")), rowf.Item("ivst"), 0)

                        End If


                        ' Only the SDI above three times the base pays cpt. SDI 500, base 100, cpt
                        ' 0.4 and 15 days give (500 − 300) × 0.004 × 15 = 12.
                        TotalImpSueldoMensual = (SDI_TRABAJADOR - (intTopeGratif * 3)) * (cpt / 100) * (dblDiasCpt)

                        If TotalImpSueldoMensual < 0 Then TotalImpSueldoMensual = 0

                        ' Both rates apply to the full SDI: 500 × 0.25% × 15 = 18.75.
                        AcumPrestDinero = SDI_TRABAJADOR * (pdt / 100) * (dblDiasPdt)

                        AcumSalMinGzoQuinc = SDI_TRABAJADOR * (crpt / 100) * (dblDiasCrpt)

                        ' SDI is capped at ivst times the base. With ivst 25 and base 100 the cap
                        ' is 2500, so an SDI of 500 is used as is.
                        If .SueldoIntegrado >= (ivst * intUMA) Then
                            AcumCtasPat = intUMA * ivst * (ivt / 100) * (dblDiasIvt)
                        Else
                            AcumCtasPat = .SueldoIntegrado * (ivt / 100) * (dblDiasIvt)
                        End If

                        If .SueldoIntegrado >= (cvst * intUMA) Then
                            AcumCtasInd = intUMA * cvst * (cvt / 100) * (dblDiasCvt)
                        Else
                            AcumCtasInd = .SueldoIntegrado * (cvt / 100) * (dblDiasCvt)
                        End If



                        If TotalImpSueldoMensual < 0 Then TotalImpSueldoMensual = 0

                        ' At minimum wage the worker pays nothing, and the same sum is recorded in
                        ' PCOSM.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            mCONCEPTOS.Item("52").Total = 0
                            mCONCEPTOS.Item("PCOSM").Total = TotalImpSueldoMensual + AcumPrestDinero + AcumSalMinGzoQuinc + AcumCtasPat + AcumCtasInd
                        Else
                            mCONCEPTOS.Item("52").Total = TotalImpSueldoMensual + AcumPrestDinero + AcumSalMinGzoQuinc + AcumCtasPat + AcumCtasInd
                            ' 52A is cleared only on the above-minimum path.
                            mCONCEPTOS.Item("52A").Total = 0
                        End If


                    End If

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_52_Imss_fin : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets deduction 53 from a captured Cap1, or otherwise mirrors the voucher amount
    ''' p_45_ValesDespensa_FIN placed in 45.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If (.Item("53").Capturado = True) Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Returns the savings fund (54B) as saldo 54 + saldo 54A + twice this period's 42, less what
    ''' 54B already accumulated this year. 5000 + 5000 + 2 × 250 − 1000 gives 9500. A captured 54B
    ''' takes the first nonzero Cap. Without saldo 54, a non-captured 54B keeps its prior value.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim monto As Double
            monto = mANUALES.Item("54B").AcumuladoAnual

            With mCONCEPTOS.Item("54B")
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
                    'Es el saldo 54=TOTAL DEL FONDO DESCONTADO TRABAJADOR 
                    If (Not mSALDOS.Item("54") Is Nothing) Then
                        Dim dblSaldo54A As Double = 0
                        ' A missing saldo 54A counts as 0 rather than stopping the calculation.
                        If (Not mSALDOS.Item("54A") Is Nothing) Then dblSaldo54A = mSALDOS.Item("54A").Saldo
                        .Total = (mSALDOS.Item("54").Saldo) + (dblSaldo54A) + (mCONCEPTOS.Item("42").Total * 2) - monto
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets the credit deduction 56. A captured 56 takes the first nonzero Cap. If
    ''' Tipo_mov_infonavit is 1 the deduction is 0. For TipoCredito 1 to 4 a day count is built and
    ''' priced by type: 1 or 4 as a percentage of SueldoIntegrado per day, 2 as a fixed amount
    ''' prorated over the days of the period's starting month, and 3 as a multiple of UMA or minimum
    ''' wage over Dias_Bim. Any other credit type leaves 56 unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim conceptoInfonavit As CLS_CONCEPTO
        Dim periodo As CLS_PERIODO
        Dim decDiasInfonavit As Double
        Dim dblDiasBimestre As Double
        Dim trabajador As CLS_TRABAJADORc
        Dim dblValorCreditoPesos As Double = 0
        Try

            periodo = mPERIODO
            trabajador = mTRABAJADOR
            ' This holds the number of days in the month of FechaInicial, 31 for a period starting
            ' in a 31-day month.
            dblDiasBimestre = System.DateTime.DaysInMonth(periodo.FechaInicial.Year, periodo.FechaInicial.Month)

            With mCONCEPTOS

                conceptoInfonavit = .Item("56")

                If conceptoInfonavit.Capturado Then

                    If conceptoInfonavit.Cap1 <> 0 Then
                        conceptoInfonavit.Total = conceptoInfonavit.Cap1
                    ElseIf conceptoInfonavit.Cap2 <> 0 Then
                        conceptoInfonavit.Total = conceptoInfonavit.Cap2
                    ElseIf conceptoInfonavit.Cap3 <> 0 Then
                        conceptoInfonavit.Total = conceptoInfonavit.Cap3
                    Else
                        conceptoInfonavit.Total = 0
                    End If

                Else
                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then          'CUANDO NO SEA INCAPACIDAD POR INFONAVIT

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                            Dim dblDiasQuincena As Double

                            If mTRABAJADOR.InfonavitProporcional = True Then
                                ' In proportional mode, days run from DiasCalculoInfonavit plus
                                ' DFXV, less every falta and incapacity recorded since the credit
                                ' started. They are floored at 0.
                                dblDiasQuincena = mTRABAJADOR.DiasCalculoInfonavit + mCONCEPTOS.Item("DFXV").Total

                                Dim strFiltro As String
                                Dim datarows As DataRow()
                                Dim IntFaltas As Integer

                                ' Faltas of types F, O, P, R and S are read from gdtFALTAS, and
                                ' incapacities of types I, M and T from gdtINCAPACIDADES. Both
                                ' counts reduce the days together.
                                strFiltro = "(cve146='" & _
                                trabajador.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(periodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                datarows = gdtFALTAS.Select(strFiltro)
                                IntFaltas = datarows.Length

                                strFiltro = "(CLAVE_TRABAJADOR='" & _
                                trabajador.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(periodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"

                                datarows = gdtINCAPACIDADES.Select(strFiltro)
                                IntFaltas += datarows.Length

                                dblDiasQuincena = dblDiasQuincena - IntFaltas
                                If dblDiasQuincena <= 0 Then dblDiasQuincena = 0
                            Else
                                ' Otherwise paid day concepts are summed and DAUS absences
                                ' subtracted. 15 + 1 − 2 gives 14.
                                dblDiasQuincena = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DFXV").Total)
                                dblDiasQuincena = dblDiasQuincena - mCONCEPTOS.Item("DAUS").Total


                            End If

                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then    'Descuento por el Sueldo Integrado 

                                If trabajador.FechaOtorgamiento <= CDate("30/1/1998") Then
                                    Dim intExLegal As Double
                                    Dim dblXSMvElegal As Double

                                    intExLegal = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                    dblXSMvElegal = trabajador.SueldoIntegrado / intExLegal
                                    ' The row whose range holds SDI / base is chosen, with a lower
                                    ' bound strictly below and an upper bound at or above. SDI 500
                                    ' over base 100 gives 5, which matches a 4 to 6 row. With no
                                    ' row, the rate stays 0 and the deduction is 0.
                                    Dim datarows As DataRow() = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & dblXSMvElegal & " AND Rango_superior >= " & dblXSMvElegal)
                                    If datarows.Length > 0 Then
                                        ' Credit values 20, 25 and 30 are read from the matching
                                        ' column, and any other value is used directly as the
                                        ' rate.
                                        If trabajador.ValorCredito = 20 Then
                                            dblValorCreditoPesos = datarows(0).Item("20%")
                                        ElseIf trabajador.ValorCredito = 25 Then
                                            dblValorCreditoPesos = datarows(0).Item("25%")
                                        ElseIf trabajador.ValorCredito = 30 Then
                                            dblValorCreditoPesos = datarows(0).Item("30%")
                                        Else
                                            dblValorCreditoPesos = mTRABAJADOR.ValorCredito
                                        End If
                                    End If


                                Else
                                    dblValorCreditoPesos = mTRABAJADOR.ValorCredito


                                End If
                                ' A rate of 20 × SDI 500 × 15 days / 100 gives 1500.
                                conceptoInfonavit.Total = (dblValorCreditoPesos * (mTRABAJADOR.SueldoIntegrado * dblDiasQuincena)) / 100

                                decDiasInfonavit = mTRABAJADOR.SueldoIntegrado
                                decDiasInfonavit = (dblValorCreditoPesos / 100)

                            ElseIf mTRABAJADOR.TipoCredito = 2 Then      'Monto Quincenal
                                If dblDiasBimestre > 0 Then
                                    ' A fixed 3000 over a 31-day month for 15 days gives 96.77 ×
                                    ' 15 ≈ 1451.61.
                                    conceptoInfonavit.Total = (mTRABAJADOR.ValorCredito / dblDiasBimestre) * dblDiasQuincena

                                    Dim decValorDiarioCredito As Double
                                    decValorDiarioCredito = (mTRABAJADOR.ValorCredito / 30)
                                Else
                                    conceptoInfonavit.Total = 0
                                End If

                            ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                Dim dblUmaDifl As Double

                                dblUmaDifl = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' Base 100 × 5 × 2 / Dias_Bim 61 × 15 days ≈ 245.90.
                                conceptoInfonavit.Total = dblUmaDifl * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * (dblDiasQuincena)
                                Dim decValorDiarioCredito As Double
                                decValorDiarioCredito = (dblUmaDifl * mTRABAJADOR.ValorCredito / 30)

                            End If
                        End If
                    Else
                        conceptoInfonavit.Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavit_fin : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the canteen deduction (59). Days from DVIG, 20.Cap1, DPEND, DIASC and DIASZ are capped
    ''' at 15 for Q categories or 6 otherwise. Incapacity, DFXV, DIASM and DIAST days are then
    ''' subtracted. The result is stored in Cap2 and charged at Alimentos per day when
    ''' DescuentoComedor is on and the worker's uso_comedor does not start with N. A captured 59
    ''' takes Cap1.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_Fin(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim intDiasTotal As Integer
                    Dim intUma As Double

                    intUma = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    intDiasTotal = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)

                    .Item("59").Total = 0

                    If (.Item("59").Capturado = True) Then 'DESCUENTO EGRESOS

                        If (.Item("59").Cap1 <> 0) Then
                            .Item("59").Total = .Item("59").Cap1
                        Else
                            .Item("59").Total = 0
                        End If

                    Else

                        Dim intDiasTrabajados As Integer

                        ' The sum goes into an Integer, so fractional day totals are rounded on
                        ' assignment.
                        intDiasTrabajados = (.Item("DVIG").Total + _
                                            mCONCEPTOS.Item("20").Cap1 + _
                                            .Item("DPEND").Total + _
                                            .Item("DIASC").Total + _
                                            .Item("DIASZ").Total)

                        ' 17 days in a Q period become 15. Subtracting 1 incapacity day then
                        ' leaves 14.
                        intDiasTrabajados = IIf(intDiasTrabajados > intDiasTotal, intDiasTotal, intDiasTrabajados)

                        intDiasTrabajados = intDiasTrabajados - (.Item("DINCAP").Total + _
                                                                .Item("DFXV").Total + _
                                                                .Item("DIASM").Total + _
                                                                .Item("DIAST").Total)

                        .Item("59").Cap2 = intDiasTrabajados

                        Dim strUsaComedor As String
                        strUsaComedor = ""

                        Dim rows() As DataRow
                        rows = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")

                        If rows.Length > 0 Then
                            ' A null or missing uso_comedor becomes an empty string, which does
                            ' not start with N. The deduction therefore applies.
                            strUsaComedor = IIf(Not IsDBNull(rows(0).Item("uso_comedor")), rows(0).Item("uso_comedor"), "")
                        End If

                        If gPARAMS02.DescuentoComedor = True And Mid(strUsaComedor.Trim.ToUpper, 1, 1) <> "N" Then
                            .Item("59").Total = gPARAMS02.Alimentos * intDiasTrabajados
                        End If
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_Fin : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts incapacity days (DINCAP) as type-I rows in gdtFALTAS for the worker. A captured
    ''' DINCAP takes Cap1. The count is only made when PagoVigencia is "NO". The window is the
    ''' cutoff dates when TipoCorteIncapacidades is "A", otherwise the period dates. In S
    ''' categories, 6 or more days are raised to 7.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim dbaTRABAJADOR As CLS_TRABAJADORc

            dbaTRABAJADOR = mTRABAJADOR

            With mCONCEPTOS
                Dim intDiasIncap As Integer
                Dim periodo As CLS_PERIODO
                intDiasIncap = 0
                periodo = mPERIODO

                If (.Item("DINCAP").Capturado = True) Then

                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else

                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim fCtoIni As Date
                        Dim fCtoFin As Date

                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            fCtoIni = periodo.FechaCorteInicial
                            fCtoFin = periodo.FechaCorteFinal
                        Else
                            fCtoIni = periodo.FechaInicial
                            fCtoFin = periodo.FechaFinal
                        End If

                        'Dado la vigencia si la fecha es mayor a la fecha ultimo movimiento y menor a la fecha de corte final 
                        'Nos quedamos con la fecha ultimo movimiento 
                        If mTRABAJADOR.FechaUltimoMov >= fCtoIni And mTRABAJADOR.FechaUltimoMov <= fCtoFin Then
                            ' A last movement inside the window moves the window's start to that
                            ' movement, so earlier days are not counted.
                            fCtoIni = mTRABAJADOR.FechaUltimoMov
                        End If

                        Dim strFiltro As String
                        Dim datarows As DataRow()
                        Dim intDiasFaltas As Integer


                        strFiltro = "(cve146='" & dbaTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fCtoIni, "dd/MM/yyyy") & "' and fha194<='" & Format(fCtoFin, "dd/MM/yyyy") & "') and (tipo ='I')"
                        datarows = gdtFALTAS.Select(strFiltro)
                        intDiasFaltas = datarows.Length

                        ' A weekly period with 6 incapacity rows is treated as the full 7 days. 5
                        ' rows stay 5.
                        If (Mid(periodo.Categoria.Trim, 1, 1) = "S") And intDiasFaltas >= 6 Then
                            intDiasFaltas = 7
                        End If
                        .Item("DINCAP").Cap1 = intDiasFaltas
                        .Item("DINCAP").Total = intDiasFaltas
                    End If

                End If


            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets worked days (DVIG) as DiasTrabajados less DVAC, floored at 0. A captured DVIG or a
    ''' nonzero Cap1 is used directly. Under PagoConfianza, for a TipoTrabajador other than SA at
    ''' month end, a period of 15 or more days with more than 15 worked days is limited to 15 −
    ''' DVAC. 16 worked days with 3 vacation days give 12.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim dbaTRABAJADOR As CLS_TRABAJADORc

        Try

            dbaTRABAJADOR = mTRABAJADOR

            With mCONCEPTOS

                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado = True Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    If gPARAMS02.PagoConfianza = True Then
                        If dbaTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then

                            If (mPERIODO.Dias >= 15 And dbaTRABAJADOR.DiasTrabajados > 15) Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = dbaTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            'Quincena 
                            .Item("DVIG").Total = dbaTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                        End If

                    Else
                        .Item("DVIG").Total = dbaTRABAJADOR.DiasTrabajados - .Item("DVAC").Total

                    End If

                End If

                ' Vacation days larger than worked days would go negative, so DVIG is floored at
                ' 0.
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0


            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & dbaTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts absence days (DAUS) of types F, I, O, P, R, S and PE between the period's cutoff
    ''' dates and subtracts them from DVIG, floored at 0. It therefore has to run after DVIG is set.
    ''' Without an absence table the count stays 0.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim dtAusentimos As DataTable
        Dim strFiltro As String
        Dim dtFechaIni As Date
        Dim dtFechaFin As Date
        Dim IntDiasFaltas As Integer


        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO


                        Dim intMes As Integer
                        Dim intYear As Integer

                        intMes = CInt(.FechaCorteFinal.Month.ToString) - 1
                        intYear = CInt(.FechaCorteFinal.Year.ToString)
                        If intMes <= 0 Then
                            intMes = 12
                            intYear = intYear - 1
                        End If
                        'Faltas de un día anterior al de los festivos :
                        dtFechaIni = "23" & "/" & intMes & "/" & intYear

                        dtFechaFin = "22" & "/" & .FechaCorteFinal.Month.ToString & "/" & .FechaCorteFinal.Year.ToString

                        dtAusentimos = mTRABAJADOR.GetAusentismos()

                        If dtAusentimos IsNot Nothing Then

                            ' # delimiters with MM/dd/yyyy are what DataTable.Select expects for
                            ' date literals.
                            strFiltro = "(fecha_ausentismo>=#" & Format(.FechaCorteInicial, "MM/dd/yyyy") & _
                                        "#) AND (fecha_ausentismo<=#" & Format(.FechaCorteFinal, "MM/dd/yyyy") & _
                                        "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                            IntDiasFaltas = dtAusentimos.Select(strFiltro).Length
                        End If

                        mCONCEPTOS.Item("DAUS").Total = 0
                        mCONCEPTOS.Item("DAUS").Total = IntDiasFaltas
                        ' DVIG 15 with 3 absences becomes 12. 20 absences floor DVIG at 0.
                        mCONCEPTOS.Item("DVIG").Total -= mCONCEPTOS.Item("DAUS").Total

                        If mCONCEPTOS.Item("DVIG").Total < 0 Then mCONCEPTOS.Item("DVIG").Total = 0
                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Rounds net pay (PERC − DEDU) to a whole amount and books the difference as REDO inside DEDU,
    ''' so PERC − DEDU equals the rounded TOTA afterwards. 1234.56 gives TOTA 1235 and REDO −0.44,
    ''' lowering DEDU by 0.44.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                      ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim dblTotTotal As Double
        Dim dblTotRedondeo As Double

        Try

            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                'Calcula Redondeo 
                dblTotTotal = System.Math.Round(.Item("TOTA").Total, 0)  'Redondea a la parte entera y almacena en dblTotTotal 
                dblTotRedondeo = .Item("TOTA").Total - dblTotTotal 'Calcula el redondeo
                dblTotRedondeo = System.Math.Round(dblTotRedondeo, 2)

                .Item("REDO").Total = dblTotRedondeo
                .Item("TOTA").Total = dblTotTotal

                ' Adding a negative REDO lowers DEDU, and a positive one raises it, which keeps
                ' PERC − DEDU equal to TOTA.
                .Item("DEDU").Total += .Item("REDO").Total

            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Hands the exempt split of the indemnity concepts to MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_.
    ''' In ProcesarCalculoFiniquito this runs after 32 to 33 are priced.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs a full settlement in a fixed order: day counters, ordinary and settlement perceptions,
    ''' special-formula perceptions, the PERC, EXEN and PGR1 totals, tax, social security and other
    ''' deductions, provisions, and final totals. Later steps read totals from earlier ones.
    ''' Examples are DPEND before p_40, p_41 and p_45, 20A before 21, 44 before 44A, and PGR1 before
    ''' tax. The methods in this class catch their own errors, so this Catch only sees failures
    ''' outside them, then shows and rethrows them.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO,
                                   ByVal LiqPrestamos As Boolean)

        Try


            c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASJ_DiasFaltaJustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' DINCAP is computed again by c_DINCAP_DiasIncapacidad below, after DVIG and DNOM are
            ' set.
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
            c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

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
            p_02J_DESCANSO_X_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_02K_PERMISOS_AL_50(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02L_FaltaJust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02M_DiasPagadosMas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04A_DESPENSA_CONTRATO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Pending days are priced here so DPEND is ready for the bonus, voucher, tax and
            ' deduction steps further down.
            p_05_DiasPendientesFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_05A_DESC_FESTIVO_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_09_HorasNoTrabajadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Captured overtime is priced before the other hour-based concepts 10A and 10C.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            P_12A_BONOS_EJECT_2006(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            P_15A_TRANSPORTE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            P_16C_CAMAS_EXTRAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_16D_TURNO_SENCILLO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            P_17A_DESC_FECT_X_VAC_SDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' 20A must come before 21: p_21_PRIMA_VACACIONAL_FIN_ reads 20A.Cap1 and 20A.Total.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO, mANUALES)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23A_SEGURO_DE_VIDA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_VACACIONES_NO_DISPONIBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29A_DIF_DE_SALARIO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_31A_GRATIFICACION_ESPECIAL(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' The indemnity concepts are priced first, and c_EXENTOS_INDEMNIZACION_ splits their
            ' exempt parts afterwards.
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)


            p_35_PROPINAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40A_DESPENSA_C_MONTO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41_PremioAsistencia_Fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 44 assigns EX44 and 44A adds to it, so this pair must stay in this order.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_47_REMBOLSO_GAS_MEDI(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_48_INDEM_X_RIESGO_ENFE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_818_UNIFORME_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '---------------------------------------------------------
            'Aplica Percepciones de la FORMULA ESPECIAL
            '---------------------------------------------------------

            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ' The adjustment runs again after the special-formula perceptions, so they are covered
            ' too.
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Perception, exempt and taxable totals are gathered before any deduction reads them.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' Tax is computed first among the deductions, with the settlement deciding whether the
            ' subsidy is paid.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO,
                                          mCONCEPTOS, mANUALES,
                                          mFINIQUITO.AplicaPagoSubs)

            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' The social-security deduction uses the day counters and SueldoIntegrado, not PGR1.
            d_52_Imss_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53A_CUOTA_SIND_EXTRAORD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53B_C_SINDICAL_ORDINARIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53C_CUOTASINDPRODEFUNCION(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56_CreditoInfonavit_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_59_COMEDOREMPLEADOS_Fin(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_67B_DEUDORES_DIVERSOS2(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_73_CuotaEMME_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' PERC and DEDU are recomputed after all deductions and provisions so the final
            ' payment step sees complete totals.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    'Sin Nomina Fonacot Dos por Ciento Quincenal 
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            ' Throw with no argument rethrows the same exception with its original stack trace
            ' after the message is shown.
            Throw
        End Try
    End Sub

End Class
