' Calculates the concept amounts of a termination payroll run. Each method reads captured inputs
' (Capturado, Cap1, Cap2, Cap3), worker and period data and the global gPARAMS02 parameters, then
' writes Total, Exento and Gravado on entries of one concept collection keyed by strings such as
' "10", "EX10" or "PGR1". That collection is the shared state: several methods add their taxable
' remainder into PGR1, copy amounts into other keys (41A into 53E, 41C into 40B, 20A days into
' DVAC and 21) or read totals left by earlier steps (DVIG, DNOM, 45, 42). ProcesarCalculoFiniquito
' fixes the order: day counters, then perceptions, then the PERC, EXEN and PGR1 aggregates, then
' tax and other deductions, provisions and a final re-aggregation. Every method catches its own
' exceptions and shows them in a MessageBox, leaving whatever it already wrote in place so the run
' goes on to later steps.
Imports MinetraLogic.v5
Imports MinetraCore.v5

Imports LORVAVEX.OPERACION.EXPRESIONES.CLS_SINT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Adds to CLS_CRYSTAL_CUN2_029 the calculations whose names end in FIN and the ordered run that
''' applies them. None of these functions returns a value; all results are written into the
''' collections passed in.
''' </summary>
Public Class CLS_CRYSTAL_CUN2_029_fin : Inherits CLS_CRYSTAL_CUN2_029


    Dim OPERACION As String
    ''' <summary>
    ''' Computes concepts 10, 11, 17 and 18 from captured hours or amounts and splits 10, 17 and 18
    ''' between Exento and Gravado against one shared limit. The exempt part of each is also written
    ''' to EX10, EX17 and EX18. The checks for 17 and 18 subtract the exempt amounts already
    ''' granted, so 10 must be settled before 17, and 17 before 18. Only 10, 11 and EX10 are zeroed
    ''' at entry.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim uTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' Picks a multiplier of 1 or 2 for the exempt limit from concept 10's Cap1: Cap1
                ' of 8 gives 1, and Cap1 of 10 gives 2. It is read from concept 10 even when 17 or
                ' 18 use it. If 10 was not captured, Cap1 is 0, which gives 1.
                Dim dbCapaux As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado = True Then

                    ' Cap1 holds hours and Cap2 a direct amount; exactly one must be nonzero,
                    ' otherwise Total stays at the 0 set above. Example: SueldoDiario 400 and Cap1
                    ' 3 give 400/8 = 50 per hour, times 2, times 3 = 300.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = (uTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If


                    Dim dbLimHorasExtras As Double
                    ' The limit is five days of either UMA_Diario or SalarioMinimoDf, chosen by
                    ' the concept's Exento_UMA flag, times the multiplier. Example:
                    ' SalarioMinimoDf 200 and a multiplier of 1 give 1000.
                    dbLimHorasExtras = (IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * dbCapaux


                    ' A worker whose daily salary is at or below SalarioMinimoDf gets the whole
                    ' amount in Exento and nothing in Gravado. In that case nothing is added to
                    ' PGR1.
                    If uTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ' When half the amount fits under the limit, half goes to Exento and the other
                    ' half is added to PGR1. Example: Total 300 and limit 1000 give 150 exempt and
                    ' 150 added to PGR1.
                    ElseIf .Item("10").Total / 2 <= dbLimHorasExtras Then
                        .Item("EX10").Total = (.Item("10").Total / 2)
                        .Item("PGR1").Total += (.Item("10").Total / 2)
                        .Item("10").Exento = (.Item("10").Total / 2)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Half the amount is over the limit, so Exento is capped at the limit and
                        ' the whole remainder is added to PGR1. Example: Total 2400 and limit 1000
                        ' give Exento 1000 and Gravado 1400.
                        .Item("EX10").Total = dbLimHorasExtras
                        .Item("PGR1").Total += (.Item("10").Total - dbLimHorasExtras)
                        .Item("10").Exento = dbLimHorasExtras
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If
                End If

                ' Concept 11 has no exempt share: it uses a rate of three times the hourly wage
                ' and is added to PGR1 in full. Example: SueldoDiario 400 and Cap1 2 give 50 × 3 ×
                ' 2 = 300.
                If .Item("11").Capturado = True Then
                    .Item("11").Total = (uTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ' Unlike concept 10, concept 17 multiplies Cap1 by the full SueldoDiario, not an
                ' hourly rate. Its Total is not zeroed at entry, so when Cap1 and Cap2 are both
                ' zero, or both nonzero, it keeps the value it already had.
                If .Item("17").Capturado Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = uTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    Dim dbLimHorasExtras As Double = (IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * dbCapaux
                    If uTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    ElseIf (.Item("17").Total / 2) + .Item("EX10").Total <= dbLimHorasExtras Then
                        .Item("EX17").Total = (.Item("17").Total / 2)
                        .Item("PGR1").Total += (.Item("17").Total / 2)
                        .Item("17").Exento = (.Item("17").Total / 2)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        .Item("EX17").Total = dbLimHorasExtras - .Item("EX10").Total
                        .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                        .Item("17").Exento = dbLimHorasExtras - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                End If

                ' Concept 18 follows the same pattern as 17, with SueldoDiario × 2 × Cap1 or the
                ' amount in Cap2. Its share of the limit is what remains after both EX10 and EX17.
                If .Item("18").Capturado = True Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = uTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    Dim dbLimHorasExtras As Double = (IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * dbCapaux
                    If uTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    ElseIf (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= dbLimHorasExtras Then
                        .Item("EX18").Total = (.Item("18").Total / 2)
                        .Item("PGR1").Total += (.Item("18").Total / 2)
                        .Item("18").Exento = (.Item("18").Total / 2)
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' The remaining room is the limit minus EX10 and EX17. Example: limit
                        ' 1000, EX10 400 and EX17 300 leave 300 exempt; the rest of 18's Total is
                        ' added to PGR1.
                        .Item("EX18").Total = dbLimHorasExtras - .Item("EX10").Total - .Item("EX17").Total
                        .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                        .Item("18").Exento = dbLimHorasExtras - .Item("EX10").Total - .Item("EX17").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End If
                End If
            End With
        Catch ex As Exception
            ' The error text is shown and the method returns. Any concept totals assigned before
            ' the failure stay as they are.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 19 as days × SueldoDiario × gPARAMS02.PrimaDominical, capped as exempt at
    ''' one base amount per day. When Cap2 is nonzero it is the day count and no exclusion is
    ''' checked. Otherwise Cap1 is used, but only after the worker passes the exclusion lists and
    ''' rest-day checks.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim uTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                    'Aqui incluí la condición Or .Item("19").Cap2 <> 0 para que pase la primadominical cuando registran dias
                    If .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = .Item("19").Cap2 * uTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim dbLimPrima As Double = (IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        ' Example: 2 days, SueldoDiario 2000 and PrimaDominical 0.25 give 1000.
                        ' With a base of 200, the limit is 200 × 2 = 400, so Exento is 400 and 600
                        ' is added to PGR1. With SueldoDiario 400, Total is 200, which is under
                        ' 400, so all of it is exempt.
                        If .Item("19").Total > (dbLimPrima * .Item("19").Cap2) Then
                            .Item("EX19").Total = (dbLimPrima * .Item("19").Cap2)
                            .Item("PGR1").Total += (.Item("19").Total - (dbLimPrima * .Item("19").Cap2))
                            .Item("19").Exento = ((dbLimPrima) * .Item("19").Cap2)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ' The Cap1 path leaves early, with Capturado set to False and no Total
                    ' written, when the worker's type, department or position is found in the
                    ' matching gPARAMS02 list. InStr does a substring match, so a short key
                    ' matches any list entry that contains it.
                    ElseIf .Item("19").Cap1 <> 0 Then
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, uTRABAJADOR.TipoTrabajador.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, uTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, uTRABAJADOR.ClavePuesto.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        ' A worker whose first or second rest day is "DOMINGO" is excluded the
                        ' same way as the list matches above.
                        If uTRABAJADOR.Descanso1.Trim = "DOMINGO" Or uTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        .Item("19").Total = .Item("19").Cap1 * uTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim dbLimPrima As Double = (IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        If .Item("19").Total > (dbLimPrima * .Item("19").Cap1) Then
                            .Item("EX19").Total = (dbLimPrima * .Item("19").Cap1)
                            .Item("PGR1").Total += (.Item("19").Total - (dbLimPrima * .Item("19").Cap1))
                            .Item("19").Exento = ((dbLimPrima) * .Item("19").Cap1)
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
    ''' Computes concept 20A, the vacation amount, and then records its day count in DVAC and, when
    ''' 21 is empty, in concept 21. A captured 20A uses Cap1 as days × SueldoDiario or Cap2 as an
    ''' amount, and adds it to PGR1. An uncaptured 20A is computed proportionally, or from a factor
    ''' table when ClaveFiniquito is "F09". It must run before p_21_PRIMA_VACACIONAL_FIN_, which
    ''' reads the concept 21 values set here.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim uTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim uFINIQUITO As CLS_FINIQUITO = mFINIQUITO
        With mCONCEPTOS
            Try
                If .Item("20A").Capturado Then

                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * uTRABAJADOR.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else
                    ' Concept 21 is cleared here so that the seeding block at the end of the
                    ' method always copies the newly computed days into it.
                    If uFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False
                        Dim dbAusentismos As Double = 0
                        Dim FechaFin As Date
                        Dim diasMes As Integer
                        ' FechaFin starts as the date fnUltimoAniversario returns for
                        ' FechaIngreso. If FechaBaja falls before that date, FechaFin is moved
                        ' back one year, so the day count always starts on or before the
                        ' termination date.
                        FechaFin = fnUltimoAniversario(uFINIQUITO.FechaIngreso)
                        'Si la fecha de baja es menor a la fecha de fin del último aniversario
                        'se debe sacar antiguedad menos 1 en años.
                        If uFINIQUITO.FechaBaja < FechaFin Then
                            FechaFin = DateAdd(DateInterval.Year, -1, FechaFin)
                        End If
                        ' The day count includes both ends: FechaFin and FechaBaja 99 days apart
                        ' give diasMes = 100.
                        diasMes = DateDiff(DateInterval.Day, FechaFin, uFINIQUITO.FechaBaja) + 1

                        ' vacpropor is the vacation entitlement earned per calendar day. Example:
                        ' PrestacionVacaciones 12 and 100 days give 12/365 × 100 ≈ 3.288 days; at
                        ' SueldoDiario 400 that is about 1315.07.
                        Dim vacpropor As Double = uTRABAJADOR.PrestacionVacaciones / 365
                        Dim numdiasprop As Double
                        Dim totvacprop As Double
                        Dim primaprop As Double
                        numdiasprop = dbAusentismos
                        numdiasprop += vacpropor * diasMes
                        totvacprop = (numdiasprop * uTRABAJADOR.SueldoDiario)
                        primaprop = .Item("20A").Total * (uTRABAJADOR.PrestacionPrimaVacacional / 100)
                        ' Cap1 keeps the fractional day count. That value becomes DVAC and,
                        ' through the seeding block, concept 21's Cap1.
                        .Item("20A").Cap1 = numdiasprop
                        .Item("20A").Total = totvacprop
                        .Item("PGR1").Total += totvacprop
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    ElseIf uFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False

                        Dim nYears As Integer = DateDiff(DateInterval.Day, uFINIQUITO.FechaIngreso, uFINIQUITO.FechaBaja) + 1
                        ' Integer division drops the fraction, so only whole years count. For
                        ' example, 550 days gives 1.507, which becomes 1; 500 days gives 1.37,
                        ' which becomes 1.
                        nYears = nYears \ 365
                        nYears = Convert.ToInt32(Decimal.Truncate(nYears))
                        ' At least one year is always used: 200 days give 200 \ 365 = 0, which is
                        ' raised to 1.
                        nYears = IIf(nYears <= 0, 1, nYears)

                        Dim dbDiasVac As Double = 0
                        ' Only the first row of the returned table is read. A Nothing table leaves
                        ' the day count at 0. A table with no rows fails at Rows(0), and the Catch
                        ' below handles it.
                        Dim dtFactores As DataTable = uFINIQUITO.FactoresDiferentes(uFINIQUITO.ClaveCompania, "SAE", "SA", nYears)
                        If Not dtFactores Is Nothing Then
                            Dim drRow As DataRow = dtFactores.Rows(0)
                            ' A DBNull factor is treated as 0 days.
                            dbDiasVac = IIf(Not IsDBNull(drRow("VACACIONES_DIF")), drRow("VACACIONES_DIF"), 0)
                        End If

                        .Item("20A").Cap1 = dbDiasVac
                        .Item("20A").Total = dbDiasVac * uTRABAJADOR.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    End If
                End If
                ' DVAC receives 20A's Cap1 in every path. In the captured path that is the day
                ' count, or 0 when only an amount was given in Cap2. p_45A_ComplementoVales_FIN_
                ' adds DVAC into its count of days worked.
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1
                ' Concept 21 is seeded with the vacation days only when it has no Cap3, no Cap1
                ' and is not captured. Seeding marks it captured, which sends
                ' p_21_PRIMA_VACACIONAL_FIN_ down its captured branch.
                If mCONCEPTOS.Item("21").Cap3 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                    If mCONCEPTOS.Item("21").Cap1 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Computes concept 20B from a vacation balance in days, paid at SueldoDiario and made fully
    ''' Gravado; nothing is added to PGR1. The balance is Cap1 when captured. Otherwise, only when
    ''' PagaVac is "SI", it is the SALDO of the first gdtVACACIONESSALDOS row for the worker, and
    ''' PRESTACION and DURACION from that row are kept as well.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim uTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim uFINIQUITO As CLS_FINIQUITO = mFINIQUITO
                Dim drVacSaldos() As DataRow
                ' The balance is held as Double; PRESTACION and DURACION are held as Integer, so a
                ' fractional value in them is rounded on assignment.
                Dim dbSaldoVacaciones As Double = 0
                Dim dbPrestacion As Integer = 0
                Dim dbDuracion As Integer = 0
                If .Item("20B").Capturado = True Then
                    dbSaldoVacaciones = .Item("20B").Cap1
                ElseIf uFINIQUITO.PagaVac = "SI" Then 'Solo se toma en cuenta si está parametrizado
                    drVacSaldos = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & uFINIQUITO.ClaveTrabajador & "'")
                    If drVacSaldos.Length > 0 Then
                        ' Only the first matching row is used. If there is no row, all three
                        ' values stay at 0.
                        dbSaldoVacaciones = drVacSaldos(0).Item("SALDO")
                        dbPrestacion = drVacSaldos(0).Item("PRESTACION")
                        dbDuracion = drVacSaldos(0).Item("DURACION")
                        .Item("20B").Cap1 = dbSaldoVacaciones
                        .Item("20B").Cap2 = dbPrestacion
                        .Item("20B").Cap3 = dbDuracion
                    End If
                End If
                ' Cap1, Cap2 and Cap3 are rewritten after the branches, so a captured 20B ends
                ' with Cap2 and Cap3 at 0. When neither branch applies, all three Cap values and
                ' Total become 0.
                .Item("20B").Cap1 = dbSaldoVacaciones
                .Item("20B").Cap2 = dbPrestacion
                .Item("20B").Cap3 = dbDuracion
                .Item("20B").Total = dbSaldoVacaciones * uTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Chooses between the captured and the proportional vacation-premium methods, passing the
    ''' annual collection as their fourth argument. A Capturado flag or a nonzero Cap3 on concept 21
    ''' selects the captured one. Whenever p_20A_VacacionesProporcion has seeded 21 earlier in the
    ''' run, that flag is already set.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim uTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim uPERIODO As CLS_PERIODO = mPERIODO
                Dim uMANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(uTRABAJADOR, uPERIODO, mCONCEPTOS, uMANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(uTRABAJADOR, uPERIODO, mCONCEPTOS, uMANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 30, the year-end bonus, then splits it between Exento and Gravado against a
    ''' limit that is reduced by what EX30 has already exempted this year. When captured, Cap1, or
    ''' else Cap2, is taken as an amount. When not captured, the amount is prorated over the days
    ''' since the later of January 1 and FechaIngreso, or, for "F09", taken from the AGUINALDO_DIF
    ''' factor. This method adds nothing to PGR1.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            With mCONCEPTOS
                Dim uTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then '01/01/2011
                        Dim dtFechaInicio As Date
                        Dim nFaltas As Integer
                        ' Day and month are both 1, so parsing does not depend on date order. The
                        ' year comes from the termination date.
                        dtFechaInicio = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)

                        ' For a worker hired during the termination year, counting starts at
                        ' FechaIngreso instead of January 1.
                        If mFINIQUITO.FechaIngreso >= dtFechaInicio Then
                            dtFechaInicio = mFINIQUITO.FechaIngreso
                        End If
                        Dim dtAusentimos As DataTable
                        Dim sFiltroA As String
                        Dim ndiasausDif As Integer

                        dtAusentimos = uTRABAJADOR.GetAusentismos
                        If Not dtAusentimos Is Nothing Then
                            ' DataTable.Select needs date literals in #MM/dd/yyyy# form, whatever
                            ' the machine's culture. Only rows of types F, P, X and S within the
                            ' counted range are subtracted. Each row counts as one day.
                            sFiltroA = ("(fecha_ausentismo>=#" & Format(dtFechaInicio, "MM/dd/yyyy") & "#) AND " & _
                                                 "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                                 "(tipo_ausentismo IN ('F','P','X','S'))")

                            ndiasausDif = dtAusentimos.Select(sFiltroA).Length
                        End If

                        ' nFaltas first receives the inclusive day span and then has the absence
                        ' rows subtracted. Example: a span of 181 days with 3 absence rows leaves
                        ' 178.
                        nFaltas = DateDiff(DateInterval.Day, dtFechaInicio, mFINIQUITO.FechaBaja) + 1

                        nFaltas = nFaltas - ndiasausDif

                        ' Example: PrestacionAguinaldo 15 and 178 days give 15/365 × 178 ≈ 7.315
                        ' days; at SueldoDiario 400 that is about 2926.03.
                        Dim dbDiasAguinaldo As Double = uTRABAJADOR.PrestacionAguinaldo / 365
                        Dim ndiasprop As Integer = nFaltas
                        Dim totaguiprop As Double = dbDiasAguinaldo * ndiasprop * uTRABAJADOR.SueldoDiario

                        ' Cap3 keeps the counted days and Cap1 the proportional bonus days, so
                        ' both can be read after the run.
                        .Item("30").Cap3 = nFaltas
                        .Item("30").Cap1 = dbDiasAguinaldo * ndiasprop
                        .Item("30").Total = totaguiprop

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        'Sacamos el tiempo y buscamos los días en factores SN

                        Dim nYears As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ' As in the vacation F09 branch, Integer division keeps whole years only
                        ' (550 days becomes 1).
                        nYears = nYears \ 365
                        nYears = Convert.ToInt32(Decimal.Truncate(nYears))
                        nYears = IIf(nYears <= 0, 1, nYears)

                        Dim nFactores As Integer = 0
                        ' The F09 path reads only the first row, like the vacation F09 branch. The
                        ' AGUINALDO_DIF value is stored in an Integer, so a fractional factor is
                        ' rounded to a whole number of days.
                        Dim dtFactores As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", nYears)

                        If Not dtFactores Is Nothing Then
                            Dim drRow As DataRow = dtFactores.Rows(0)
                            nFactores = IIf(Not IsDBNull(drRow("AGUINALDO_DIF")), drRow("AGUINALDO_DIF"), 0)
                        End If

                        .Item("30").Cap1 = nFactores
                        .Item("30").Total = nFactores * uTRABAJADOR.SueldoDiario
                    End If
                End If

                ' The annual limit is 30 days of UMA_Diario or SalarioMinimoDf, reduced by EX30's
                ' AcumuladoAnual and never below 0. Example: base 200 gives 6000; with 1000
                ' already exempted, 5000 remains.
                Dim CAUT As Double = IIf(.Item("30").Exento_UMA, (gPARAMS02.UMA_Diario * 30), (gPARAMS02.SalarioMinimoDf * 30))
                CAUT -= mANUALES.Item("EX30").AcumuladoAnual
                CAUT = IIf(CAUT < 0, 0, CAUT)

                ' With 5000 remaining and a Total of 7000, Exento is 5000 and Gravado is 2000. A
                ' Total of 4000 would be exempt in full.
                If .Item("30").Total > CAUT And CAUT > 0 Then
                    .Item("EX30").Total = CAUT
                    .Item("30").Exento = CAUT
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total <= CAUT And CAUT > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf CAUT = 0 Then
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
    ''' Computes concept 32's Total and, where derived, Cap1 as a day count. A captured entry, for
    ''' any key other than "F05", uses Cap1 days × SueldoDiario, or else Cap2 or Cap3 as an amount.
    ''' An uncaptured entry uses the first nonzero of AntiguedadMonto, IndemnizacionMeses,
    ''' IndeminizacionDias and AntiguedadDias from the CLS_FINIQUITO. Exento and Gravado are not set
    ''' here.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")
                If .Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' A direct amount is turned back into days. Example: AntiguedadMonto 12000 at
                    ' SueldoDiario 400 gives Cap1 = 30.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months count as 30 days each: 3 months at 400 give Cap1 90 and Total
                        ' 36000.
                        .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf mFINIQUITO.ClaveFiniquito = "F05" Then '01/01/2011
                    ' For "F05", concept 32's own Cap3 replaces SueldoDiario as the daily rate,
                    ' whether the entry is captured or not. Example: 90 days with Cap3 350 give
                    ' 31500.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * .Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * .Cap3
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 32A from a year count (ndias) and sets it fully Gravado; nothing is added
    ''' to PGR1. A captured entry takes the years from Cap1 and the Total from Cap2. Otherwise the
    ''' years come from AntiguedadDias / 365, rounded up when the fraction is at least 0.49 and left
    ''' fractional below that. The day-based recalculation below applies to key "F03" or an
    ''' Antiguedad of at least 15, and it overrides a captured Total as well.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            Dim Umasmin As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim ndias As Double

            If mCONCEPTOS.Item("32A").Capturado = True Then
                ndias = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                ndias = mFINIQUITO.AntiguedadDias
                ndias = ndias / 365

                ' Example: 2025 days give 5.548, whose fraction 0.548 is at least 0.49, so the
                ' count becomes 6. 1900 days give 5.205, which is kept as 5.205.
                If ndias - Convert.ToDouble(Decimal.Truncate(ndias)) >= 0.49 Then
                    ndias = Decimal.Truncate(ndias) + 1
                Else
                    ndias = mFINIQUITO.AntiguedadDias / 365
                End If
            End If

            ' With zero or negative years nothing is recalculated, and Total keeps the captured
            ' Cap2 or its earlier value.
            If ndias > 0 Then

                If mFINIQUITO.ClaveFiniquito = "F03" Then ' 01/01/2011
                    ' Cap1 becomes years × Antiguedad × 365 and Total becomes that number times
                    ' SueldoDiario. Example: ndias 2 and Antiguedad 3 give Cap1 2190. The next
                    ' block uses the same formula, so meeting both conditions gives the same
                    ' result.
                    mCONCEPTOS.Item("32A").Cap1 = ndias * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If

                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = ndias * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If

            End If

            ' Exento is forced to 0 here, so all of 32A, captured or derived, ends up in Gravado.
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 32B is only ever set from a captured Cap1. When it is not captured, its Total is
    ''' left unchanged.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Computes concept 33 with a daily rate capped at twice the base (UMA_Diario when AplicaUma is
    ''' "SI", otherwise SalarioMinimoDf). A captured Cap1 is a day count at that rate, and Cap2 a
    ''' direct amount. When not captured, it is computed only for key "F03" or an Antiguedad of at
    ''' least 15, as rate × PrimaAntiguedad × rounded years. In any other case, Total is left
    ''' unchanged.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            Dim Umasmin2 As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS
                If .Item("33").Capturado = True Then
                    If .Item("33").Cap1 <> 0 Then
                        ' Example: base 200 makes the cap 400. With SueldoDiario 500, the rate is
                        ' 400, and Cap1 12 gives 4800.
                        If mTRABAJADOR.SueldoDiario > (Umasmin2 * 2) Then
                            .Item("33").Total = .Item("33").Cap1 * (Umasmin2 * 2)
                        Else
                            .Item("33").Total = .Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf .Item("33").Cap2 <> 0 Then
                        .Item("33").Total = .Item("33").Cap2
                    Else
                        .Item("33").Total = 0
                    End If
                Else
                    Dim dbAnt As Double
                    If mFINIQUITO.ClaveFiniquito = "F03" Then '01/01/2011
                        dbAnt = mFINIQUITO.Antiguedad
                        ' Years round up when the fraction is at least 0.49 and are truncated
                        ' otherwise: 7.6 becomes 8 and 7.3 becomes 7.
                        If dbAnt - Convert.ToDouble(Decimal.Truncate(dbAnt)) >= 0.49 Then
                            dbAnt = Decimal.Truncate(dbAnt) + 1
                        Else
                            dbAnt = Decimal.Truncate(dbAnt)
                        End If
                        If mTRABAJADOR.SueldoDiario > (Umasmin2 * 2) Then
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            ' Example: a rate of 400, PrimaAntiguedad 12 and 8 years give 38400.
                            ' Cap1 holds the PrimaAntiguedad value, not a day count.
                            .Item("33").Total = (Umasmin2 * 2) * mFINIQUITO.PrimaAntiguedad * dbAnt
                        Else
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * dbAnt
                        End If
                    End If
                    ' This repeats the F03 calculation for long-service workers. When both
                    ' conditions hold, the result is the same.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        dbAnt = mFINIQUITO.Antiguedad
                        If dbAnt - Convert.ToDouble(Decimal.Truncate(dbAnt)) >= 0.49 Then
                            dbAnt = Decimal.Truncate(dbAnt) + 1
                        Else
                            dbAnt = Decimal.Truncate(dbAnt)
                        End If
                        If mTRABAJADOR.SueldoDiario > (Umasmin2 * 2) Then
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = (Umasmin2 * 2) * mFINIQUITO.PrimaAntiguedad * dbAnt
                        Else
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * dbAnt
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 40B takes a captured Cap1 as its amount. It is then added to PGR1 and made fully
    ''' Gravado whether captured or not. When not captured, the Total it adds is whatever an earlier
    ''' step of the run left in 40B.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado Then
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
    ''' Concept 41A prefers a captured Cap2 amount over Cap1 and copies the result into 53E. Like
    ''' 40B, its current Total always goes to PGR1 in full.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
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
    ''' Concept 41C pays captured Cap1 days at SueldoDiario and copies the result into 40B's Total,
    ''' Exento and Gravado. In ProcesarCalculoFiniquito this runs after
    ''' p_40B_PREMIO_PUNTUALIDAD_A_FIN_, so 40B ends up with this value.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim uTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * uTRABAJADOR.SueldoDiario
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
    ''' Computes concept 44 and sets EX44 to its Exento, which always equals the amount. A captured
    ''' entry uses the first nonzero of Cap1, Cap2 and Cap3. Otherwise the amount is saldo 54 plus
    ''' the current Total of concept 42. Because this assigns EX44 and
    ''' p_44A_LiquidacionFondoAhorroEmpresa adds to it, this method must run first.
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
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    ' If saldo 54 is missing, concept 42's Total is added to whatever Total and
                    ' Exento concept 44 already held.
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
    ''' Computes concept 44A, the same way as concept 44 but from saldo 54A. It adds its Exento to
    ''' EX44 instead of replacing it, so EX44 ends up as the sum of both.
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
                    If Not mSALDOS.Item("54A") Is Nothing Then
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
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim uTRABAJADOR As CLS_TRABAJADORc
        With mCONCEPTOS
            Try
                Dim uPERIODO As CLS_PERIODO = mPERIODO
                uTRABAJADOR = mTRABAJADOR
                Dim uCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                Dim dbVivienda As Double

                CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(uTRABAJADOR.Clave.Trim, uPERIODO.Ejercicio, uPERIODO.MesAcumula)
                CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(uTRABAJADOR.Clave.Trim, uPERIODO.Ejercicio, uPERIODO.MesAcumula)

                Dim dbDNoms As Integer
                ' The day count prefers DNOM whenever it is nonzero and uses DVIG only when DNOM
                ' is 0; both at 0 give 0. Seventh days (SEPD) and pending days (DPEND) are then
                ' added. dbDNoms is an Integer, so fractional totals are rounded.
                If uCONCEPTOS.Item("DVIG").Total <> 0 And uCONCEPTOS.Item("DNOM").Total = 0 Then
                    dbDNoms = uCONCEPTOS.Item("DVIG").Total
                ElseIf uCONCEPTOS.Item("DVIG").Total = 0 And uCONCEPTOS.Item("DNOM").Total <> 0 Then
                    dbDNoms = uCONCEPTOS.Item("DNOM").Total
                ElseIf uCONCEPTOS.Item("DVIG").Total <> 0 And uCONCEPTOS.Item("DNOM").Total <> 0 Then
                    dbDNoms = uCONCEPTOS.Item("DNOM").Total
                End If

                'Agregamos dias septimos y pendientes al calculo de vales

                dbDNoms = dbDNoms + uCONCEPTOS.Item("SEPD").Total + uCONCEPTOS.Item("DPEND").Total

                ' The monthly limit divided by 30 is one base day, so the limit equals base ×
                ' days. Example: base 200 and 15 days give 3000.
                Dim dbVivLimNoGrav As Double = (IIf(uCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30

                dbVivLimNoGrav = (dbVivLimNoGrav / 30) * dbDNoms

                Dim dbVivNG As Double
                Dim dbvali As Double

                Dim dbVVal As Double = 0
                ' Concept 45 is zeroed first, so a failure further down leaves it at 0 instead of
                ' an old amount.
                uCONCEPTOS.Item("45").Total = dbVVal

                ' A captured Cap1 is taken as the amount and made fully exempt, with no limit
                ' applied. The Exento and Gravado split is written on concept 49, not on 45.
                If uCONCEPTOS.Item("45").Capturado Then
                    dbVVal = uCONCEPTOS.Item("45").Cap1
                    uCONCEPTOS.Item("45").Total = dbVVal
                    uCONCEPTOS.Item("49").Total = uCONCEPTOS.Item("45").Total
                    uCONCEPTOS.Item("EX49").Total = dbVVal
                    uCONCEPTOS.Item("49").Exento = dbVVal
                    uCONCEPTOS.Item("49").Gravado = uCONCEPTOS.Item("49").Total - uCONCEPTOS.Item("49").Exento
                Else
                    Dim dbPSal As Double
                    ' Workers whose type starts with "S" use ValesDespensaSp; all others use
                    ' ValesDespensaCp. Example: SueldoDiario 400, 15 days and 0.1 give 600.
                    If (Mid(uTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S") Then
                        dbPSal = gPARAMS02.ValesDespensaSp
                    Else
                        dbPSal = gPARAMS02.ValesDespensaCp
                    End If
                    dbVVal = uTRABAJADOR.SueldoDiario * dbDNoms * dbPSal
                    uCONCEPTOS.Item("45").Total = dbVVal
                    Dim dblNoGravVales As Double

                    ' The exempt part is the smaller of the amount and the limit. Example: 600
                    ' against a limit of 3000 is exempt in full, while 3500 would split into 3000
                    ' exempt and 500 Gravado on concept 49.
                    dblNoGravVales = IIf(uCONCEPTOS.Item("45").Total <= dbVivLimNoGrav, uCONCEPTOS.Item("45").Total, dbVivLimNoGrav)

                    uCONCEPTOS.Item("49").Total = uCONCEPTOS.Item("45").Total
                    uCONCEPTOS.Item("EX49").Total = dblNoGravVales
                    uCONCEPTOS.Item("49").Exento = dblNoGravVales
                    uCONCEPTOS.Item("49").Gravado = uCONCEPTOS.Item("49").Total - uCONCEPTOS.Item("49").Exento
                End If
            Catch ex As Exception
                MessageBox.Show("p_45_ValesDespensa_FIN (" & uTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End With
    End Function


    ''' <summary>
    ''' Computes concept 45A as a monthly amount prorated by days worked in the current period, adds
    ''' it to PGR1 and makes it fully Gravado. The local uCONCEPTOS points to the annual collection
    ''' passed as mANUALES. A non-captured 45A stays at the 0 set at entry.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim uTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim uCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim uPERIODO As CLS_PERIODO = mPERIODO

                .Item("45A").Total = 0

                uTRABAJADOR.LoadKardexBasico()
                Dim dblDiasLaborados As Double
                Dim dblDiasLabAcum As Double
                Dim dblMens As Double
                'CALCULA DIAS DEL MES ACTUAL
                Dim nDiasMes As Double = DateTime.DaysInMonth(Year(uPERIODO.FechaInicial), Month(uPERIODO.FechaInicial))

                'ACTUAL
                dblDiasLaborados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                ' Days worked are DVIG + DVAC + SEPD + DPEND, minus DAUS, plus DIASO. Example: 12
                ' + 3 + 2 + 0 − 1 + 0 = 16.
                dblDiasLaborados = dblDiasLaborados - .Item("DAUS").Total
                dblDiasLaborados = dblDiasLaborados + .Item("DIASO").Total

                'ACUMULADO
                dblDiasLabAcum = uCONCEPTOS.Item("DVIG").AcumuladoMensual + uCONCEPTOS.Item("DVAC").AcumuladoMensual + uCONCEPTOS.Item("SEPD").AcumuladoMensual + uCONCEPTOS.Item("DPEND").AcumuladoMensual
                dblDiasLabAcum = dblDiasLabAcum - uCONCEPTOS.Item("DAUS").AcumuladoMensual
                dblDiasLabAcum = dblDiasLabAcum + uCONCEPTOS.Item("DIASO").AcumuladoMensual

                ' The cap is 30 days of the base, rounded to a whole amount: 207.44 × 30 = 6223.2
                ' becomes 6223.
                Dim nValeLimNoGrav As Double = (IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                nValeLimNoGrav = Math.Round(nValeLimNoGrav, 0)
                If .Item("45A").Capturado Then
                    ' A captured Cap2 is used as is, with no cap. Otherwise Cap1 is prorated: by
                    ' 30 for CategoriaFactor "C" and by the month's days for everyone else.
                    ' Example: 3000 / 31 × 20 ≈ 1935.48.
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        If uTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * dblDiasLaborados
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / nDiasMes) * dblDiasLaborados
                        End If
                        If .Item("45A").Total > nValeLimNoGrav Then
                            .Item("45A").Total = nValeLimNoGrav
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
    ''' Concept 49Y takes the first nonzero captured Cap value. When not captured, it takes saldo 64
    ''' if that exists and otherwise leaves Total unchanged. No Exento or Gravado is set.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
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
                ElseIf Not mSALDOS.Item("64") Is Nothing Then
                    .Total = mSALDOS.Item("64").Saldo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 49Z changes only when captured, using the first nonzero of Cap1, Cap2 and Cap3.
    ''' Otherwise its Total is left as it was.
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
    ''' Delegates the tax calculation to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC, passing the
    ''' subsidy flag through. It is Overridable, so a derived class can replace the calculation. The
    ''' run calls it only after the PERC, EXEN and PGR1 aggregates and the saldo deductions have
    ''' been computed.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal AplicaPagoSubs As Boolean)
        Try
            ' Calculo de ISR (Inciso C)
            ' i.	Las que son por concepto de pago único por una sola vez, tales como prima de antigüedad, riesgos de trabajo,
            ' separación, etc.
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 53 takes a captured Cap1, or else mirrors concept 45 with negatives clamped to 0. It
    ''' must run after p_45_ValesDespensa_FIN has set 45.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado = True Then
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
    ''' Computes concept 54B as saldo 54 plus saldo 54A (0 when missing) plus twice concept 42's
    ''' current Total, minus what 54B has already accumulated this year. Example: 10000 + 10000 + 2
    ''' × 500 − 2000 = 19000. A captured entry takes the first nonzero Cap instead. If saldo 54 is
    ''' missing, Total is left unchanged even when 54A exists.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim nSN As Double = mANUALES.Item("54B").AcumuladoAnual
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
                    'Recalcular en caso de devolucion parcial, actualmente no prevista
                ElseIf Not mSALDOS.Item("54") Is Nothing Then
                    .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") IsNot Nothing, mSALDOS.Item("54A").Saldo, 0) + (mCONCEPTOS.Item("42").Total * 2) - nSN
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 58 from a captured Cap1 or from company, branch and category rules. It is
    ''' zeroed first, so the early exit for a zero DVIG leaves 0.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim uTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim uMANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim dbLimSindical As Double = (IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                .Item("58").Total = 0

                If .Item("58").Capturado = True Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    If .Item("DVIG").Total = 0 Then
                        Exit Function
                    End If
                    'Aplica cuota sindical
                    If (uTrabajador.CategoriaFactor.Trim = "S") And (gPARAMS02.CuotaSindicalMonto <> 0) And (uTrabajador.ClaveCompania.Trim <> "001" And uTrabajador.ClaveCompania.Trim <> "002" And uTrabajador.ClaveCompania.Trim <> "003" And uTrabajador.ClaveCompania.Trim <> "004" And uTrabajador.ClaveCompania.Trim <> "006" And uTrabajador.ClaveCompania.Trim <> "012" And uTrabajador.ClaveCompania.Trim <> "009") Or (uTrabajador.ClaveCompania.Trim = "005" And uTrabajador.ClaveSucursal.Trim <> "005") Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf uTrabajador.CategoriaFactor.Trim = "S" Then
                        If uTrabajador.ClaveCompania.Trim = "003" Then
                            ' Company "003" charges 3% of the daily salary per payroll day: 400 ×
                            ' 0.03 × 15 = 180.
                            .Item("58").Total = uTrabajador.SueldoDiario * 0.03 * .Item("DNOM").Total
                        End If
                        If uTrabajador.ClaveCompania.Trim = "009" And .Item("DNOM").Total > 0 Then
                            ' Company "009" is charged twice the fixed amount minus what concept
                            ' 58A has accumulated this month, not concept 58.
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - uMANUALES.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For companies "009" or "012", category "S" and at least one DNOM day, concept 58A takes a
    ''' captured Cap1 or tops the month up to 69. Example: 40 already accumulated gives 29. Once 69
    ''' or more has accumulated, Total is left unchanged.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim uMANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim uTrabajador As CLS_TRABAJADORc = mTRABAJADOR

                If (uTrabajador.ClaveCompania.Trim = "009" Or uTrabajador.ClaveCompania.Trim = "012") And uTrabajador.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                    If .Item("58A").Capturado Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        'Solicitaron que se modificara el importe para CROC a $ 69.-
                        If uMANUALES.Item("58A").AcumuladoMensual < 69 Then
                            .Item("58A").Total = 69 - uMANUALES.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 58B follows the same rules as 58A with a monthly target of 5. Example: 2 already
    ''' accumulated gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim uMANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim uTrabajador As CLS_TRABAJADORc = mTRABAJADOR

                If (uTrabajador.ClaveCompania.Trim = "009" Or uTrabajador.ClaveCompania.Trim = "012") And uTrabajador.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                    If .Item("58B").Capturado Then
                        .Item("58B").Total = .Item("58B").Cap1
                    Else
                        If uMANUALES.Item("58B").AcumuladoMensual < 5 Then
                            .Item("58B").Total = 5 - uMANUALES.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 66 only when concept 56 has a nonzero Total, and otherwise sets it to 0. A
    ''' captured entry uses the first nonzero Cap, or 0. Otherwise it tops the bimonthly
    ''' accumulation up to PolizaSeguroInfonavit: a policy of 15 with 10 accumulated gives 5. The
    ''' run also calls it only when DVIG is above 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim uMANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        If uMANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - uMANUALES.Item("66").AcumuladoBimestral
                        Else
                            .Item("66").Total = 0
                        End If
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
    ''' Concept 99 changes only from a captured Cap1.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts incapacity days as the number of absence rows of type 'I' in a date window. The
    ''' window is the period's cut dates when TipoCorteIncapacidades is "A", and its regular dates
    ''' otherwise. When the worker's last movement falls inside the window, counting starts at that
    ''' date. Each row counts once, and a missing table gives 0.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim uTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim uCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim uPERIODO As CLS_PERIODO = mPERIODO
            Dim dbDINCAP As Integer = 0
            With uCONCEPTOS
                If .Item("DINCAP").Capturado = True Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    Dim nFechaInicial As Date
                    Dim nFechaFinal As Date
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        nFechaInicial = uPERIODO.FechaCorteInicial
                        nFechaFinal = uPERIODO.FechaCorteFinal
                    Else
                        nFechaInicial = uPERIODO.FechaInicial
                        nFechaFinal = uPERIODO.FechaFinal
                    End If
                    If uTRABAJADOR.FechaUltimoMov >= nFechaInicial And uTRABAJADOR.FechaUltimoMov <= nFechaFinal Then
                        nFechaInicial = uTRABAJADOR.FechaUltimoMov
                    End If

                    Dim dtAusentimos As DataTable
                    Dim sFiltroA As String

                    dtAusentimos = uTRABAJADOR.GetAusentismos
                    If Not dtAusentimos Is Nothing Then
                        sFiltroA = ("(fecha_ausentismo>=#" & Format(nFechaInicial, "MM/dd/yyyy") & "#) AND " & _
                                             "(fecha_ausentismo<=#" & Format(nFechaFinal, "MM/dd/yyyy") & "#) AND " & _
                                             "(tipo_ausentismo IN ('I'))")

                        dbDINCAP = dtAusentimos.Select(sFiltroA).Length
                    End If


                    .Item("DINCAP").Total = dbDINCAP
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured and PagoVigencia is "NO", DIASF is the number of gdtFALTAS rows whose
    ''' cve146 equals the worker's key. The window dates computed here are not part of that filter.
    ''' For ClaveTipoNomina "1" the count is capped at 6, so 8 rows give 6. With PagoVigencia other
    ''' than "NO", an uncaptured DIASF is left unchanged.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim uTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim uCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim uPERIODO As CLS_PERIODO = mPERIODO
            Dim dbDIASF As Integer = 0
            With uCONCEPTOS
                If .Item("DIASF").Capturado = True Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim sFiltro As String
                        Dim nFechaInicial As Date
                        Dim nFechaFinal As Date
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            nFechaInicial = uPERIODO.FechaCorteInicial
                            nFechaFinal = uPERIODO.FechaCorteFinal
                        Else
                            nFechaInicial = uPERIODO.FechaInicial
                            nFechaFinal = uPERIODO.FechaFinal
                        End If
                        If uTRABAJADOR.FechaUltimoMov >= nFechaInicial And uTRABAJADOR.FechaUltimoMov <= nFechaFinal Then
                            nFechaInicial = uTRABAJADOR.FechaUltimoMov
                        End If
                        'Parche - Tablas que estan sin actualizar (local)
                        sFiltro = ("(cve146='" & uTRABAJADOR.Clave.Trim & "')")
                        dbDIASF = MOD_TABLAS.gdtFALTAS.Select(sFiltro).Length
                        If uTRABAJADOR.ClaveTipoNomina.Trim = "1" And dbDIASF > 6 Then
                            dbDIASF = 6
                        End If
                        .Item("DIASF").Cap1 = dbDIASF
                        .Item("DIASF").Total = dbDIASF
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes DVIG as days worked minus the DVAC already set, clamped at 0. A nonzero Cap1 or a
    ''' Capturado flag overrides this. With PagoConfianza set, a worker of any type other than "SA"
    ''' in a month-end period is limited to 15 days when both the period and the days worked exceed
    ''' those thresholds. Example: 16 days worked, DVAC 3 and a period of 16 days give 12.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim uTRABAJADOR As CLS_TRABAJADORc
        Try
            uTRABAJADOR = mTRABAJADOR
            Dim uPERIODO As CLS_PERIODO = mPERIODO
            Dim uCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With uCONCEPTOS
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                ElseIf gPARAMS02.PagoConfianza Then
                    'SEMANAL
                    If uTRABAJADOR.TipoTrabajador.Trim <> "SA" And uPERIODO.IsMesFin Then
                        If uPERIODO.Dias >= 15 And uTRABAJADOR.DiasTrabajados > 15 Then
                            .Item("DVIG").Total = 15 - .Item("DVAC").Total
                        Else
                            .Item("DVIG").Total = uTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = uTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                    End If
                Else
                    .Item("DVIG").Total = uTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                End If
                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & uTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim uTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR


            Dim uCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim uPERIODO As CLS_PERIODO = mPERIODO
            Dim mes As Integer = CInt(uPERIODO.FechaCorteFinal.Month.ToString) - 1
            Dim ano As Integer = uPERIODO.FechaCorteFinal.Year.ToString

            If mes <= 0 Then
                mes = 12
                ano = ano - 1
            End If

            Dim anterior As Date = New Date(ano, mes, 23)
            Dim actual As Date = New Date(uPERIODO.FechaCorteFinal.Year, uPERIODO.FechaCorteFinal.Month, 22)

            Dim dtAusentimos As DataTable = uTRABAJADOR.GetAusentismos
            Dim sFiltroA As String
            Dim dif As Integer

            If Not dtAusentimos Is Nothing Then

                ' Absences of types F, I, O, P, R, S and PE between the period's cut dates are
                ' counted as one day per row.
                sFiltroA = ("(fecha_ausentismo>=#" & Format(uPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                            "(fecha_ausentismo<=#" & Format(uPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                            "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))")

                dif = dtAusentimos.Select(sFiltroA).Length
            End If


            With uCONCEPTOS
                .Item("DAUS").Total = 0
                ' DAUS is assigned, not added, but DVIG is reduced by it. Running this twice would
                ' subtract the absences twice, so DVIG must be set before this method and only
                ' once. The result is clamped at 0.
                .Item("DAUS").Total = dif
                .Item("DVIG").Total -= .Item("DAUS").Total
                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rounds the net pay to a whole amount and moves the difference into REDO and DEDU, so PERC −
    ''' DEDU still equals TOTA. Example: 10000.60 − 2000.00 = 8000.60 rounds to 8001, REDO is −0.40
    ''' and DEDU becomes 1999.60. Math.Round rounds midpoints to even, so 8000.50 becomes 8000.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                Dim iTOTA As Double
                Dim dRedondeO As Double
                iTOTA = Math.Round(.Item("TOTA").Total, 0)
                dRedondeO = .Item("TOTA").Total - iTOTA
                dRedondeO = Math.Round(dRedondeO, 2)
                .Item("REDO").Total = dRedondeO
                .Item("TOTA").Total = iTOTA
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Wraps EXENTOS_INDEMNIZACION_G_ so its errors are reported under this name. The run calls it
    ''' right after concepts 32, 32A, 32B and 33 are computed.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Runs the whole termination calculation in a fixed order over the shared collections. Day
    ''' counters come first, because later perceptions read DVIG, DNOM, DVAC, DAUS, SEPD and DPEND.
    ''' Perceptions follow, then the PERC, EXEN and PGR1 aggregates, then tax and deductions,
    ''' provisions and a final PERC and DEDU recount. An exception that reaches this Try stops every
    ''' step after the one that raised it.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mFINIQUITO As CLS_FINIQUITO,
                            ByVal LiqPrestamos As Boolean)
        Try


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
            ' 3.- DIAS DE SEPTIMO
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then 'Agregado para incluir el septimo dia en nomina complementaria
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
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Overtime runs before the PGR1 aggregate below, because it adds its taxable parts
            ' into PGR1 directly.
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
            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Proportional vacation runs after the day counters and rewrites DVAC after DVIG has
            ' been computed. It also seeds concept 21, so it must come before the vacation-premium
            ' call two steps later.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The year-end bonus split reads annual EX30 from mANUALES and does not depend on
            ' earlier perceptions.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Runs after all indemnity-related concepts (32, 32A, 32B, 33), because it works on
            ' their computed totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Punctuality 40B runs before 41C, which later overwrites 40B's Total. The PGR1
            ' contribution from 40B is therefore made with the value present at this point.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Concept 42 is computed here, before any step that reads its Total.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Grocery vouchers run before d_53_VALES_DESPENSA_FIN, which copies concept 45, and
            ' before 45A, which reads the DVAC value set by the vacation steps.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Perceptions, exempt and taxable totals are aggregated before the saldo deductions
            ' and the tax calculation so that those steps see the full set of perceptions.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' The subsidy flag comes from the CLS_FINIQUITO record, not from the worker or the
            ' period.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The housing credit and the housing insurance at 1441 are applied only when DVIG is
            ' above 0 at this point, which is after absences have been subtracted.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PIMSP_PROVISION_IMSS_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            c_PINFP_PROVISION_INFONAVIT_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC and DEDU are recomputed after all deductions and provisions, because several of
            ' those steps changed concept totals after the first aggregation.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
