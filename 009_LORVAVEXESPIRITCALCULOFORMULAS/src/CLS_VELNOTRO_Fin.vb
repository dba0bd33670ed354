' Computes the amounts of a termination settlement on top of the inherited payroll formulas, with
' ProcesarCalculoFiniquito running the formulas in a fixed order. Each formula reads entries of
' the shared concept collection by key. A captured value (Capturado with Cap1, Cap2 or Cap3)
' overrides the derived one. Otherwise the amount is built from the worker, period and settlement
' objects, the gPARAMS02 parameters and global DataTables. Results land in each entry's Total,
' Exento and Gravado, and several formulas add into running sums such as PGR1, PGR3, EX44 and EXEN
' that later total steps read; each formula catches its own error, shows it in a message box and
' returns, leaving the entries it had not yet written unchanged.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports Procnasa.CORE.clasesAdo
Imports LORVAVEX.ESPIRIT

''' <summary>
''' Settlement formulas over CLS_VELNOTRO. Each method reads and writes concept entries by key in the
''' shared collections, so the call order in ProcesarCalculoFiniquito decides which values each one
''' sees.
''' </summary>
Public Class CLS_VELNOTRO_fin
    Inherits CLS_VELNOTRO
    Dim OPERACION As String
    ''' <summary>
    ''' Splits the amounts of keys 10, 11, 17 and 18 into exempt and taxable parts. Keys 10, 17 and
    ''' 18 share one exemption cap, used up in that order through EX10, EX17 and EX18, so the blocks
    ''' for 17 and 18 must stay after the block for 10. Every taxable remainder is added into PGR1
    ''' rather than assigned, so contributions from earlier formulas stay in that sum.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                ' Only 10, 11 and EX10 are cleared on entry. The captured branches below assign
                ' their totals again, and an uncaptured 10 or 11 ends with a zero total.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                Dim FactorHE10 As Integer
                Dim Total10 As Double

                ' The cap multiplier depends on the hours captured in key 10: fewer than 9 gives
                ' 1, and 9 or more gives 2. It is taken once here and reused for keys 17 and 18,
                ' whatever those keys hold.
                FactorHE10 = IIf(.Item("10").Cap1 < 9, 1, 2)
                If .Item("10").Capturado = True Then
                    ' Cap1 holds hours to price and Cap2 a ready amount, and exactly one of them
                    ' must be nonzero. When both or neither are nonzero, no branch matches and the
                    ' total stays at the zero set above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        ' Double rate: the daily wage over an 8-hour day, times 2 for each hour.
                        ' With SueldoDiario 400 and 3 hours, 400 / 8 * 2 * 3 = 300.
                        .Item("10").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' Exemption cap: five daily base amounts times the multiplier. The base is
                    ' gPARAMS02.UMA_Diario when the entry's Exento_UMA flag is set and
                    ' SalarioMinimoDf otherwise. With a base of 100 and multiplier 1 the cap is
                    ' 500.
                    Total10 = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * FactorHE10


                    ' A worker whose daily wage does not exceed SalarioMinimoDf gets the whole
                    ' amount exempt, and nothing is added to PGR1.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half the amount is exempt, up to the cap. With a total of 800
                        ' and a cap of 500, half is 400, so 400 is exempt and the other 400 goes
                        ' to PGR1. With a total of 1200, half is 600, which exceeds 500, so the
                        ' branch below exempts 500 and adds 700 to PGR1.
                        If (.Item("10").Total / 2) <= Total10 Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = Total10
                            .Item("PGR1").Total += .Item("10").Total - Total10
                            .Item("10").Exento = Total10
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If

                End If

                ' Key 11 uses a triple rate on Cap1 hours and has no exemption, so its whole total
                ' goes to PGR1. With SueldoDiario 400 and 2 hours, 400 / 8 * 3 * 2 = 300.
                If .Item("11").Capturado = True Then
                    .Item("11").Total = mTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ' Key 17 prices Cap1 in days, not hours: the daily wage times 2 for each day. Cap2
                ' is a ready amount, under the same one-of-two rule as key 10.
                If .Item("17").Capturado = True Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    ' The cap is recomputed with key 17's own Exento_UMA flag but with key 10's
                    ' multiplier. What EX10 already used is then taken out of it below.
                    Total10 = IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * FactorHE10

                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The exemption left for 17 is the cap minus EX10. With a cap of 500, EX10
                        ' at 300 and a 17 total of 600, 300 + 300 = 600 exceeds 500, so EX17
                        ' becomes 200 and the remaining 400 goes to PGR1.
                        If (.Item("17").Total / 2 + .Item("EX10").Total) <= Total10 Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = Total10 - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = Total10 - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                If .Item("18").Capturado = True Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    Total10 = IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * FactorHE10

                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else

                        ' Key 18 follows the same rule, with both EX10 and EX17 taken out of its
                        ' own recomputed cap, so its exempt part depends on the results of the two
                        ' blocks above.
                        If ((.Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total) <= Total10) = True Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = Total10 - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = Total10 - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If

                        ' When EX10 and EX17 together already reach the cap, the subtraction above
                        ' makes EX18 negative; this resets the EX18 entry to zero.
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
    ''' Prices the Sunday premium of key 19 as days × daily wage × gPARAMS02.PrimaDominical. One
    ''' daily base amount per day is exempt, and any excess is added to PGR1. Cap2 days take
    ''' precedence and skip the exclusion lists; only the Cap1 path checks them.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' The block runs when either count is nonzero or the entry is flagged as captured.
                ' With both counts zero, nothing is computed even when the entry is flagged.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then

                    Dim Total10 As Double
                    If .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                        Total10 = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' The exempt limit is one base amount per Sunday. With Cap2 2,
                        ' SueldoDiario 300 and PrimaDominical 0.25, the total is 150. With a base
                        ' of 100 the limit is 200, so all 150 is exempt and PGR1 is untouched.
                        If .Item("19").Total > (Total10 * .Item("19").Cap2) Then
                            .Item("EX19").Total = Total10 * .Item("19").Cap2
                            .Item("PGR1").Total += .Item("19").Total - (Total10 * .Item("19").Cap2)
                            .Item("19").Exento = Total10 * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ' Four exclusions apply, in order: worker type, department, position, and a
                    ' rest day set to DOMINGO. Each one clears Capturado and leaves the function,
                    ' so no total, exempt or taxable value is written for key 19 and PGR1 is not
                    ' touched.
                    ElseIf .Item("19").Cap1 <> 0 Then

                        ' As in the payroll, a key matches only as a whole comma-wrapped entry of
                        ' the list.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        ' Same formula and limit as the Cap2 path, with Cap1 as the day count.
                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                        Total10 = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If .Item("19").Total > (Total10 * .Item("19").Cap1) Then
                            .Item("EX19").Total = Total10 * .Item("19").Cap1
                            .Item("PGR1").Total += .Item("19").Total - (Total10 * .Item("19").Cap1)
                            .Item("19").Exento = Total10 * .Item("19").Cap1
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
    ''' Computes key 20A, the vacation amount of the settlement, and passes the resulting day count
    ''' on to DVAC and to key 21. A captured entry uses Cap1 days or a Cap2 amount. Otherwise
    ''' settlement key F09 reads the days from a table by whole years of service, and any other key
    ''' accrues days from the last anniversary to the termination date.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        'Este concepto procesa el Calculo de Vacaciones 
        'mediante un calculo proporcional

        With mCONCEPTOS
            Try
                If .Item("20A").Capturado Then
                    ' A nonzero Cap1 is a number of days to pay at the daily wage. Otherwise Cap2
                    ' is taken as the amount, even when it is zero.
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    ' The captured path and the accrual path add the whole amount to PGR1 as
                    ' taxable. The F09 path below sets the split but adds nothing to PGR1.
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    '-----------------------------------
                ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    Dim FechaInicio As Date
                    Dim AniversarioAnterior As Date
                    Dim DiasProporcion As Integer
                    Dim DiasVac As Double
                    Dim FactorVac As Double
                    Dim FactorVacDia As Double
                    Dim DiasProporcionVac As Double
                    Dim DiasMontoVac As Double
                    Dim SaldoAnterior As Double = 0

                    'Fecha de inicio para la proporción
                    AniversarioAnterior = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                    'Valida si aún no cumple año
                    If mFINIQUITO.FechaBaja < AniversarioAnterior Then
                        ' When the termination date falls before the anniversary found for the
                        ' hire date, the start moves back one year, to the anniversary already
                        ' reached.
                        AniversarioAnterior = DateAdd(DateInterval.Year, -1, AniversarioAnterior)
                    End If

                    ' The accrual span starts at that anniversary and, with the +1 below, counts
                    ' both ends, so a start and end 30 days apart give 31 days.
                    FechaInicio = AniversarioAnterior

                    'Dias de proporcion
                    DiasProporcion = DateDiff(DateInterval.Day, FechaInicio, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1

                    'Factor de vacaciones por día
                    FactorVacDia = mTRABAJADOR.PrestacionVacaciones / 365

                    'Días 
                    DiasVac = SaldoAnterior

                    ' Days accrue at PrestacionVacaciones / 365 for each day of the span, starting
                    ' from SaldoAnterior, which is zero here. With PrestacionVacaciones 12 and 31
                    ' days, 12 / 365 * 31 ≈ 1.019 days; at SueldoDiario 300 the amount is about
                    ' 305.75.
                    DiasVac += FactorVacDia * DiasProporcion

                    DiasProporcionVac = DiasVac * mTRABAJADOR.SueldoDiario
                    DiasMontoVac = .Item("20A").Total * (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                    ' Cap1 keeps the fractional day count. It becomes DVAC and the day count for
                    ' key 21 below.
                    .Item("20A").Cap1 = DiasVac
                    .Item("20A").Total = DiasProporcionVac
                    .Item("PGR1").Total += DiasProporcionVac
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    ' Key 21 is cleared here for the block at the end of the method. If key 21's
                    ' Cap3 is zero, that block sets its Cap1 to these days and flags it captured,
                    ' so p_21_PRIMA_VACACIONAL_FIN_ then takes its captured path.
                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False

                    '-------------------------------
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then


                    ' For settlement key F09 the days come from FactoresDiferentes. The lookup
                    ' uses the company, the fixed keys "SAE" and "SA", and the whole years of
                    ' service.
                    Dim AntigTotal As Integer
                    Dim DiasVac As Double = 0

                    AntigTotal = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                    ' Integer division drops the fraction of a year before the truncate runs.
                    ' For example, 548 days give 1 year. Results of zero or less become 1.
                    AntigTotal = AntigTotal \ 365
                    AntigTotal = Convert.ToInt32(Decimal.Truncate(AntigTotal))

                    If AntigTotal <= 0 Then
                        AntigTotal = 1
                    End If

                    Dim dt As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", AntigTotal)
                    If dt IsNot Nothing Then
                        Dim row As DataRow = dt.Rows(0)
                        ' Only the first row is read. A null VACACIONES_DIF, or no table at all,
                        ' gives zero days and so a zero amount.
                        DiasVac = IIf(IsDBNull(row!VACACIONES_DIF) = False, row!VACACIONES_DIF, 0)
                    End If

                    .Item("20A").Cap1 = DiasVac
                    .Item("20A").Total = DiasVac * mTRABAJADOR.SueldoDiario
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                End If

                ' DVAC is overwritten with the vacation days just computed. Formulas that run
                ' later in ProcesarCalculoFiniquito, p_45A_ComplementoVales_FIN_ and
                ' d_56_CreditoInfonavitFIN among them, read these days rather than the value
                ' c_DVAC_DiasDeVacaciones set earlier.
                .Item("DVAC").Total = .Item("20A").Cap1

                ' Key 21 receives these days only when it has no Cap3, is not captured and has no
                ' Cap1 of its own, so a value entered for key 21 is kept.
                If .Item("21").Cap3 = 0 And .Item("21").Capturado = False Then
                    If .Item("21").Cap1 = 0 And .Item("21").Capturado = False Then
                        .Item("21").Cap1 = .Item("20A").Cap1
                        .Item("21").Capturado = True
                    End If
                End If


            Catch ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
            End Try

        End With
    End Function
    ''' <summary>
    ''' Pays the worker's stored vacation balance as key 20B at the daily wage, fully taxable and
    ''' without touching PGR1. A captured entry supplies the days in Cap1. Otherwise, when the
    ''' settlement's PagaVac is "SI", the first row of gdtVACACIONESSALDOS for the worker gives
    ''' SALDO, PRESTACION and DURACION.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim dr() As DataRow
                Dim i As Integer = 0
                Dim DVAC As Integer = 0
                Dim Prima_Vaca As Double = 0
                Dim Duracion As Integer = 0

                ' i is an Integer, so a fractional Cap1 or SALDO is rounded by the conversion,
                ' with halves going to the even number: 6.5 becomes 6 and 7.5 becomes 8.
                If .Item("20B").Capturado Then
                    i = .Item("20B").Cap1
                Else
                    If mFINIQUITO.PagaVac = "SI" Then
                        'Cargamos los saldos de vacaciones del trabajador
                        dr = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
                        If dr.Length > 0 Then
                            'SALDO, PRESTACION, DURACION
                            i = dr(0).Item("SALDO")
                            DVAC = dr(0).Item("PRESTACION")
                            Duracion = dr(0).Item("DURACION")
                            .Item("20B").Cap1 = i
                            .Item("20B").Cap2 = DVAC
                            .Item("20B").Cap3 = Duracion
                        End If
                    End If
                End If

                ' These assignments run on every path. On the captured path, Cap2 and Cap3 are
                ' written with the zeros that DVAC and Duracion still hold, and without a matching
                ' row all three become zero.
                .Item("20B").Cap1 = i
                .Item("20B").Cap2 = DVAC
                .Item("20B").Cap3 = Duracion
                ' With 6 days and SueldoDiario 300 the total is 1800, all of it taxable.
                .Item("20B").Total = i * mTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses how key 21 is priced: a captured entry or a nonzero Cap3 goes to
    ''' p_21_PRIMA_VACACIONAL_CAPTURADA_, and anything else goes to
    ''' p_21_PRIMA_VACACIONAL_PROPORCIONAL_. p_20A_VacacionesProporcion runs first in
    ''' ProcesarCalculoFiniquito and may flag key 21 captured with the vacation days, which sends it
    ''' down the captured path.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes key 30, the aguinaldo amount, and its exempt part. A captured entry takes Cap1, or
    ''' else Cap2, as the amount. Settlement key F09 reads the days from FactoresDiferentes by whole
    ''' years. Any other key prorates PrestacionAguinaldo over the days from the start of the
    ''' termination year, less absences and incapacities. The exempt part is then limited by what
    ''' EX30 has already accumulated in the year.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim i As Integer
            Dim DiasProporcion As Double
            Dim AguinaldoProporcion As Double
            Dim FechaInicio As DateTime
            Dim DiasAguinaldo As Integer
            Dim FactorProp As Double
            Dim Exento As Double

            With mCONCEPTOS

                If .Item("30").Capturado Then

                    'Monto proporcional
                    If .Item("30").Cap1 <> 0 Then
                        ' Unlike most captured entries in this file, Cap1 here is an amount, not a
                        ' number of days.
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else

                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        ' Day and month are both 1, so the string parses to the same date whether
                        ' the culture reads day or month first. The year comes from FechaBaja.
                        FechaInicio = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString

                        'Dias de aguinaldo
                        If mFINIQUITO.FechaIngreso >= FechaInicio Then
                            ' A hire date later in that year moves the start forward, so only the
                            ' days actually employed are counted.
                            FechaInicio = mFINIQUITO.FechaIngreso
                        End If


                        'Ausentismos del periodo
                        Dim ausentismos As DataTable
                        Dim filtro As String
                        Dim NoDiasAusentes As Integer = 0
                        Dim NoDiasIncapacidad As Integer = 0

                        ' Absences of types F, P, X, S and O between the start and the termination
                        ' date reduce the day count, one per matching row. The # date literals use
                        ' month/day order, which is how DataTable expressions read them.
                        ausentismos = mTRABAJADOR.GetAusentismos
                        Dim ausen As DataRow()
                        If ausentismos IsNot Nothing Then
                            filtro = "(fecha_ausentismo>=#" & Format(FechaInicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S','O'))"
                            ausen = ausentismos.Select(filtro)
                            NoDiasAusentes = ausen.Length
                        End If

                        'Incapacidades
                        If gdtINCAPACIDADES IsNot Nothing Then
                            filtro = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "') and (fecha>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='I') and (clasificacion = 'E')"
                            ausen = gdtINCAPACIDADES.Select(filtro)
                            NoDiasIncapacidad = ausen.Length
                        End If

                        ' The span counts both ends and then loses the absences. A 90-day span
                        ' with 2 absences leaves 88 days. With PrestacionAguinaldo 15 and
                        ' SueldoDiario 300, the amount is 15 / 365 * 88 * 300 ≈ 1084.93.
                        DiasAguinaldo = DateDiff(DateInterval.Day, FechaInicio, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1 - (NoDiasAusentes + NoDiasIncapacidad)
                        FactorProp = mTRABAJADOR.PrestacionAguinaldo / 365

                        i = DiasAguinaldo
                        AguinaldoProporcion = FactorProp * i * mTRABAJADOR.SueldoDiario
                        ' Cap1 keeps the prorated days, 15 / 365 * 88 ≈ 3.62 in that example, and
                        ' Total keeps the amount.
                        .Item("30").Cap1 = FactorProp * i
                        .Item("30").Total = AguinaldoProporcion

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        ' F09 uses the same whole-year count as p_20A_VacacionesProporcion:
                        ' inclusive days integer-divided by 365, with zero raised to 1.
                        Dim AntigTotal As Integer
                        Dim DiasAgui As Integer = 0

                        AntigTotal = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                        AntigTotal = AntigTotal \ 365
                        AntigTotal = Convert.ToInt32(Decimal.Truncate(AntigTotal))

                        If AntigTotal <= 0 Then
                            AntigTotal = 1
                        End If

                        DiasAgui = 0
                        ' AGUINALDO_DIF in the first row gives the days, and a null value or no
                        ' table leaves them at zero. DiasAgui is an Integer, so a fractional table
                        ' value is rounded.
                        Dim dt As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", AntigTotal)
                        If dt IsNot Nothing Then
                            Dim row As DataRow = dt.Rows(0)
                            DiasAgui = IIf(IsDBNull(row!AGUINALDO_DIF) = False, row!AGUINALDO_DIF, 0)
                        End If

                        .Item("30").Cap1 = DiasAgui
                        .Item("30").Total = DiasAgui * mTRABAJADOR.SueldoDiario

                    End If

                End If

                'Forma Tentativa determinación del Exento
                'Monto exento
                Exento = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                'Calcular exento anual
                Exento = Exento - mANUALES.Item("EX30").AcumuladoAnual
                ' The exempt allowance is 30 daily base amounts, less the EX30 already exempted
                ' this year, floored at zero. With a base of 100 that is 3000; after 1000
                ' accumulated, 2000 remain.
                Exento = IIf(Exento < 0, 0, Exento)
                ' A total above the remainder is exempt only up to it: 2500 against 2000 gives
                ' 2000 exempt and 500 taxable, while 1084.93 against 2000 is fully exempt. No PGR1
                ' sum is updated in this method.
                If .Item("30").Total > Exento And Exento > 0 Then
                    .Item("EX30").Total = Exento
                    .Item("30").Exento = Exento
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total < Exento And Exento > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf Exento = 0 Then
                    ' Once the yearly allowance is used up, the whole amount is taxable.
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes key 32 as a number of days and an amount. Outside settlement key F05, a captured
    ''' entry prices Cap1 days at the daily wage, or else takes Cap2 or Cap3 as the amount.
    ''' Otherwise the first nonzero of AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias and
    ''' AntiguedadDias decides the days. F05 prices them at the entry's Cap3 as a daily rate, and
    ''' other keys at SueldoDiario; Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim Ind As CLS_CONCEPTO = mCONCEPTOS.Item("32")

        Try

            With mCONCEPTOS

                If Ind.Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If Ind.Cap1 <> 0 Then
                        Ind.Total = Ind.Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf Ind.Cap2 <> 0 Then
                        Ind.Total = Ind.Cap2
                    ElseIf Ind.Cap3 <> 0 Then
                        Ind.Total = Ind.Cap3
                    Else
                        Ind.Total = 0
                    End If

                Else
                    'Analizar caso finiquito
                    If mFINIQUITO.ClaveFiniquito = "F05" Then

                        ' Under F05, even a captured entry is computed here from the settlement
                        ' fields. When all four fields are zero, Cap1 and Total keep their
                        ' entering values.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            Ind.Cap1 = (mFINIQUITO.AntiguedadMonto / Ind.Cap3)
                            Ind.Total = mFINIQUITO.AntiguedadMonto

                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months count as 30 days each: 3 months give Cap1 90, and at a Cap3
                            ' rate of 400 the total is 36000.
                            Ind.Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                            Ind.Total = ((mFINIQUITO.IndemnizacionMeses * 30) * Ind.Cap3)

                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            Ind.Cap1 = mFINIQUITO.IndeminizacionDias
                            Ind.Total = mFINIQUITO.IndeminizacionDias * Ind.Cap3

                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            Ind.Cap1 = mFINIQUITO.AntiguedadDias
                            Ind.Total = mFINIQUITO.AntiguedadDias * Ind.Cap3
                        End If

                    Else
                        If mFINIQUITO.ClaveFiniquito <> "F05" Then

                            ' A fixed amount is converted back to days for Cap1: 9000 at
                            ' SueldoDiario 300 gives 30 days.
                            If mFINIQUITO.AntiguedadMonto <> 0 Then
                                Ind.Cap1 = (mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario)
                                Ind.Total = mFINIQUITO.AntiguedadMonto

                            ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                                Ind.Cap1 = ((mFINIQUITO.IndemnizacionMeses * 30))
                                Ind.Total = ((mFINIQUITO.IndemnizacionMeses * 30))
                                Ind.Total *= mTRABAJADOR.SueldoDiario

                            ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                                Ind.Cap1 = mFINIQUITO.IndeminizacionDias
                                Ind.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario

                            ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                                Ind.Cap1 = mFINIQUITO.AntiguedadDias
                                Ind.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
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
    ''' Computes key 32A as an amount added to PGR3, fully taxable. A captured entry takes Cap1, or
    ''' else Cap2, as the amount. Otherwise the figure is computed for settlement key F03, and again
    ''' when the worker's Antiguedad is 15 or more, with the second assignment replacing the first.
    ''' When neither condition holds, the total keeps its entering value.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mFINIQUITO As CLS_FINIQUITO)

        Try

            With mCONCEPTOS
                Dim Exento As Double = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                If mCONCEPTOS("32A").Capturado = True Then
                    If mCONCEPTOS("32A").Cap1 <> 0 Then
                        mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap1
                    ElseIf mCONCEPTOS("32A").Cap2 <> 0 Then
                        mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
                    Else
                        mCONCEPTOS("32A").Total = 0
                    End If
                Else
                    Dim AntigFin As Double
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        AntigFin = mFINIQUITO.AntiguedadDias
                        AntigFin = AntigFin / 365
                        ' Years of service round up only from a fraction of 0.49; below that the
                        ' exact fraction is kept. 2010 days give 5.507 years, so 6, while 2000
                        ' days give 5.479 years, which stay 5.479.
                        If AntigFin - Decimal.Truncate(AntigFin) >= 0.49 Then
                            AntigFin = Decimal.Truncate(AntigFin) + 1
                        Else
                            AntigFin = mFINIQUITO.AntiguedadDias / 365
                        End If
                        ' Cap1 is those years times Antiguedad * 365, and the total prices Cap1 at
                        ' SueldoDiario.
                        mCONCEPTOS("32A").Cap1 = (AntigFin * (mTRABAJADOR.Antiguedad * 365))
                        mCONCEPTOS("32A").Total = (mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1)
                    End If

                    If mTRABAJADOR.Antiguedad >= 15 Then
                        AntigFin = mFINIQUITO.AntiguedadDias
                        AntigFin = AntigFin / 365
                        If AntigFin - Decimal.Truncate(AntigFin) >= 0.49 Then
                            AntigFin = Decimal.Truncate(AntigFin) + 1
                        Else
                            AntigFin = mFINIQUITO.AntiguedadDias / 365
                        End If

                        mCONCEPTOS("32A").Cap1 = (AntigFin * (mTRABAJADOR.Antiguedad * 365))
                        mCONCEPTOS("32A").Total = (mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1)
                    End If
                End If
                ' PGR3 receives the total on every path, captured ones included.
                .Item("PGR3").Total += .Item("32A").Total

                'Forma Normal
                mCONCEPTOS("32A").Exento = 0
                ' Exento is fixed at zero here, so the whole 32A total is taxable.
                mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try

    End Function

    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Computes key 33 with a daily rate capped at twice the base amount: gPARAMS02.UMA_Diario when
    ''' the entry's AplicaUma is "SI", SalarioMinimoDf otherwise. A captured Cap1 is priced in days
    ''' at that rate, and Cap2 is taken as the amount. Uncaptured, the amount is the rate times
    ''' mFINIQUITO.PrimaAntiguedad times rounded years, for settlement key F03 and again when
    ''' Antiguedad is 15 or more. Exento and Gravado are not set here; ProcesarCalculoFiniquito
    ''' calls c_EXENTOS_INDEMNIZACION_ right after.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim AniversarioAnterior As Double

            Dim PrimaAnt As Double
            Dim PrimaAntY As Double
            Dim Nomina As Double
            Dim efect As Double
            Dim i As Double
            Dim Exento As Double = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS
                If .Item("33").Capturado = True Then
                    If .Item("33").Cap1 <> 0 Then


                        'Validar si el trabajador tiene un salario diario mayor a dos salarios minimos
                        If mTRABAJADOR.SueldoDiario > (Exento * 2) Then
                            .Item("33").Total = .Item("33").Cap1 * (Exento * 2)
                        Else
                            .Item("33").Total = .Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If

                    ElseIf .Item("33").Cap2 <> 0 Then

                        .Item("33").Total = .Item("33").Cap2

                    Else
                        .Item("33").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito = "F03" Then

                        AniversarioAnterior = mFINIQUITO.Antiguedad
                        ' Unlike p_32A_INDEMNIZACION_20_DIAS_AÑO_, a fraction below 0.49 is
                        ' truncated here: 7.6 years become 8, and 7.3 years become 7.
                        If AniversarioAnterior - Decimal.Truncate(AniversarioAnterior) >= 0.49 Then
                            AniversarioAnterior = Decimal.Truncate(AniversarioAnterior) + 1
                        Else
                            AniversarioAnterior = Decimal.Truncate(AniversarioAnterior)
                        End If

                        'Validar si el trabajador tiene un salario diario mayor a dos salarios minimos
                        If mTRABAJADOR.SueldoDiario > (Exento * 2) Then
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            ' With a rate of 200, PrimaAntiguedad 12 and 8 years, the total is 200
                            ' * 12 * 8 = 19200. Cap1 records PrimaAntiguedad.
                            .Item("33").Total = (Exento * 2) * mFINIQUITO.PrimaAntiguedad * AniversarioAnterior
                        Else
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * AniversarioAnterior
                        End If

                    End If

                    If mTRABAJADOR.Antiguedad >= 15 Then

                        AniversarioAnterior = mFINIQUITO.Antiguedad
                        If AniversarioAnterior - Decimal.Truncate(AniversarioAnterior) >= 0.49 Then
                            AniversarioAnterior = Decimal.Truncate(AniversarioAnterior) + 1
                        Else
                            AniversarioAnterior = Decimal.Truncate(AniversarioAnterior)
                        End If

                        'Validar si el trabajador tiene un salario diario mayor a dos salarios minimos
                        If mTRABAJADOR.SueldoDiario > (Exento * 2) Then
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = (Exento * 2) * mFINIQUITO.PrimaAntiguedad * AniversarioAnterior
                        Else
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * AniversarioAnterior
                        End If

                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Key 40B: a captured entry takes Cap1 as its total. Whatever total the entry then holds,
    ''' captured or not, is added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                'Calcula el premio por puntualidad

                If .Item("40B").Capturado = True Then
                    .Item("40B").Total = .Item("40B").Cap1

                End If
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Key 41A: when captured, Cap2 wins over Cap1 as the amount, and the same amount is copied to
    ''' 53E. Whatever total the entry then holds is added to PGR1 whether or not it was captured,
    ''' all of it taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            'Calcula el premio por asistencia
            With mCONCEPTOS
                If .Item("41A").Capturado = True Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If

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
    ''' Key 41C: a captured entry prices Cap1 days at the daily wage and writes that amount, all
    ''' taxable, into 40B as well; its own total is added to PGR1. ProcesarCalculoFiniquito calls
    ''' this after p_40B_PREMIO_PUNTUALIDAD_A_FIN_, so the 40B amount written here is not part of
    ''' what that method added to PGR1.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            'Calcula el premio por asistencia
            With mCONCEPTOS
                If .Item("41C").Capturado = True Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento



            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Pays out key 44 from the savings-fund balance as fully exempt and assigns EX44 from it.
    ''' p_44A_LiquidacionFondoAhorroEmpresa then adds to EX44, so this method must run first.
    ''' ProcesarCalculoFiniquito also runs p_42_FondoAhorro before both, because the key 42 total is
    ''' added in.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)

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

                    ' Captured values are exempt in full, whichever Cap supplied them.
                    .Exento = .Total

                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' Without capture, the saldo 54 balance plus this period's key 42 total is
                    ' paid: 5000 + 250 = 5250, all of it exempt.
                    If mSALDOS.Item("54") IsNot Nothing Then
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
    ''' Counterpart of p_44_LiquidacionFondoAhorroTrabajador that uses saldo 54A. It adds its exempt
    ''' amount to EX44 instead of assigning it, so EX44 ends as the sum of both parts, for example
    ''' 5250 + 5250 = 10500.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)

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
                    mCONCEPTOS.Item("EX44").Total += .Exento

                Else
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
    ''' Computes key 45 from the days paid. The exempt part is limited to one daily base amount per
    ''' day, counting what was already paid in the month. The exempt part goes to EX49 and EXEN, and
    ''' the excess goes to PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            'Calcula el monto de los vales
            With mCONCEPTOS
                Dim Dias As Integer
                Dim Monto As Double
                Dim ValeMinimo As Double
                Dim ValeMaximo As Double
                Dim ValeComplemento As Double
                Dim Exento As Double
                'Tomar en cuenta los dias pagados incapacidades
                CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)

                ' DNOM is preferred over DVIG when both are nonzero. When both are zero, Dias
                ' stays at zero.
                If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                    Dias = .Item("DVIG").Total
                ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                    Dias = .Item("DNOM").Total
                ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                    Dias = .Item("DNOM").Total
                End If

                ' SEPD and DPEND days are added to that count.
                Dias = Dias + .Item("SEPD").Total + .Item("DPEND").Total 'DIAS DESCANSO x DOMINGOS

                'Obtener monto de los vales percibidos
                Exento = IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30

                ' The limit is one base amount per day: 30 base amounts, divided by 30 and
                ' multiplied by the days. With a base of 100 and 15 days it is 1500.
                ValeComplemento = Exento / 30 * Dias

                'Calculo del monto de vales
                Monto = 0

                'Monto del vale forma acumulado al mes
                .Item("45").Total = Monto

                'Obtener monto de Vales si no esta capturado
                If .Item("45").Capturado = True Then
                    ' Captured: a nonzero Cap2 replaces Cap1.
                    Monto = .Item("45").Cap1
                    If .Item("45").Cap2 <> 0 Then Monto = .Item("45").Cap2
                Else
                    ' Uncaptured: the wage times the days times a factor from gPARAMS02. The
                    ' factor is ValesDespensaSp when the worker type starts with "S", and
                    ' ValesDespensaCp otherwise. With 300, 15 days and 0.1, that is 450.
                    Dim fac As Double
                    'Valor de un factor distinto de 1
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        fac = gPARAMS02.ValesDespensaSp
                    Else
                        fac = gPARAMS02.ValesDespensaCp
                    End If
                    Monto = mTRABAJADOR.SueldoDiario * Dias * fac
                End If

                .Item("45").Total = Monto
                ' A Cap2 amount skips the exempt split entirely, and so does a zero amount.
                If Monto <> 0 And .Item("45").Cap2 = 0 Then
                    If ValeComplemento > 0 Then
                        If (Monto + mANUALES.Item("45").AcumuladoMensual) > ValeComplemento Then
                            Monto = ValeComplemento
                        End If
                    End If
                    If (Monto - Decimal.Truncate(Monto)) > 0.5 Then
                        Monto = Decimal.Truncate(Monto) + 1
                    Else
                        Monto = Decimal.Truncate(Monto)
                    End If

                    'SI EL MONTO TOTAL + EL ACUMULADO DE VALES EN EL MES ES MENOR AL COMPLEMENTO SE PONE EL MONTO TOTAL
                    'SI NO APLICA EL DEL COMPLEMENTO
                    Dim ValeExento As Double

                    ' The exempt part is the whole total when the total plus what was already
                    ' accumulated this month stays within the limit; otherwise it is the limit
                    ' itself. With a total of 1000, 300 accumulated and a limit of 1500, 1300
                    ' fits, so 1000 is exempt. With 1400 accumulated, the exempt part is 1500.
                    ValeExento = IIf(.Item("45").Total + mANUALES.Item("45").AcumuladoMensual <= ValeComplemento, .Item("45").Total, ValeComplemento)

                    ' EX49 is assigned, but EXEN and PGR1 are added to, so they keep earlier
                    ' contributions. PGR1 receives the total minus the exempt part, which is zero
                    ' in the first example above.
                    .Item("EX49").Total = ValeExento
                    .Item("EXEN").Total += .Item("EX49").Total
                    .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total

                    '----------------------
                    .Item("49").Exento = ValeExento 'Exento
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes key 45A, all of it taxable and added to PGR1. Only a captured entry produces an
    ''' amount: Cap2 as a ready amount, or Cap1 treated as a monthly value, prorated over the days
    ''' paid and capped at 30 base amounts. Uncaptured, the total stays at the zero set at the
    ''' start.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            'Calcula el complemento de vales
            With mCONCEPTOS
                Dim Dias As Double
                Dim Monto As Double
                Dim ValeComplemento As Double
                .Item("45A").Total = 0

                mTRABAJADOR.LoadKardexBasico()

                Dim DiasMes As Double = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' The days paid are DVIG + DVAC + SEPD + DPEND, less DAUS and plus DIASO. DVAC
                ' here is the value p_20A_VacacionesProporcion wrote.
                Dias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total        'DIAS DESCANSO x DOMINGOS
                Dias = Dias - .Item("DAUS").Total + .Item("DIASO").Total


                Dim DiasAcumulados As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                DiasAcumulados = DiasAcumulados - mANUALES.Item("DAUS").AcumuladoMensual + mANUALES.Item("DIASO").AcumuladoMensual

                ' The cap is 30 base amounts, rounded to a whole number. Math.Round sends halves
                ' to the even neighbour by default.
                ValeComplemento = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                ValeComplemento = Math.Round(ValeComplemento, 0)

                'Obtener monto de Vales

                If .Item("45A").Capturado = True Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' With Cap1 3000 and 15 days, 3000 / 30 * 15 = 1500, which is below a cap
                        ' of 3000 when the base is 100.
                        .Item("45A").Total = (.Item("45A").Cap1 / 30) * Dias
                        If .Item("45A").Total > ValeComplemento Then
                            .Item("45A").Total = ValeComplemento
                        End If
                    End If
                End If

                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Key 49Y: captured values take Cap1, then Cap2, then Cap3. Otherwise the saldo 64 balance is
    ''' paid when that saldo exists, and the total is left as it was when it does not. No exempt
    ''' split or PGR1 update is done here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)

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
    ''' Key 49Z is set only when captured, with the same Cap1, Cap2, Cap3 precedence. Otherwise its
    ''' total is untouched.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mCONCEPTOS.Item("49Z")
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
    ''' <summary>
    ''' Delegates key 51 to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC, passing the settlement's
    ''' AplicaPagoSubs flag. The method is Overridable, so a derived class can replace the
    ''' computation. ProcesarCalculoFiniquito calls it after PERC, EXEN and PGR1 are totaled.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)

        Try
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Key 53: a captured entry takes Cap1. Otherwise it mirrors the key 45 total, with a negative
    ''' value replaced by zero.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'Calcula el monto de los vales
            With mCONCEPTOS

                If .Item("53").Capturado = True Then
                    'Obtener monto de Vales 
                    .Item("53").Total = .Item("53").Cap1
                Else
                    If .Item("45").Total < 0 Then
                        .Item("53").Total = 0
                    Else
                        .Item("53").Total = .Item("45").Total
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Key 54B: captured values follow the Cap1, Cap2, Cap3 precedence. Otherwise, when saldo 54
    ''' exists, the total is both fund balances plus twice the key 42 total, less what 54B has
    ''' already accumulated in the year.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                      ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            Dim AcumuladoPagoPrest As Double = mANUALES.Item("54B").AcumuladoAnual

            With mCONCEPTOS.Item("54B")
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
                    If mSALDOS.Item("54") IsNot Nothing Then
                        ' With balances of 5000 and 5000, key 42 at 250 and 1000 already paid:
                        ' 5000 + 5000 + 500 - 1000 = 9500.
                        .Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + (mCONCEPTOS("42").Total * 2) - AcumuladoPagoPrest

                    End If
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes deduction 56 for the worker's credit. Captured values follow the Cap1, Cap2, Cap3
    ''' precedence. Otherwise TipoCredito 1 to 4 selects a formula over a day count, and other
    ''' credit types leave the total unchanged. ProcesarCalculoFiniquito calls this only when DVIG
    ''' is positive.
    ''' </summary>
    Public Function d_56_CreditoInfonavitFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim i As Double
        Dim Resultado As Double
        Dim Cien As Double = 100
        Dim DiasInfonavit As Double = 0
        Dim dias As Double

        Dim SueldoInfCred As Double
        Dim FactorInf As Double
        Dim DiasInfo As Double
        Dim DiasMes As Double
        Dim porcentaje As Double
        Dim Exento As Double
        Dim valor As Double = 0
        Dim IntInf As Double
        Dim dr() As DataRow

        Try
            With mPERIODO

                ' Calendar days of the month in which the period starts, used as the divisor for
                ' TipoCredito 2.
                DiasMes = Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month) '' dias de cada mes

                With mCONCEPTOS.Item("56")

                    'Se toma su valor si esta capturado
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
                        'Si no esta capturado
                        If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                            ' A Tipo_mov_infonavit of 1 zeroes the deduction before any day count
                            ' is taken.
                            .Total = 0
                        Else

                            If ((mTRABAJADOR.TipoCredito = 1) Or (mTRABAJADOR.TipoCredito = 2) Or (mTRABAJADOR.TipoCredito = 3) Or (mTRABAJADOR.TipoCredito = 4)) Then

                                ' A proportional credit starts from DiasCalculoInfonavit. It loses
                                ' one day for each row of gdtFALTAS (types F, O, P, R, S) and of
                                ' gdtINCAPACIDADES (clasificacion I, M, T) dated from
                                ' FechaIniciaCredito to the period end, with the result floored at
                                ' zero.
                                If mTRABAJADOR.InfonavitProporcional = True Then
                                    dias = mTRABAJADOR.DiasCalculoInfonavit

                                    Dim faltas As Integer
                                    Dim incapacidades As Integer

                                    'Faltas nuevo criterio
                                    Dim filtro As String
                                    Dim ausen As DataRow()
                                    filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                    ausen = gdtFALTAS.Select(filtro)
                                    faltas = ausen.Length

                                    'Incapacidades nuevo criterio
                                    filtro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (clasificacion in ('I','M','T'))"
                                    ausen = gdtINCAPACIDADES.Select(filtro)
                                    incapacidades = ausen.Length

                                    dias = dias - (faltas + incapacidades)
                                    If dias <= 0 Then
                                        dias = 0
                                    End If
                                Else
                                    ' Otherwise the days are DVIG + DVAC + DIASC + DPEND + SEPD.
                                    dias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                                End If

                                'Saldo Credito Infonavit 
                                If ((mTRABAJADOR.TipoCredito = 1) Or (mTRABAJADOR.TipoCredito = 4)) Then

                                    'nuevaLey, 19-03-2013
                                    If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then

                                        ' Credits granted on or before the fixed cutoff date take
                                        ' their percentage from gdtDESCUENTOsINFONAVIT, looked up
                                        ' by the ratio of SueldoIntegrado to the base amount. A
                                        ' row matches when Rango_inferior < ratio <=
                                        ' Rango_superior.
                                        Exento = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) ''salario minimo
                                        FactorInf = mTRABAJADOR.SueldoIntegrado / Exento

                                        dr = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & FactorInf & " AND Rango_superior >= " & FactorInf)
                                        If dr.Length > 0 Then
                                            ' ValorCredito 20, 25 or 30 picks the column of the
                                            ' same name, and any other value is used directly. No
                                            ' matching row gives 0 percent, and so a zero total.
                                            If mTRABAJADOR.ValorCredito = 20 Then
                                                porcentaje = dr(0).Item("20%")
                                            ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                                porcentaje = dr(0).Item("25%")
                                            ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                                porcentaje = dr(0).Item("30%")
                                            Else
                                                porcentaje = mTRABAJADOR.ValorCredito
                                            End If
                                        Else
                                            porcentaje = 0
                                        End If

                                    Else
                                        ' Later grants use ValorCredito directly. The total below
                                        ' is porcentaje × SueldoIntegrado × days / 100, for
                                        ' example 25 × 400 × 15 / 100 = 1500.
                                        porcentaje = mTRABAJADOR.ValorCredito
                                    End If

                                    'NUEVA FORMA--------------------
                                    .Total = (porcentaje * (mTRABAJADOR.SueldoIntegrado * dias)) / 100

                                    i = mTRABAJADOR.SueldoIntegrado
                                    IntInf = porcentaje / 100
                                ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                    ' TipoCredito 2 spreads the monthly ValorCredito over the
                                    ' calendar days: 3100 / 31 × 15 = 1500.
                                    .Total = (mTRABAJADOR.ValorCredito / DiasMes) * dias
                                    i = mTRABAJADOR.ValorCredito / 30

                                ElseIf (mTRABAJADOR.TipoCredito = 3) Then
                                    SueldoInfCred = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    ' TipoCredito 3 takes base × ValorCredito × 2, divides it by
                                    ' the period's Dias_Bim, and multiplies by the days plus DAUS.
                                    ' With a base of 100, ValorCredito 10, Dias_Bim 60 and 15 + 0
                                    ' days: 2000 / 60 × 15 = 500.
                                    .Total = ((SueldoInfCred * mTRABAJADOR.ValorCredito * 2) / mPERIODO.Dias_Bim) * (dias + mCONCEPTOS.Item("DAUS").Total)
                                    i = (SueldoInfCred * mTRABAJADOR.ValorCredito) / 30
                                End If

                            End If
                        End If

                    End If

                End With
            End With


        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavitFIN : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Key 58: a captured Cap1 wins. Otherwise it is computed only when DVIG is nonzero, either as
    ''' gPARAMS02.CuotaSindicalMonto for the cases the condition below selects, or, for category S
    ''' otherwise, as 3 percent of the daily wage for each day worked.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                'Exento sobre salario minimo
                Dim Exento As Double
                Exento = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' The reset comes first, so an uncaptured entry with DVIG zero, or one that
                ' matches neither branch below, ends at zero.
                .Item("58").Total = 0

                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1

                ElseIf .Item("DVIG").Total <> 0 Then
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And
                        gPARAMS02.CuotaSindicalMonto <> 0 And
                        (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012" And mTRABAJADOR.ClaveCompania.Trim <> "009") _
                        Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        Dim DiasTrab As Double
                        ' The days worked are DVIG + DPEND - DAUS. With SueldoDiario 300 and 15 +
                        ' 0 - 1 days: 300 × 0.03 × 14 = 126.
                        DiasTrab = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total

                        .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03) * DiasTrab
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Key 58A applies to company keys 009 and 012, with category S and at least one DNOM day. A
    ''' captured Cap1 is taken as is. Otherwise the deduction tops the month up to a fixed 69: 40
    ''' already taken this month gives 29, and 69 or more leaves the total unchanged.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso (mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1) Then

                    If .Item("58A").Capturado Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        If mANUALES.Item("58A").AcumuladoMensual < 69 Then
                            .Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                        End If
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rule as key 58A with a monthly ceiling of 5: 2 already taken this month gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso (mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1) Then
                    If .Item("58B").Capturado Then
                        .Item("58B").Total = .Item("58B").Cap1
                    Else
                        If mANUALES.Item("58B").AcumuladoMensual < 5 Then
                            .Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Key 66 is charged only when deduction 56 is nonzero, so it depends on
    ''' d_56_CreditoInfonavitFIN having run first. Captured values follow the Cap1, Cap2, Cap3
    ''' precedence. Otherwise it tops the bimonthly accumulated amount up to
    ''' gPARAMS02.PolizaSeguroInfonavit: a policy of 15 with 5 accumulated gives 10, and the total
    ''' is zero once the policy amount is reached.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("56").Total <> 0 Then

                    If .Item("66").Capturado = True Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    ElseIf mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                    Else
                        .Item("66").Total = 0
                    End If

                Else
                    .Item("66").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Key 99 is set from Cap1 only when captured. Otherwise its total is not touched.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("99").Capturado = True Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes DNOM, the payroll days, from the day concepts the counters have filled. A captured
    ''' DNOM overrides and also sets DVIG, and a captured DVIG is copied. Otherwise
    ''' gPARAMS02.PagoVigencia decides between two formulas, and the result is floored at zero.
    ''' </summary>
    Public Function c_DNOM_DiasDeNominaFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim TotaldiasDescanso As Double = 0
        Dim TotaldiasRestar As Double = 0
        Dim TotaldiasTrabajados As Double = 0
        Try

            With mCONCEPTOS

                If .Item("DNOM").Capturado = True Then
                    .Item("DNOM").Total = .Item("DNOM").Cap1
                    .Item("DVIG").Total = .Item("DNOM").Cap1
                ElseIf .Item("DVIG").Capturado = True Then
                    .Item("DNOM").Total = .Item("DVIG").Total
                Else
                    ' With PagoVigencia "SI", TotaldiasDescanso and TotaldiasRestar are still
                    ' zero, so DNOM = DiasTrabajados - DVAC + SEPD: 15 - 2 + 1 = 14.
                    If gPARAMS02.PagoVigencia = "SI" Then

                        .Item("DNOM").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                        TotaldiasTrabajados = .Item("DNOM").Total
                        .Item("DNOM").Total = TotaldiasTrabajados - (TotaldiasDescanso + TotaldiasRestar) + .Item("SEPD").Total
                    Else
                        ''''NUEVA NOMINA '''

                        TotaldiasTrabajados = mTRABAJADOR.DiasTrabajados + .Item("SEPD").Total
                        ' Otherwise the rest days are DVAC + DIASC. They are taken from
                        ' DiasTrabajados + SEPD, and the result is floored at zero before absences
                        ' are subtracted.
                        TotaldiasDescanso = .Item("DVAC").Total + .Item("DIASC").Total
                        TotaldiasRestar = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                        .Item("DNOM").Total = TotaldiasTrabajados - TotaldiasDescanso
                        If .Item("DNOM").Total < 0 Then
                            .Item("DNOM").Total = 0
                        End If

                        ' The absence counts are copied into their Cap1, so each entry carries the
                        ' count used here.
                        .Item("DIASF").Cap1 = .Item("DIASF").Total
                        .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                        .Item("DIASM").Cap1 = .Item("DIASM").Total
                        .Item("DIAST").Cap1 = .Item("DIAST").Total
                        .Item("DIASO").Cap1 = .Item("DIASO").Total
                        .Item("DIASP").Cap1 = .Item("DIASP").Total
                        .Item("DIASR").Cap1 = .Item("DIASR").Total
                        .Item("DIASS").Cap1 = .Item("DIASS").Total

                        ' DAUS is rebuilt as the sum of the eight absence counts, replacing
                        ' whatever c_DAUS_DiasDeAusentismos wrote earlier, and is then subtracted.
                        ' For example, 15 days worked, 2 of DVAC, 1 of DIASC and 3 absences give
                        ' 15 - 3 - 3 = 9.
                        .Item("DAUS").Cap1 = .Item("DINCAP").Cap1 + .Item("DIASM").Cap1 + .Item("DIAST").Cap1 + .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                        .Item("DAUS").Total = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                        .Item("DAUS").Total = (.Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total)
                        .Item("DNOM").Total = .Item("DNOM").Total - .Item("DAUS").Total
                    End If
                End If
                ' The final floor matters for the second formula, where absences can exceed the
                ' days left.
                If .Item("DNOM").Total < 0 Then
                    .Item("DNOM").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes DVIG as DiasTrabajados less DVAC, DIASC, DPXP, DMAT and DDEF, unless DVIG is
    ''' captured: 15 - (2 + 0 + 0 + 1 + 0) = 12. With PagoVigencia "NO", a period category starting
    ''' with "Q", and at least 15 days across DIASF, DIASO, DIASP, DIASR and DIASS, the result is
    ''' set to 15. ProcesarCalculoFiniquito runs this before c_DNOM_DiasDeNominaFIN, which may copy
    ''' it.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajadosFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TotalDiasDescanso As Double = 0
        Dim Remanente As Double = 0
        Try
            With mCONCEPTOS
                If .Item("DVIG").Capturado = True Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    TotalDiasDescanso = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPXP").Total + .Item("DMAT").Total + .Item("DDEF").Total
                    Remanente = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - TotalDiasDescanso
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" And Remanente >= 15 Then
                            .Item("DVIG").Total = 15
                        End If
                    End If

                    If .Item("DVIG").Total < 0 Then
                        .Item("DVIG").Total = 0
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                Dim mp As CLS_PERIODO = mPERIODO
                Dim mc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim FechaI As Date
                Dim FechaF As Date
                Dim dt As DataTable
                Dim filtro As String
                Dim DAUS As Integer = 0

                If mc.Item("DINCAP").Capturado = True Then
                    mc.Item("DINCAP").Total = mc.Item("DINCAP").Cap1
                Else
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaI = mp.FechaCorteInicial
                        FechaF = mp.FechaCorteFinal
                    Else
                        FechaI = mp.FechaInicial
                        FechaF = mp.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= FechaI And mTRABAJADOR.FechaUltimoMov <= FechaF Then
                        FechaI = mTRABAJADOR.FechaUltimoMov
                    End If

                    'Ausentismos del periodo
                    dt = mTRABAJADOR.GetAusentismos
                    Dim ausen As DataRow()
                    If dt IsNot Nothing Then
                        ' One day is counted for each matching row. With no absence table, the
                        ' count stays zero.
                        filtro = "(fecha_ausentismo>=#" & Format(FechaI, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(FechaF, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                        ausen = dt.Select(filtro)
                        DAUS = ausen.Length
                    End If

                    mc.Item("DINCAP").Total = DAUS
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts DIASM as the rows of gdtINCAPACIDADES for the worker with clasificacion M, in the
    ''' same window as c_DINCAP_DiasIncapacidadEGFIN. The count is taken only when PagoVigencia is
    ''' "NO"; otherwise an uncaptured entry keeps its value.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidadFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim mp As CLS_PERIODO = mPERIODO
                Dim mc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim FechaI As Date
                Dim FechaF As Date
                Dim filtro As String = Nothing
                Dim NoDias As Integer = 0

                If mc.Item("DIASM").Capturado = True Then
                    mc.Item("DIASM").Total = mc.Item("DIASM").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            FechaI = mp.FechaCorteInicial
                            FechaF = mp.FechaCorteFinal
                        Else
                            FechaI = mp.FechaInicial
                            FechaF = mp.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= FechaI And mTRABAJADOR.FechaUltimoMov <= FechaF Then
                            FechaI = mTRABAJADOR.FechaUltimoMov
                        End If
                        filtro = "(CLAVE_TRABAJADOR='" + mTRABAJADOR.Clave.Trim + "') and (FECHA>='" &
                            Format(FechaI, "dd/MM/yyyy") + "' and FECHA<='" &
                            Format(FechaF, "dd/MM/yyyy") + "') and (clasificacion ='M')"
                        NoDias = gdtINCAPACIDADES.Select(filtro).Length

                        ' Payroll type "1" caps the count at 6, so eight rows give 6.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And NoDias > 6 Then
                            NoDias = 6
                        End If

                        mc.Item("DIASM").Cap1 = NoDias
                        mc.Item("DIASM").Total = NoDias
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidadFIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same as c_DIASM_DiasIncapacidadMaternidadFIN, but with clasificacion T, filling DIAST, and
    ''' with the same cap of 6 for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRTFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                Dim mp As CLS_PERIODO = mPERIODO
                Dim mc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim FechaI As Date
                Dim FechaF As Date
                Dim filtro As String = Nothing
                Dim NoDias As Integer = 0

                If mc.Item("DIAST").Capturado = True Then
                    mc.Item("DIAST").Total = mc.Item("DIAST").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then

                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            FechaI = mp.FechaCorteInicial
                            FechaF = mp.FechaCorteFinal
                        Else
                            FechaI = mp.FechaInicial
                            FechaF = mp.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= FechaI And mTRABAJADOR.FechaUltimoMov <= FechaF Then
                            FechaI = mTRABAJADOR.FechaUltimoMov
                        End If
                        filtro = "(CLAVE_TRABAJADOR='" + mTRABAJADOR.Clave.Trim + "') and (FECHA>='" &
                            Format(FechaI, "dd/MM/yyyy") + "' and FECHA<='" &
                            Format(FechaF, "dd/MM/yyyy") + "') and (clasificacion ='T')"
                        NoDias = gdtINCAPACIDADES.Select(filtro).Length

                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And NoDias > 6 Then
                            NoDias = 6
                        End If

                        mc.Item("DIAST").Cap1 = NoDias
                        mc.Item("DIAST").Total = NoDias

                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRTFIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts DIASF from every row of gdtFALTAS for the worker in the window, whatever its type,
    ''' when PagoVigencia is "NO". The window follows gPARAMS02.TipoCorteAusentismo rather than the
    ''' incapacity setting, and payroll type "1" caps the count at 6.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                Dim mp As CLS_PERIODO = mPERIODO
                Dim mc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim FechaI As Date
                Dim FechaF As Date
                Dim filtro As String = Nothing
                Dim NoDias As Integer = 0

                If mc.Item("DIASF").Capturado = True Then
                    mc.Item("DIASF").Total = mc.Item("DIASF").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FechaI = mp.FechaCorteInicial
                            FechaF = mp.FechaCorteFinal
                        Else
                            FechaI = mp.FechaInicial
                            FechaF = mp.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= FechaI And mTRABAJADOR.FechaUltimoMov <= FechaF Then
                            FechaI = mTRABAJADOR.FechaUltimoMov
                        End If
                        filtro = "(cve146='" + mTRABAJADOR.Clave.Trim + "') and (fha194>='" &
                            Format(FechaI, "dd/MM/yyyy") + "' and fha194<='" &
                            Format(FechaF, "dd/MM/yyyy") + "')"
                        NoDias = gdtFALTAS.Select(filtro).Length
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And NoDias > 6 Then
                            NoDias = 6
                        End If

                        mc.Item("DIASF").Cap1 = NoDias
                        mc.Item("DIASF").Total = NoDias
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Alternative DVIG computation. A nonzero Cap1 or a captured flag takes Cap1; otherwise DVIG
    ''' is DiasTrabajados less DVAC, floored at zero. The exception is gPARAMS02.PagoConfianza with
    ''' a worker type other than "SA" and a month-end period: there, a period of at least 15 days
    ''' and more than 15 days worked pays 15 less DVAC.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim c As Integer
        Try
            With mTRABAJADOR
                Dim mp As CLS_PERIODO = mPERIODO
                Dim mc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                'Si esta capturado
                If mc.Item("DVIG").Cap1 <> 0 Or mc.Item("DVIG").Capturado = True Then
                    mc.Item("DVIG").Total = mc.Item("DVIG").Cap1
                    'Calcula los dias del periodo
                Else
                    If gPARAMS02.PagoConfianza = True Then

                        'INICIO DE APLICACION DE PROPORCION
                        'QUINCENAL - 1 SUELDO MENSUAL 
                        If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mp.IsMesFin = True Then
                            ' With 16 days worked, a 16-day period and 2 vacation days, DVIG is 15
                            ' - 2 = 13 instead of 14.
                            If mp.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                mc.Item("DVIG").Total = 15 - mc.Item("DVAC").Total
                            Else
                                mc.Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - mc.Item("DVAC").Total
                            End If
                        Else
                            'SI ES SEMANAL SE PONE DIAS NORMALES
                            mc.Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - mc.Item("DVAC").Total
                        End If

                    Else
                        mc.Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - mc.Item("DVAC").Total
                    End If
                End If
                If mc.Item("DVIG").Total < 0 Then
                    mc.Item("DVIG").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut-off dates into
    ''' DAUS, and subtracts them from DVIG, floored at zero. DVIG must therefore be computed before
    ''' this runs; with no absence table, DAUS keeps its Integer default of zero.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim mc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, mp As CLS_PERIODO = mPERIODO
                Dim Mes As Integer, Anio As Integer
                Dim FechaI As Date, FechaF As Date
                Dim dt As DataTable
                Dim filtro As String
                Dim DAUS As Integer

                Mes = mp.FechaCorteFinal.Month.ToString - 1
                Anio = mp.FechaCorteFinal.Year.ToString

                If Mes <= 0 Then
                    Mes = 12
                    Anio = Anio - 1
                End If

                FechaI = "23/" & Mes & "/" & Anio
                FechaF = "22/" & mp.FechaCorteFinal.Month.ToString & "/" & mp.FechaCorteFinal.Year.ToString

                'Ausentismos del periodo
                dt = mTRABAJADOR.GetAusentismos
                Dim ausen As DataRow()
                If dt IsNot Nothing Then
                    filtro = "(fecha_ausentismo>=#" & Format(mp.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mp.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                    ausen = dt.Select(filtro)
                    DAUS = ausen.Length
                End If

                mc.Item("DAUS").Total = 0
                mc.Item("DAUS").Total = DAUS
                ' DVIG is reduced in place, so 13 with 2 absences becomes 11, and each further
                ' call subtracts again.
                mc.Item("DVIG").Total -= mc.Item("DAUS").Total
                If mc.Item("DVIG").Total < 0 Then
                    mc.Item("DVIG").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rounds the net pay PERC - DEDU to a whole amount and books the difference as REDO, which is
    ''' added to DEDU so that PERC - DEDU again equals the rounded net. With 1234.56, the net
    ''' becomes 1235, REDO is -0.44 and DEDU falls by 0.44. Math.Round sends halves to even, so
    ''' 1234.50 gives 1234 and REDO 0.50.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                Dim NetoNomina As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim Redondeo As Double = .Item("TOTA").Total - NetoNomina
                Redondeo = Math.Round(Redondeo, 2)
                .Item("REDO").Total = Redondeo
                .Item("TOTA").Total = NetoNomina
                .Item("DEDU").Total += .Item("REDO").Total
            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Delegates the exempt split of the termination concepts to
    ''' MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_. ProcesarCalculoFiniquito calls it right after keys
    ''' 32, 32A, 32B and 33 are computed.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the whole settlement for one worker over shared collections, so the order of the calls
    ''' is what carries values from one formula to the next. Day counters come first, then earnings,
    ''' the general percepciones and ajustes, and the PERC, EXEN and PGR1 totals. Deductions, tax
    ''' steps and provisions follow, and PERC and DEDU are totaled again at the end. LiqPrestamos is
    ''' passed only to fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mFINIQUITO As CLS_FINIQUITO,
                                        ByVal LiqPrestamos As Boolean)

        Dim c As Integer
        Try

            ' The absence counters fill DIASF, DINCAP, DIASM and DIAST first, because
            ' c_DVIG_DiasTrabajadosFIN and c_DNOM_DiasDeNominaFIN below subtract or sum them.
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASM_DiasIncapacidadMaternidadFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIAST_DiasIncapacidadRTFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DMAT_DiasMatrimonio(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDEF_DiasDefunsion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' DVIG is computed before DNOM, because the DNOM formula copies a captured DVIG.
            c_DVIG_DiasTrabajadosFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNominaFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' SEPD is recomputed only for a period whose category is SEMANAL.
            If mPERIODO.Categoria.Trim = "SEMANAL" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            ' The inherited earnings formula receives the mode argument "F", as do
            ' p_42_FondoAhorro and the two fnAplica methods further down.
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
            p_02S_PermisoDefunsion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'INICIA FINIQUITOS
            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_20A_VacacionesProporcion must stay before p_21_PRIMA_VACACIONAL_FIN_, since it
            ' rewrites DVAC and may flag key 21 captured with the vacation days.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            'Finiquitos
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Keys 32, 32A, 32B and 33 are computed before c_EXENTOS_INDEMNIZACION_, so it sees
            ' their totals.
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_42_FondoAhorro runs before the two fund payouts because both add the key 42 total.
            ' The order between them matters as well, since EX44 is assigned by the first and
            ' added to by the second.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            '-------------------------------------------------------------------------------
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            '-------------------------------------------------------------------------------

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC, EXEN and PGR1 are totaled here, after every earning has made its PGR1
            ' contribution, and before the tax step that follows.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '-------------------------------------------------------------------------------

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' The settlement's AplicaPagoSubs flag is passed on to the tax step.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Adecuacion 20 de Marzo 2015 - cambio para INFONAVIT Opcion 5
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                ' Deduction 56 is computed only when DVIG is positive; otherwise this method is
                ' not called.
                d_56_CreditoInfonavitFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Adecuacion 20 de Marzo 2015 - cambio para INFONAVIT Opcion 5
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                ' Key 66 reads the 56 total, so it stays after d_56_CreditoInfonavitFIN and under
                ' the same DVIG guard.
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            '******FEBRERO 2013******
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '-------------------------------------------------------------------------------
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The provisions run after all deductions. PERC and DEDU are then totaled a second
            ' time, so that the final figures include everything written above.
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '-----------------------------------
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '-------------------------------------------------------------------------------


        Catch ex As Exception
            ' The methods in this file catch their own errors, so a failing concept shows a
            ' message and the sequence continues. Errors that escape them end the run here and
            ' are passed on, so the half-computed settlement is not stored.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            Throw
        End Try

    End Sub

End Class
