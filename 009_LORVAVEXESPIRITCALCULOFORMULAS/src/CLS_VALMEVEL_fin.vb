' Computes the settlement amounts for one worker with an exit date: overtime, vacation pay,
' year-end bonus, indemnities, seniority premium, savings-fund and savings-box payouts, grocery
' vouchers, a projected income-tax withholding, day counts and a rounded cash total.
' ProcesarCalculoFiniquito runs the inherited day-count, perception, tax, deduction and provision
' steps in a fixed order and calls the settlement variants defined here at their places in that
' order. The steps shown pass results to one another through the concept collection. Taxable
' excesses pile up in PGR1, PGR2 and PGR3, exemptions go into EX codes, and later steps read
' totals that earlier ones wrote, so moving a call can change the outcome. A concept flagged as
' captured takes the user-entered Cap1, Cap2 or Cap3 in place of the computed value.
Imports LORVAVEX.ESPIRIT
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
''' <summary>
''' Settlement versions of the concept calculations in CLS_VALMEVEL. Every method writes its
''' results into the concept collection passed in, keyed by concept code, and returns nothing.
''' Each method catches its own errors and shows them in a message box. A failing concept keeps
''' its totals as far as they got, and the sequence in ProcesarCalculoFiniquito keeps running.
''' </summary>
Public Class CLS_VALMEVEL_fin
    Inherits CLS_VALMEVEL
    Dim OPERACION As String

#Region " Calculo de Percepciones p_ "
    ''' <summary>
    ''' Computes overtime for concepts 10, 11, 17 and 18 and splits each into exempt and taxable
    ''' parts. Concepts 10, 17 and 18 share one exemption cap (TOPE), used up in that order: 17 sees
    ''' what 10 already exempted (EX10), and 18 sees EX10 plus EX17. Taxable parts are added to
    ''' PGR1, which this method never resets, so it builds on whatever earlier steps put there.
    ''' Example: SueldoDiario 400 and 4 hours of concept 10 give 400 / 8 * 2 * 4 = 400.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    'Asignacion de cero margen de error
                    .Item("10").Total = 0
                    .Item("11").Total = 0
                    ' EX10 is cleared even when concept 10 is not captured, because the cap checks
                    ' for 17 and 18 read it. Without the reset, an EX10 value left from an earlier
                    ' run would shrink their exemption room.
                    .Item("EX10").Total = 0
                    ' The cap multiplier depends only on concept 10's Cap1 and is reused for 17
                    ' and 18. Fewer than 9 hours gives 1, and 9 or more gives 2. When concept 10
                    ' is entered as an amount (Cap1 = 0), the multiplier is 1.
                    Dim HORAS As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                    '---------------------------------------
                    'Calculo de  Horas extras dobles
                    '---------------------------------------
                    Dim UMHE, UMTH, TOPE, TOTAL_EXENTO As Double
                    ' If both Cap1 and Cap2 are nonzero, or both are zero, neither assignment
                    ' below runs and the total stays at the 0 set above. The exemption split still
                    ' runs on that zero.
                    If .Item("10").Capturado Then
                        If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                            ' Hourly rate is the daily wage over 8, paid double, times Cap1 hours.
                            ' A nonzero Cap2 with Cap1 = 0 is taken as a ready-made amount
                            ' instead.
                            .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1
                        End If
                        If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                            .Item("10").Total = .Item("10").Cap2
                        End If

                        ' The exemption base is the UMA daily value or the minimum daily wage,
                        ' depending on the concept's Exento_UMA flag. The cap is five times that
                        ' base times the multiplier, e.g. base 100 and multiplier 1 give TOPE 500.
                        UMHE = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        TOPE = UMHE * 5 * HORAS
                        '-------------------------------------------------------------------------------------
                        'Calculo de salarios entre tabla  de tipo operacion (SUELDO POR DIA GRAVABLE es MAYOR A UMA - TOPE HORAS- ULTIMOS 5 DIAS
                        '-------------------------------------------------------------------------------------
                        If mTRABAJADOR.SueldoDiario <= UMHE Then
                            ' A worker whose daily wage is at or below the exemption base gets the
                            ' whole amount exempt, and nothing is added to PGR1.
                            .Item("EX10").Total = .Item("10").Total
                            .Item("10").Exento = .Item("10").Total
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        ElseIf (.Item("10").Total / 2) <= TOPE Then
                            ' Above the base, half of the overtime is exempt when that half fits
                            ' under the cap, and the other half goes to PGR1. Example: total 400
                            ' and TOPE 500 give 200 exempt and 200 added to PGR1.
                            .Item("EX10").Total = (.Item("10").Total / 2)
                            .Item("PGR1").Total += (.Item("10").Total / 2)
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' When half the amount exceeds the cap, only TOPE is exempt. Example:
                            ' total 1200 and TOPE 500 give 500 exempt and 700 added to PGR1.
                            .Item("EX10").Total = TOPE
                            .Item("PGR1").Total += (.Item("10").Total - TOPE)
                            .Item("10").Exento = TOPE
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                    '-----------------------------------------------------
                    'Calculo de Horas extras triples
                    '-----------------------------------------------------
                    If .Item("11").Capturado Then
                        ' Triple-time hours use Cap1 only, at three times the hourly rate, and are
                        ' fully taxable with no exemption.
                        .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1
                        .Item("PGR1").Total += .Item("11").Total

                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                    End If

                    '---------------------------------------
                    'Calculo de  Horas extras dobles
                    '---------------------------------------
                    If .Item("17").Capturado Then
                        If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                            ' Unlike concept 10, the full daily wage (not divided by 8) is doubled
                            ' and multiplied by Cap1.
                            .Item("17").Total = (mTRABAJADOR.SueldoDiario) * 2 * .Item("17").Cap1
                        End If
                        If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                            .Item("17").Total = .Item("17").Cap2
                        End If

                        UMHE = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        TOPE = UMHE * 5 * HORAS
                        '-------------------------------------------------------------------------------------
                        'Calculo de salarios entre tabla  de tipo operacion (SUELDO POR DIA GRAVABLE es MAYOR A UMA - TOPE HORAS- ULTIMOS 5 DIAS
                        '-------------------------------------------------------------------------------------
                        If mTRABAJADOR.SueldoDiario <= UMHE Then
                            .Item("EX17").Total = .Item("17").Total
                            .Item("17").Exento = .Item("17").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                        ElseIf ((.Item("17").Total / 2) + .Item("EX10").Total) <= TOPE Then
                            ' The half-exempt rule applies only while this half plus EX10 still
                            ' fits under TOPE, because 10 and 17 draw on the same cap.
                            .Item("EX17").Total = (.Item("17").Total / 2)
                            .Item("PGR1").Total += (.Item("17").Total / 2)
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' Only the room left after EX10 is exempt. Example: TOPE 500, EX10 300
                            ' and total 600 give 200 exempt and 400 added to PGR1.
                            .Item("EX17").Total = (TOPE - .Item("EX10").Total)
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = TOPE - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                        End If
                    End If
                    '---------------------------------------
                    'Calculo de  Horas extras dobles
                    '---------------------------------------
                    If .Item("18").Capturado Then
                        If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                            ' Same formula as concept 17: full daily wage times 2 times Cap1, or
                            ' Cap2 as an amount when Cap1 is zero.
                            .Item("18").Total = (mTRABAJADOR.SueldoDiario) * 2 * .Item("18").Cap1
                        End If
                        If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                            .Item("18").Total = .Item("18").Cap2
                        End If

                        UMHE = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        TOPE = UMHE * 5 * HORAS
                        '-------------------------------------------------------------------------------------
                        'Calculo de salarios entre tabla  de tipo operacion (SUELDO POR DIA GRAVABLE es MAYOR A UMA - TOPE HORAS- ULTIMOS 5 DIAS
                        '-------------------------------------------------------------------------------------
                        If mTRABAJADOR.SueldoDiario <= UMHE Then
                            .Item("EX18").Total = .Item("18").Total
                            .Item("18").Exento = .Item("18").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                        Else
                            ' The cap room for 18 subtracts both EX10 and EX17, so the three
                            ' concepts must be computed in this order within the method.
                            If ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total) <= TOPE Then
                                .Item("EX18").Total = (.Item("18").Total / 2)
                                .Item("PGR1").Total += (.Item("18").Total / 2)
                                .Item("18").Exento = .Item("18").Total / 2
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            Else
                                ' Exempt here is whatever TOPE leaves after 10 and 17. Example:
                                ' TOPE 500, EX10 200, EX17 250 and total 18 of 400 give 50 exempt
                                ' and 350 added to PGR1.
                                .Item("EX18").Total = (TOPE - .Item("EX10").Total - .Item("EX17").Total)
                                .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                                .Item("18").Exento = TOPE - .Item("EX10").Total - .Item("EX17").Total
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            End If
                            ' When the cap is already used up, EX18 is set to 0.01 instead of zero
                            ' or a negative amount. Concept 18's own Exento keeps the value
                            ' computed above.
                            If .Item("EX18").Total <= 0 Then .Item("EX18").Total = 0.01
                        End If
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the proportional vacation payout. A captured entry uses Cap1 days times the daily
    ''' wage, otherwise Cap2 as an amount, otherwise 0. Without a capture, the accrued days are the
    ''' stored vacation balance plus the days earned since the last anniversary. Either way the
    ''' whole amount is taxable and added to PGR1. The resulting day count is then offered to
    ''' concept 21.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    If .Item("20A").Capturado Then
                        If .Item("20A").Cap1 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            If .Item("20A").Cap2 <> 0 Then
                                .Item("20A").Total = .Item("20A").Cap2
                            Else
                                .Item("20A").Total = 0
                            End If
                        End If
                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    Else
                        ' The stored balance is looked up by the worker's trimmed key and counts
                        ' toward the payout together with the days accrued this service year.
                        Dim SaldoDiasVacaciones As Double = CLS_TRABAJADORc.GetSaldoDiasVacaciones(mTRABAJADOR.Clave.Trim())
                        Dim baseAntiguedad As Date
                        Dim Antiguedad As Integer
                        Dim diaAntiguedad As Double, DiasVacaciones As Double, DiasVacacionesAcumuladas As Double
                        Dim monto As Double
                        Dim prima As Double
                        Dim Limite As Double

                        ' The span starts at the anniversary date fnUltimoAniversario returns for
                        ' the hire date. If the exit date falls before it, the start moves back
                        ' one year so the span always ends on the exit date.
                        baseAntiguedad = fnUltimoAniversario(mTRABAJADOR.FechaIngreso)

                        If mTRABAJADOR.FechaBaja < baseAntiguedad Then
                            baseAntiguedad = DateAdd(DateInterval.Year, -1, baseAntiguedad)
                        End If

                        ' The + 1 counts both the start and the exit day. Example: anniversary 1
                        ' March and exit 31 March give 30 + 1 = 31 days.
                        Antiguedad = DateDiff(DateInterval.Day, baseAntiguedad, mTRABAJADOR.FechaBaja, FirstDayOfWeek.Sunday) + 1
                        ' Yearly vacation entitlement is spread evenly over 365 days. Example: 12
                        ' days a year over 73 elapsed days give 12 / 365 * 73 = 2.4 days.
                        diaAntiguedad = (mTRABAJADOR.PrestacionVacaciones / 365)
                        DiasVacaciones = diaAntiguedad * Antiguedad
                        ' DiasVacacionesAcumuladas starts at 0 as a local Double, so after the two
                        ' additions it holds the balance plus the accrued days. Example: balance 3
                        ' and accrual 2.4 give 5.4 days, and at SueldoDiario 500 a payout of 2700.
                        DiasVacacionesAcumuladas += SaldoDiasVacaciones

                        DiasVacacionesAcumuladas += DiasVacaciones

                        monto = (DiasVacacionesAcumuladas * mTRABAJADOR.SueldoDiario)
                        Limite = .Item("20A").Total
                        prima = (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                        ' Cap1 keeps the accrued day count so the block below can hand it to
                        ' concept 21.
                        .Item("20A").Cap1 = DiasVacacionesAcumuladas
                        .Item("20A").Total = monto

                        .Item("PGR1").Total += monto
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento


                    End If
                    ' Concept 21 receives 20A's day count only when it has no day count and no
                    ' capture of its own. Marking it captured sends p_21_PRIMA_VACACIONAL_FIN_
                    ' down its captured path with these days, which is why this method runs just
                    ' before it in ProcesarCalculoFiniquito.
                    If mCONCEPTOS.Item("21").Cap1 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                Catch ex As Exception
                    MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Chooses how the vacation premium is computed. A captured concept 21, including one seeded by
    ''' p_20A_VacacionesProporcion, goes to the captured routine. Otherwise the proportional routine
    ''' runs. Before the captured routine, Cap2 is replaced with the worker's f_pvaca value, so any
    ''' Cap2 typed by the user is lost.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            If mCONCEPTOS.Item("21").Capturado Then
                                mCONCEPTOS.Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            Else
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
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
    ''' Proportional year-end bonus. Days run from the later of 1 January of the exit year
    ''' and the hire date up to the exit date, less absences. The exempt part is capped at 30
    ''' minimum daily wages minus what was already exempted this year.
    ''' </summary>
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    '--------------------------------------------------------------------------
                    'Cálculo de días para la proporción del aguinaldo
                    '--------------------------------------------------------------------------
                    Dim FechaAguinaldo As Date
                    ' For a captured bonus, Cap1 is taken as an amount and not as days, unlike
                    ' Cap1 in p_20A_VacacionesProporcion.
                    If .Item("30").Capturado Then
                        If .Item("30").Cap1 <> 0 Then
                            .Item("30").Total = .Item("30").Cap1
                        Else
                            If .Item("30").Cap2 <> 0 Then
                                .Item("30").Total = .Item("30").Cap2
                            Else
                                .Item("30").Total = 0
                            End If
                        End If
                    Else
                        '============================================================================================================================
                        FechaAguinaldo = CDate("01/01/" & mTRABAJADOR.FechaBaja.Year.ToString)
                        ' A hire date later in the exit year moves the start of the count to the
                        ' hire date.
                        If mTRABAJADOR.FechaIngreso >= FechaAguinaldo Then FechaAguinaldo = mTRABAJADOR.FechaIngreso

                        '============================================================================================================================
                        'Quitar los días de ausentismos para aguinaldo SI el trabajador se 
                        '============================================================================================================================
                        Dim cndAus As Integer
                        Dim dtsAus As DataTable
                        dtsAus = mTRABAJADOR.GetAusentismos
                        ' With no absence table, cndAus stays 0 and no days are removed.
                        If dtsAus IsNot Nothing Then
                            ' The DataTable.Select expression needs date literals between # signs
                            ' in month/day/year order. Only absence types F, P, X and S between
                            ' the start date and the exit date count, one day per matching row.
                            Dim strFilter As String = "(fecha_ausentismo>=#" & Format(FechaAguinaldo, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            Dim Coincidencias As DataRow()
                            Coincidencias = dtsAus.[Select](strFilter)
                            cndAus = Coincidencias.Length
                        End If

                        '=============================================================================================================================
                        Dim dias As Integer = DateDiff(DateInterval.Day, FechaAguinaldo, mTRABAJADOR.FechaBaja, FirstDayOfWeek.Sunday)
                        ' Absences are subtracted before the inclusive + 1 below. Example: 1
                        ' January to 31 March of a non-leap year is 89 days, less 2 absences gives
                        ' 87, plus 1 gives 88.
                        dias -= cndAus

                        ' An exit date before the start date sets the days to 0 and discards any
                        ' absence subtraction.
                        If mTRABAJADOR.FechaBaja >= FechaAguinaldo Then
                            dias += 1
                        Else
                            dias = 0
                        End If

                        ' Annual bonus days are spread over 365. Example: 15 days a year and 88
                        ' days worked give 3.6164 bonus days, and at SueldoDiario 400 a bonus of
                        ' 1446.58.
                        Dim Aguinaldo As Double = (mTRABAJADOR.PrestacionAguinaldo / 365)
                        Dim DiasAProyectar As Integer = dias
                        Dim Monto As Double = (Aguinaldo * DiasAProyectar) * mTRABAJADOR.SueldoDiario

                        ' Cap1 stores the fractional bonus days. Total stores the amount.
                        .Item("30").Cap1 = (Aguinaldo * DiasAProyectar)
                        .Item("30").Total = Monto
                    End If
                    Dim LimiteEXENTO As Double
                    ' The exempt limit is 30 minimum daily wages for this worker and period, less
                    ' what EX30 already exempted this year, and never below 0. Example: minimum
                    ' wage 200 gives 6000; with 5000 already exempt, 1000 is left.
                    LimiteEXENTO = (MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30)
                    LimiteEXENTO -= mANUALES.Item("EX30").AcumuladoAnual 'Exentos del Aguinaldo
                    LimiteEXENTO = IIf(LimiteEXENTO < 0, 0, LimiteEXENTO)

                    ' Whatever the bonus exceeds the remaining limit by is taxable and goes to
                    ' PGR2, not PGR1. Example: bonus 1446.58 and limit 1000 give EX30 1000 and
                    ' 446.58 added to PGR2.
                    If .Item("30").Total > LimiteEXENTO Then
                        .Item("EX30").Total = LimiteEXENTO
                        .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                        .Item("30").Exento = LimiteEXENTO
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    Else
                        .Item("EX30").Total = .Item("30").Total
                        .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the indemnity amount for concept 32. This method writes no exempt, taxable or PGR
    ''' figures; c_EXENTOS_INDEMNIZACION_ runs later in the sequence on the totals set here. For a
    ''' captured, non-F05 entry the first nonzero of Cap1 (days at the daily wage), Cap2 or Cap3
    ''' (amounts) wins. Otherwise the settlement record supplies the figures in this priority:
    ''' AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias, AntiguedadDias.
    ''' </summary>
    Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")

                ' A settlement with key F05 always takes the computed branch, even when the
                ' concept is captured.
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        ' A fixed amount wins over every day-based source. Cap1 is derived back
                        ' into days, e.g. 30000 / SueldoDiario 500 = 60 days.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = (mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario)
                            .Total = mFINIQUITO.AntiguedadMonto
                        Else
                            If mFINIQUITO.IndemnizacionMeses <> 0 Then
                                ' Months are turned into 30-day months. Example: 3 months are 90
                                ' days, and at SueldoDiario 500 that gives 45000.
                                .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                                .Total = ((mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario)
                            Else
                                If mFINIQUITO.IndeminizacionDias <> 0 Then
                                    .Cap1 = mFINIQUITO.IndeminizacionDias
                                    .Total = (mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario)
                                Else
                                    ' When all four sources are zero, Cap1 and Total are left as
                                    ' they were, since this method does not reset them.
                                    If mFINIQUITO.AntiguedadDias <> 0 Then
                                        .Cap1 = mFINIQUITO.AntiguedadDias
                                        .Total = (mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario)
                                    End If
                                End If
                            End If
                        End If
                    Else
                        'F05 INDEMNIZACION (ANTIGUO GRATIF RETIRO) 
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = (mFINIQUITO.AntiguedadMonto / .Cap3)
                            .Total = mFINIQUITO.AntiguedadMonto
                        Else
                            If mFINIQUITO.IndemnizacionMeses <> 0 Then
                                .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                                .Total = ((mFINIQUITO.IndemnizacionMeses * 30) * .Cap3)
                            Else
                                If mFINIQUITO.IndeminizacionDias <> 0 Then
                                    .Cap1 = mFINIQUITO.IndeminizacionDias
                                    .Total = (mFINIQUITO.IndeminizacionDias * .Cap3)
                                Else
                                    If mFINIQUITO.AntiguedadDias <> 0 Then
                                        .Cap1 = mFINIQUITO.AntiguedadDias
                                        .Total = (mFINIQUITO.AntiguedadDias * .Cap3)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the 20-days-per-year indemnity (32A). The whole amount is taxable, added to PGR3
    ''' and given no exemption. A captured entry uses Cap1, then Cap2, as amounts, otherwise 0.
    ''' </summary>
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS

                Dim SalarioMinimo As Double
                SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)


                If mCONCEPTOS.Item("32A").Capturado Then
                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    Else
                        If mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                            mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                        Else
                            mCONCEPTOS.Item("32A").Total = 0
                        End If
                    End If
                Else
                    ' AntiguedadDias is divided by 365 while Antiguedad is multiplied by 365, so
                    ' the two cancel to AntiguedadDias * Antiguedad days. Example: 20 and 3.5 give
                    ' 70 days, and at SueldoDiario 500 that gives 35000.
                    mCONCEPTOS.Item("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = (mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365))
                End If
                ' PGR3 is added to and not reset, so it collects the 32A amount on top of anything
                ' earlier steps put there.
                .Item("PGR3").Total += .Item("32A").Total
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 32B gets a value: Cap1 as an amount. Otherwise Total is left unchanged, and
    ''' no exempt or taxable split is written.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the seniority premium (33), with the daily base capped at twice the minimum wage. A
    ''' captured Cap1 is days at the capped base, Cap2 an amount. Otherwise the settlement record's
    ''' PrimaAntiguedad days per unit of Antiguedad are paid at the capped base. No exempt, taxable
    ''' or PGR figure is written here.
    ''' </summary>
    Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim SalarioMinimo As Double
            SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' The comparison is strict, so a wage exactly equal to twice the minimum uses
                    ' the wage itself, which gives the same number.
                    If mTRABAJADOR.SueldoDiario > (SalarioMinimo * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (SalarioMinimo * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If mCONCEPTOS.Item("33").Cap2 <> 0 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                    Else
                        mCONCEPTOS.Item("33").Total = 0
                    End If
                End If
            Else
                ' Example: minimum wage 200 caps the base at 400. SueldoDiario 500 uses 400, and
                ' with PrimaAntiguedad 12 and Antiguedad 3.5 the total is 400 * 12 * 3.5 = 16800.
                ' Cap1 records the PrimaAntiguedad figure, not the total days.
                If mTRABAJADOR.SueldoDiario > (SalarioMinimo * 2) Then
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = ((SalarioMinimo * 2) * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = ((mTRABAJADOR.SueldoDiario) * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays out the worker's savings fund (44) as fully exempt. A captured entry uses the first
    ''' nonzero Cap. Otherwise it uses balance 54 plus this run's concept 42 total. EX44 is assigned
    ''' here rather than added to, and p_44A_LiquidacionFondoAhorroEmpresa then adds to it, so this
    ''' method must run first.
    ''' </summary>
    Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    If mSALDOS.Item("54") IsNot Nothing Then
                        ' Total and Exento are not reset, so without a 54 balance the concept 42
                        ' amount is added to whatever they already held.
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    ' Concept 42 must already be computed, which is why p_42_FondoAhorro runs just
                    ' before this in ProcesarCalculoFiniquito.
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
    ''' Pays out the company's savings-fund share (44A) in the same way as concept 44, from balance
    ''' 54A plus concept 42. Its exemption is added to the EX44 that concept 44 set, so EX44 ends up
    ''' holding both shares.
    ''' </summary>
    Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    ' Concept 42's total is counted again here after concept 44 counted it.
                    ' d_54B_DevFondoAhorroTrabajador matches this by doubling concept 42.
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
    ''' Computes the settlement grocery vouchers (45). The amount is the captured Cap1, or daily
    ''' wage times paid days (DVIG plus DVAC) times a percentage chosen by worker type. It is capped
    ''' at 30 minimum wages and rounded to a whole amount. Example: SueldoDiario 400, 15 days and
    ''' 0.10 give 600.
    ''' </summary>
    Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' DVIG and DVAC totals come from the day-count steps that
                        ' ProcesarCalculoFiniquito runs first, and their sum is stored as an
                        ' Integer.
                        Dim Trabajados As Integer = .Item("DVIG").Total + .Item("DVAC").Total
                        Dim LimiteExento As Double = (CDbl(MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30)
                        ' Math.Round with no mode rounds a midpoint to the even whole number, so
                        ' the cap is always a whole amount.
                        LimiteExento = Math.Round(LimiteExento, 0)
                        Dim Importe As Double = 0
                        .Item("45").Total = 0

                        If .Item("45").Capturado Then
                            Importe = .Item("45").Cap1
                        Else
                            Dim Porcentaje As Double
                            ' Only the first character of the trimmed worker type decides: "S"
                            ' uses the ValesDespensaSp rate, and anything else uses
                            ' ValesDespensaCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                Porcentaje = ESPIRIT.MOD_GLOBAL.gPARAMS02.ValesDespensaSp
                                Importe = mTRABAJADOR.SueldoDiario * Trabajados * Porcentaje
                            Else
                                Porcentaje = ESPIRIT.MOD_GLOBAL.gPARAMS02.ValesDespensaCp
                                Importe = mTRABAJADOR.SueldoDiario * Trabajados * Porcentaje
                            End If
                        End If

                        ' The cap is applied before rounding. The rounding below cannot then push
                        ' the amount above it, because the cap is whole.
                        If Importe > LimiteExento Then Importe = LimiteExento

                        ' A fraction above .5 rounds up and exactly .5 rounds down. Example: 600.5
                        ' gives 600 and 600.51 gives 601.
                        If (Importe - System.Convert.ToDouble(Decimal.Truncate(Importe))) > 0.5 Then
                            Importe = System.Convert.ToDouble(Decimal.Add(Decimal.Truncate(Importe), Decimal.One))
                        Else
                            Importe = System.Convert.ToDouble(Decimal.Truncate(Importe))
                        End If
                        .Item("45").Total = Importe


                        ' Importe never exceeds the whole-number limit, because rounding up a
                        ' value at or below a whole number stays at or below it. So _Exento
                        ' equals the full total and nothing is added to PGR1. The exemption is
                        ' recorded under EX49 and concept 45, and is also added to EXEN.
                        Dim _Exento As Double = IIf((.Item("45").Total <= LimiteExento), .Item("45").Total, LimiteExento)
                        .Item("EX49").Total = _Exento
                        .Item("EXEN").Total += .Item("EX49").Total
                        .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)

                        .Item("45").Exento = _Exento
                        .Item("45").Gravado = .Item("45").Total - .Item("45").Exento

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays out the savings box (49Y). A captured entry uses the first nonzero Cap. Otherwise it
    ''' uses balance 64 when one exists, and leaves Total unchanged when none does. No exempt or
    ''' taxable split is written.
    ''' </summary>
    Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Y")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    If mSALDOS.Item("64") IsNot Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only a captured 49Z gets a value, the first nonzero Cap. Otherwise Total is left as it was.
    ''' It runs before p_49Y_LiquidacionCajaAhorro, and neither reads the other.
    ''' </summary>
    Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Z")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

#End Region

#Region " Calculo de Deducciones d_ "

    ''' <summary>
    ''' Projects a monthly income tax and subsidy for the settlement and converts them into a
    ''' per-sequence withholding (51) or credit (51A). ProcesarCalculoFiniquito calls it only when
    ''' ISPTProyectaPeriodo is 3. The projected monthly income is the period's PGR1 times the
    ''' remaining sequences plus PGR1 already accumulated this month. Tax comes from table 113 and
    ''' subsidy from table 115, each less what was already withheld or credited this month.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS
                            ' Counts the remaining sequences of the month including the current
                            ' one, never less than 1. Example: 4 sequences and current sequence 2
                            ' give 3.
                            Dim DiasTrabajados As Integer = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                            If DiasTrabajados <= 0 Then DiasTrabajados = 1
                            Dim LimiteInferior As Double
                            Dim CuotaFija As Double
                            Dim Excedente As Double
                            Dim Impuesto As Double

                            Dim RangoSubsidio As Double
                            Dim MontoSubsidio As Double

                            Dim ExcedentePercepcion As Double
                            Dim Base As Double
                            Dim Days As Double
                            '---------------------------------------------------------------------------------------
                            'Obtenemos las percepciones a proyectar
                            '---------------------------------------------------------------------------------------
                            If .Item("PGR1").Capturado Then
                                ' A captured PGR1 replaces the period's PGR1 and is used directly
                                ' as the monthly base, with no projection or monthly accumulation
                                ' added.
                                .Item("PGR1").Total = .Item("PGR1").Cap1
                                ExcedentePercepcion = .Item("PGR1").Total
                            Else
                                ' Example: period PGR1 2000 over 3 sequences plus 4000 already
                                ' accumulated gives a projected income of 10000.
                                ExcedentePercepcion = ((.Item("PGR1").Total * DiasTrabajados) + mANUALES.Item("PGR1").AcumuladoMensual)
                            End If
                            Dim TablaIm = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ExcedentePercepcion)
                            Dim TablaSb = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ExcedentePercepcion)
                            Dim Tabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ExcedentePercepcion)
                            '---------------------------------------------------------------------------------------
                            'Obtener la proyección del ISPT
                            '---------------------------------------------------------------------------------------
                            If .Item("IMP1").Capturado Then
                                ' A captured IMP1 still gets divided by the sequence count below,
                                ' so Cap1 is read as a monthly figure.
                                .Item("IMP1").Total = .Item("IMP1").Cap1
                            Else
                                LimiteInferior = TablaIm.LimiteInferior
                                CuotaFija = TablaIm.CuotaFija
                                Excedente = TablaIm.Excedente / 100

                                Base = (ExcedentePercepcion - LimiteInferior)
                                ' Tax is the excess over the bracket's lower limit times the
                                ' bracket rate (stored as a percent), plus the fixed fee. Example:
                                ' limit 9000, rate 10 and fee 500 give (10000 - 9000) * 0.10 + 500
                                ' = 600. Less 200 already withheld, that leaves 400.
                                Impuesto = (Base * Excedente) + CuotaFija

                                .Item("IMP1").Total = Impuesto - mANUALES.Item("IMP1").AcumuladoMensual

                            End If
                            '---------------------------------------------------------------------------------------
                            'Obtener la proyección del subsidio
                            '---------------------------------------------------------------------------------------
                            If .Item("CRED").Capturado Then
                                .Item("CRED").Total = .Item("CRED").Cap1
                            Else
                                ' The subsidy is the fixed amount of the table 115 bracket, less
                                ' what was credited earlier this month.
                                MontoSubsidio = Tabla115.CuotaFija
                                .Item("CRED").Total = MontoSubsidio - mANUALES.Item("CRED").AcumuladoMensual
                            End If
                            ' The net of tax minus subsidy is spread over the remaining sequences.
                            ' Example: 400 - 0 over 3 gives 133.33. IMP1 and CRED are then stored
                            ' per sequence as well.
                            Days = (.Item("IMP1").Total - .Item("CRED").Total) / DiasTrabajados
                            .Item("IMP1").Total = (.Item("IMP1").Total / DiasTrabajados)
                            .Item("CRED").Total = (.Item("CRED").Total / DiasTrabajados)

                            ' A positive net becomes withholding 51. A zero or negative net goes
                            ' to 51A.
                            If Days > 0 Then
                                .Item("51").Total = Days
                                .Item("51A").Total = 0
                            Else
                                .Item("51").Total = 0
                                .Item("51A").Total = Days
                            End If

                            ' Any nonzero 51A clears both concepts, so together with the step
                            ' above only a positive net survives and a negative one ends as zero
                            ' in both.
                            If .Item("51A").Total <> 0 Then
                                .Item("51").Total = 0
                                .Item("51A").Total = 0
                            End If

                            ' Captured values override the projection. 51A is checked last, so
                            ' when both are captured 51A wins and 51 ends at zero.
                            If .Item("51").Capturado Then
                                .Item("51").Total = .Item("51").Cap1
                                .Item("51A").Total = 0
                            End If
                            If .Item("51A").Capturado Then
                                .Item("51A").Total = .Item("51A").Cap1
                                .Item("51").Total = 0
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The voucher deduction mirrors the voucher perception total unless captured, so
    ''' p_45_ValesDespensa_FIN must already have run, as it does earlier in
    ''' ProcesarCalculoFiniquito.
    ''' </summary>
    Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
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
    ''' Computes the savings-fund refund deduction (54B). A captured entry uses the first nonzero
    ''' Cap. Otherwise the refund is both fund balances plus twice this run's concept 42 (matching
    ''' the worker and company shares counted in 44 and 44A), less the 54B already refunded this
    ''' year. Example: 5000 + 5000 + 2 * 300 - 600 gives 10000.
    ''' </summary>
    Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim TopeDevolucionFA As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS
                With mCONCEPTOS.Item("54B")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            Else
                                If .Cap3 <> 0 Then
                                    .Total = .Cap3
                                Else
                                    .Total = 0
                                End If
                            End If
                        End If
                    Else
                        ' Without a 54 balance, Total is left unchanged even if a 54A balance
                        ' exists. A missing 54A balance counts as 0.
                        If mSALDOS.Item("54") IsNot Nothing Then
                            Dim Saldo54A As Double = 0
                            If mSALDOS.Item("54A") IsNot Nothing Then Saldo54A = mSALDOS.Item("54A").Saldo
                            .Total = (mSALDOS.Item("54").Saldo + Saldo54A) + (mCONCEPTOS.Item("42").Total * 2) - TopeDevolucionFA
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

#End Region

#Region " Campos del recibo de Nómina c_"


    ''' <summary>
    ''' Computes paid days (DVIG). A nonzero Cap1 or a capture flag uses Cap1 directly. Otherwise
    ''' paid days are the worker's days worked less vacation days (DVAC), so DVAC must already be
    ''' set. Under PagoConfianza, a worker whose type is not "SA" in a month-end period of at least
    ''' 15 days who worked more than 15 days is paid 15 less DVAC. Example: 16 days worked and 3
    ''' vacation days give 15 - 3 = 12.
    ''' </summary>
    Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        Else
                            If ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoConfianza Then
                                '---------------------------------------------------------------------------------------
                                'PAGO EN CONFIANZA TIENE OBLIGATORIAMENTE QUE IR IGUAL A 15 Dias SI EL TRABAJADOR ES PADRE DE FAMILIA 
                                'De lo contrario La maximo debe ser 15 dias-sueldomensual/2
                                '---------------------------------------------------------------------------------------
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
                        End If
                        ' Vacation days above the days worked would give a negative count, which
                        ' is raised to 0.
                        If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absences in the period's cut-off range and removes them from paid days. Each matching
    ''' absence row of types F, I, O, P, R, S or PE between FechaCorteInicial and FechaCorteFinal
    ''' counts as one day. DVIG is reduced in place and held at 0 or above, so it must already be
    ''' computed. Running this twice would subtract the absences twice.
    ''' </summary>
    Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim FECHAAUSINICIO, FECHAAUSFIN As Date
                        Dim MES As Integer
                        Dim YEAR As Integer
                        MES = CInt(.FechaCorteFinal.Month.ToString) - 1
                        YEAR = CInt(.FechaCorteFinal.Year.ToString)
                        If MES <= 0 Then
                            MES = 12
                            YEAR = YEAR - 1
                        End If
                        FECHAAUSINICIO = CDate("23/" & MES & "/" & YEAR)
                        FECHAAUSFIN = CDate("22/" & .FechaCorteFinal.Month.ToString & "/" & .FechaCorteFinal.Year.ToString)
                        '============================================================================================================================
                        'Quitar los días de ausentismos
                        '============================================================================================================================
                        Dim cndAus As Integer
                        Dim dtsAus As DataTable
                        dtsAus = mTRABAJADOR.GetAusentismos
                        ' With no absence table, cndAus stays 0, so DAUS becomes 0 and DVIG is
                        ' unchanged.
                        If dtsAus IsNot Nothing Then
                            Dim strFilter As String = "(fecha_ausentismo>=#" & Format(.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                            Dim Coincidencias As DataRow()
                            Coincidencias = dtsAus.[Select](strFilter)
                            cndAus = Coincidencias.Length
                        End If

                        '=============================================================================================================================
                        mCONCEPTOS.Item("DAUS").Total = 0
                        mCONCEPTOS.Item("DAUS").Total = cndAus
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
    ''' Computes the cash payment as perceptions minus deductions, rounded to a whole amount. The
    ''' rounding difference goes into REDO and is added to deductions, so PERC minus DEDU still
    ''' equals the rounded TOTA. Example: 8000.40 gives TOTA 8000, REDO 0.40 and DEDU up by 0.40.
    ''' With 8000.60, TOTA is 8001 and REDO is -0.60.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total 'Pago Efectivo al trabajador
                ' Math.Round uses midpoint-to-even, so 8000.50 becomes 8000 and 8001.50 becomes
                ' 8002.
                Dim VALOR As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim REDONDEO As Double = .Item("TOTA").Total - VALOR
                REDONDEO = Math.Round(REDONDEO, 2)
                .Item("REDO").Total = REDONDEO
                .Item("TOTA").Total = VALOR
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Wraps the inherited indemnity exemption routine so that an error there is reported under
    ''' this name and stays in this method, instead of reaching the catch in
    ''' ProcesarCalculoFiniquito and stopping the sequence.
    ''' </summary>
    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Runs the whole settlement calculation for one worker in a fixed order. Day counts come
    ''' first, then perceptions, their exemption and taxable totals, income tax by the configured
    ''' method, social security and other deductions, provisions, and the final perception and
    ''' deduction totals. Most settlement steps defined here catch their own errors, so one failure
    ''' leaves its concept partly computed while the run goes on.
    ''' </summary>
    Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            ' Day-count concepts are filled before any perception. p_45_ValesDespensa_FIN later
            ' reads DVIG and DVAC from them.
            c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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

            '------------------------------------------------------------
            'Percepciones Fijas 
            '------------------------------------------------------------
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '---------------------------------------------------------------
            'INCAPACIDAD POR ENFERMEDAD EN GENERAL
            '---------------------------------------------------------------
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '-------------------------------------------------------------
            'INCAPACIDAD POR MATERNIDAD
            '-------------------------------------------------------------
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            '---------------------------------------------------------------
            'INCAPACIDAD POR RIESGO DE TRABAJO
            '---------------------------------------------------------------
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '---------------------------------------------------------------
            'PERMISO SOLIDARIO
            ' --------------------------------------------------------------
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '---------------------------------------------------------------
            'PERMISO SIN SUELDO
            ' --------------------------------------------------------------
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '---------------------------------------------------------------
            'RETARDOS
            ' --------------------------------------------------------------
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            '-----------------------------------------------------------------
            'SUSPENDIDOS
            '-----------------------------------------------------------------
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            '---------------------------------------------------------------
            'PERMISO CON SUELDO 
            ' --------------------------------------------------------------
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            '---------------------------------------------------------------
            'COMISIONES
            ' --------------------------------------------------------------
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '---------------------------------------------------------------
            'CUARTOS EXTRAS
            '---------------------------------------------------------------
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            '---------------------------------------------------------------
            'DIAS PENDIENTES
            '---------------------------------------------------------------
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '---------------------------------------------------------------
            'DESTAJO
            '---------------------------------------------------------------
            p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            '---------------------------------------------------------------
            'NIVELACION PUESTO
            '---------------------------------------------------------------
            p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '---------------------------------------------------------------
            'DESCUENTO DESPENSA
            '---------------------------------------------------------------
            p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            '-----------------------------------------------------------------
            'Percepciones Fijas y Variables 
            '-----------------------------------------------------------------
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            ' These inherited perceptions run after overtime, so any PGR1 amounts they add build
            ' on the overtime's taxable part.
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            '------------------------------------------------------------------
            'PERCEPCIONES, AJUSTES Y ANUALES
            '------------------------------------------------------------------
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Must run right before p_21_PRIMA_VACACIONAL_FIN_, because it may seed concept 21's
            ' days and capture flag, which decides the premium path.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The bonus's taxable excess goes to PGR2 and its exemption is checked against this
            ' year's accumulated EX30 from mANUALES.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '--------------------------------------------------------------------------
            'Finiquito, Indemnización y Prima de Antiguedad
            '--------------------------------------------------------------------------
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Adds its full total to PGR3. The indemnity concepts 32 and 33 add nothing to PGR
            ' here.
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Runs after concepts 32 to 33 so the exemption routine sees their final totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            '------------------------------------------------------------------
            'PERCEPCIONES QUE AJUSTAN SU CALCULO
            '------------------------------------------------------------------
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Concept 42 is computed here with "F" before the fund payouts 44 and 44A, which each
            ' add its total.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' Runs after the day counts it reads and before d_53_VALES_DESPENSA_FIN, which copies
            ' its total.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '------------------------------------------------------------------
            'PRESTACIONES AL FINALIZAR BAJA
            '------------------------------------------------------------------
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            '------------------------------------------------------------------
            'AJUSTES Y OTROS CONCEPTOS
            '------------------------------------------------------------------
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Perception totals are summed here before taxes and again near the end, after
            ' deductions and provisions.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '------------------------------------------------------------------
            'EXENTOS GRAVADOS PARA LAS DIFERENTES PERCEPCIONES TOTALIZADOS
            '------------------------------------------------------------------
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '------------------------------------------------------------------
            'Deducciones de imss y ispt
            '------------------------------------------------------------------
            '---------------------------------------------------------------------------
            'Verificamos si hay saldo a favor ner Caso que exista no calculamos el ISR
            '---------------------------------------------------------------------------
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' Picks the income-tax method: 1 per period, 2 projected monthly, 3 the settlement
            ' projection above. Any other value computes no tax concept in this block.
            Select Case gPARAMS02.ISPTProyectaPeriodo
                Case 1 '---- PERIODOS -----
                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 2 '--- proyectado mensual --- 
                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 3 '--- proyectado mensual --- 
                    d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End Select
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' Social security runs after the income tax and its adjustments, before the other
            ' deductions.
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            '------------------------------------------------------------------
            'AJUSTES Y OTROS CONCEPTOS
            '------------------------------------------------------------------
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '---------------------------------------------------------------------------------
            'PRESTAMOS INTERNOS: INFONAVIT , FONACOT, GASTOS, FONAC_LORVAVEX:
            '---------------------------------------------------------------------------------
            d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Recomputes perceptions after every deduction and provision, then deductions, so the
            ' final totals include all concepts set above.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' A step that does not catch its own errors lands here, and every step after it is
            ' skipped. The error is shown and rethrown.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            ' A bare Throw rethrows the same exception with its stack trace intact, so the caller
            ' can stop the settlement after the message box closes.
            Throw
        End Try
    End Sub

End Class
