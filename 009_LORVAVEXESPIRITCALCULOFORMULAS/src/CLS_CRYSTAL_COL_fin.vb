' Computes the settlement amounts for a leaving worker by writing Total, Cap1 to Cap3, Exento and
' Gravado into entries of a shared concept collection keyed by code, using rates and exemption
' bases from the global gPARAMS02. ProcesarCalculoFiniquito drives the run in a fixed order: day
' counts first, then earnings, then running totals, then deductions, provisions and final totals.
' Later methods read values that earlier ones left in the same collection. Many earnings methods
' add their taxable share into the PGR1 entry, and exempt shares go into EX-prefixed entries that
' later blocks measure against shared caps. Each method here catches its own exceptions and
' reports them in a message box instead of rethrowing.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Partial Public Class CLS_CRYSTAL_COL_fin
    Inherits CLS_CRYSTAL_COL
    Dim OPERACION As String
    ''' <summary>
    ''' Prices overtime concepts 10 and 11 from hours in Cap1, and concepts 17 and 18 either from
    ''' Cap1 or from a fixed amount in Cap2, then splits each into exempt and taxable parts. The
    ''' order 10, 17, 18 matters: the later blocks subtract EX10 and EX17 from their cap, so the
    ''' exempt shares of the three stay within one limit. Only 10, 11 and EX10 are reset here.
    ''' Concepts 17, 18, EX17 and EX18 keep whatever the collection already held when their block is
    ''' skipped, or when Cap1 and Cap2 are both set or both zero.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR

                ' Inicializando 
                .Item("10").Total = 0
                ' Together with the reset of 10 above, these zero the totals this method owns, so
                ' a rerun over the same collection starts clean. EX10 matters most, because the 17
                ' and 18 blocks read it even when concept 10 is not captured.
                .Item("11").Total = 0
                .Item("EX10").Total = 0


                'Obtengo el sobretiempo doble (primeras 9 hrs)
                Dim cDOBLE As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)

                ' EXENTO is recomputed in each block from that concept's own Exento_UMA flag, as
                ' the chosen daily base times 5 times cDOBLE. cDOBLE is 1 when concept 10's Cap1
                ' is below 9 hours and 2 otherwise, and it is applied to 17 and 18 too. For
                ' example, a base of 200 with Cap1 6 gives 200 × 5 × 1 = 1000.
                Dim EXENTO As Double
                ' SOBRETIEMPO DOBLE
                If .Item("10").Capturado Then

                    ' Cap1 holds hours, priced at twice the hourly wage, which is the daily wage
                    ' over 8. For SueldoDiario 400 and Cap1 6: 400 / 8 × 2 × 6 = 600. When both
                    ' Cap1 and Cap2 are nonzero neither branch runs, and Total stays at the 0 set
                    ' above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = TRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If
                    ' With no hours, Cap2 is taken as a ready-made amount.
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If


                    EXENTO = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * cDOBLE

                    ' There are three cases. A daily wage at or below SalarioMinimoDf makes the
                    ' whole amount exempt and adds nothing to PGR1. Otherwise half is exempt while
                    ' that half fits under EXENTO. Failing that, exactly EXENTO is exempt. Every
                    ' untaxed remainder is added to PGR1. Continuing the example, a Total of 600
                    ' halves to 300, which fits under 1000, so EX10 is 300 and PGR1 rises by 300.
                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ElseIf .Item("10").Total / 2 <= EXENTO Then
                        .Item("EX10").Total = .Item("10").Total / 2
                        .Item("PGR1").Total += .Item("10").Total / 2
                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Half the amount exceeds the cap, so only the cap is exempt and
                        ' everything above it goes to PGR1. A Total of 3000 with EXENTO 1000 gives
                        ' EX10 1000 and adds 2000.
                        .Item("EX10").Total = EXENTO
                        .Item("PGR1").Total += (.Item("10").Total - EXENTO)
                        .Item("10").Exento = EXENTO
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If
                End If


                ' SOBRETIEMPO TRIPLE
                If .Item("11").Capturado Then

                    ' Concept 11 is priced at three times the hourly wage and is fully taxable.
                    ' SueldoDiario 400 with Cap1 2 gives 400 / 8 × 3 × 2 = 300, and all of it is
                    ' added to PGR1.
                    .Item("11").Total = TRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1

                    .Item("PGR1").Total += .Item("11").Total

                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ' HORAS EXTRAS DOBLE (9 PRIMERAS)
                If .Item("17").Capturado Then


                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Unlike concept 10, this multiplies the whole daily wage, not the hourly
                        ' wage, by 2 and by Cap1. SueldoDiario 400 with Cap1 1 gives 800.
                        .Item("17").Total = TRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If



                    ' Same cap formula as concept 10, still scaled by the cDOBLE taken from
                    ' concept 10's Cap1, but using concept 17's own Exento_UMA flag.
                    EXENTO = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * cDOBLE

                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    ElseIf (.Item("17").Total / 2) + .Item("EX10").Total <= EXENTO Then
                        .Item("EX17").Total = .Item("17").Total / 2
                        .Item("PGR1").Total += .Item("17").Total / 2
                        .Item("17").Exento = .Item("17").Total / 2
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Only the room left under the cap after EX10 is exempt. With EXENTO 1000,
                        ' EX10 300 and a Total of 2000, EX17 is 700 and PGR1 grows by 1300.
                        .Item("EX17").Total = EXENTO - .Item("EX10").Total
                        .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total


                        .Item("17").Exento = EXENTO - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                End If


                'HORAS EXTRAS TRIPLE 
                If .Item("18").Capturado Then


                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        ' Priced with the same formula as concept 17: the daily wage times 2 times
                        ' Cap1.
                        .Item("18").Total = TRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    EXENTO = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * cDOBLE

                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    ElseIf (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= EXENTO Then
                        .Item("EX18").Total = .Item("18").Total / 2
                        .Item("PGR1").Total += .Item("18").Total / 2
                        .Item("18").Exento = .Item("18").Total / 2
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' The exempt part is whatever remains of EXENTO after EX10 and EX17, and
                        ' the rest of Total goes to PGR1.
                        .Item("EX18").Total = EXENTO - .Item("EX10").Total - .Item("EX17").Total
                        .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                        .Item("18").Exento = EXENTO - .Item("EX10").Total - .Item("EX17").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End If
                End If


            End With
        Catch ex As Exception
            ' A failure inside any block stops the blocks after it and only shows a message.
            ' Totals set before the failure stay in the collection.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 19 as a count of days times the daily wage times gPARAMS02.PrimaDominical,
    ''' and exempts up to one daily base per day. Cap2 takes priority and skips the eligibility
    ''' checks. Cap1 is used only after the worker passes the type, department, position and
    ''' rest-day checks. When no count is set, or an exclusion applies, Total, EX19, Exento and
    ''' Gravado keep the values already in the collection.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Any nonzero count, or the captured flag alone, lets the method in. With both
                    ' counts at zero, nothing below assigns a value.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then

                        Dim EXENTO As Double

                        'CAPTURADO
                        If .Item("19").Cap2 <> 0 Then
                            ' Example: Cap2 2, SueldoDiario 500 and PrimaDominical 0.25 give 250.
                            ' With a daily base of 200 the exempt limit is 400, so all 250 is
                            ' exempt and nothing goes to PGR1.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            EXENTO = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' The exemption is one daily base per day counted in Cap2, and only
                            ' the excess over that limit is added to PGR1.
                            If .Item("19").Total > EXENTO * .Item("19").Cap2 Then
                                .Item("EX19").Total = EXENTO * .Item("19").Cap2
                                .Item("PGR1").Total += .Item("19").Total - EXENTO * .Item("19").Cap2
                                .Item("19").Exento = EXENTO * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else

                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then

                            ' InStr returns the position of the trimmed worker key inside the
                            ' parameter string, and any position above zero counts as true. The
                            ' key therefore matches as a substring of the list rather than as a
                            ' whole item. A match clears Capturado and leaves the method before
                            ' any amount is computed.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) Then
                                .Item("19").Capturado = False

                                Exit Function
                            End If

                            ' Same substring test, against the list of excluded departments.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) Then
                                .Item("19").Capturado = False

                                Exit Function
                            End If


                            ' Same substring test, against the list of excluded positions.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) Then
                                .Item("19").Capturado = False

                                Exit Function
                            End If


                            ' A worker whose first or second rest day is the literal DOMINGO is
                            ' excluded the same way.
                            If (mTRABAJADOR.Descanso1.Trim = "DOMINGO") Or (mTRABAJADOR.Descanso2.Trim = "DOMINGO") Then
                                .Item("19").Capturado = False

                                Exit Function
                            End If

                            ' Same calculation and split as the Cap2 branch, with Cap1 as the day
                            ' count.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            EXENTO = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > EXENTO * .Item("19").Cap1 Then
                                .Item("EX19").Total = EXENTO * .Item("19").Cap1
                                .Item("PGR1").Total += .Item("19").Total - EXENTO * .Item("19").Cap1
                                .Item("19").Exento = EXENTO * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If


                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 20A and the day count DVAC. It also primes concept 21 so that the later concept
    ''' 21 step takes its captured path with the same day count. A captured 20A is priced from Cap1
    ''' days or taken as the Cap2 amount. Otherwise the days are accrued since the last anniversary
    ''' or, for settlement key F09, looked up in a factor table by whole years of service. 20A has
    ''' no exempt share on any path, though only the captured and non-F09 paths add it to PGR1.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        With mTRABAJADOR
            With mCONCEPTOS
                Try

                    If .Item("20A").Capturado Then
                        If .Item("20A").Cap1 <> 0 Then
                            ' Cap1 counts days at the daily wage. When it is zero, Cap2 is used as
                            ' the amount even if it is also zero.
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("20A").Total = .Item("20A").Cap2
                        End If

                        ' The captured amount is added to PGR1 in full, since 20A has no exempt
                        ' share.
                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    Else
                        ' ClaveFiniquito is trimmed before the comparison, so padded keys still
                        ' select the right branch.
                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                            ' Concept 21 is cleared here so that the copy at the end of this
                            ' method fills it with the freshly computed days.
                            mCONCEPTOS.Item("21").Cap1 = 0
                            mCONCEPTOS.Item("21").Capturado = False

                            Dim DiasVacProp As Double = 0
                            Dim FechaInicioVac As Date
                            ' When FechaBaja is earlier than the date fnUltimoAniversario returns
                            ' for FechaIngreso, the start moves back exactly one year.
                            FechaInicioVac = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                            If mFINIQUITO.FechaBaja < FechaInicioVac Then
                                FechaInicioVac = DateAdd(DateInterval.Year, -1, FechaInicioVac)
                            End If
                            ' Both ends of the span count, hence the + 1.
                            Dim DiasVacAniv As Integer = DateDiff(DateInterval.Day, FechaInicioVac, mFINIQUITO.FechaBaja) + 1
                            ' Days accrue at PrestacionVacaciones / 365 per calendar day. For
                            ' PrestacionVacaciones 12 and a 146-day span: 12 / 365 × 146 = 4.8
                            ' days, which at SueldoDiario 300 is 1440.
                            Dim fVacPorDia As Double = (mTRABAJADOR.PrestacionVacaciones / 365)
                            Dim fPrimaVacacional As Double

                            DiasVacProp += fVacPorDia * DiasVacAniv
                            fPrimaVacacional = DiasVacProp * mTRABAJADOR.SueldoDiario
                            Dim fPrimaVacAcumFin As Double = .Item("20A").Total
                            Dim nPorcPrimaVac As Double = mTRABAJADOR.PrestacionPrimaVacacional / 100

                            ' Cap1 keeps the fractional day count, which the tail of this method
                            ' copies to DVAC and to concept 21.
                            .Item("20A").Cap1 = DiasVacProp
                            .Item("20A").Total = fPrimaVacacional
                            .Item("PGR1").Total += fPrimaVacacional


                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento


                        ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                            mCONCEPTOS.Item("21").Cap1 = 0
                            mCONCEPTOS.Item("21").Capturado = False
                            ' Counts inclusive days of service, which the next lines turn into
                            ' whole years for the factor lookup.
                            Dim nAnios As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                            ' Integer division cuts the quotient: 547 and 548 days both give 1
                            ' year. A result of 0 is raised to 1 before the factor lookup.
                            nAnios \= 365
                            nAnios = Convert.ToInt32(Decimal.Truncate(nAnios))
                            nAnios = IIf(nAnios <= 0, 1, nAnios)

                            Dim DiasVacProp As Double = 0
                            ' FactoresDiferentes is called with the company key, the fixed keys
                            ' SAE and SA, and the year count. Only the first row's VACACIONES_DIF
                            ' column is used, and a DBNull there yields 0 days. A table with no
                            ' rows makes Rows(0) raise, which the Catch reports.
                            Dim tblFactorAcumulado As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", nAnios)
                            If tblFactorAcumulado IsNot Nothing Then
                                Dim drwFactorAcumulado As DataRow = tblFactorAcumulado.Rows(0)
                                DiasVacProp = IIf(Not IsDBNull(drwFactorAcumulado("VACACIONES_DIF")), drwFactorAcumulado("VACACIONES_DIF"), 0)
                            End If

                            .Item("20A").Cap1 = DiasVacProp
                            ' In this branch the amount is not added to PGR1, unlike the other two
                            ' paths.
                            .Item("20A").Total = DiasVacProp * mTRABAJADOR.SueldoDiario


                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                        End If
                    End If


                    ' DVAC takes the day count from whichever branch ran. For a captured
                    ' amount-only entry, it is whatever Cap1 held, possibly 0.
                    mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1

                    ' The copy happens only when concept 21 has no Cap3, no Cap1 and is not
                    ' captured. Both computed branches cleared 21 above, so they copy unless 21's
                    ' Cap3 is set. A captured 20A copies only if 21 was left empty.
                    If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                        If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                            mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                            mCONCEPTOS.Item("21").Capturado = True
                        End If
                    End If

                Catch ex As Exception
                    MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
                End Try
            End With
        End With

    End Function

    ''' <summary>
    ''' Prices concept 20B as a whole number of leftover days times the daily wage, fully taxable,
    ''' without touching PGR1. The day count comes from a captured Cap1. When the settlement's
    ''' PagaVac is SI, it comes instead from the first matching row of the global
    ''' gdtVACACIONESSALDOS table. Otherwise it stays 0, and so does the total.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim rFilas() As DataRow
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim Finiquito As FINIQUITOS.CLS_FINIQUITO = mFINIQUITO


                ' Declared as Integer, so a fractional captured Cap1 or SALDO value is rounded on
                ' assignment, with halves going to the even neighbour (2.5 becomes 2).
                Dim saldo As Integer = 0
                Dim prestacion As Integer = 0
                Dim duracion As Integer = 0


                If .Item("20B").Capturado Then
                    saldo = .Item("20B").Cap1

                ElseIf Finiquito.PagaVac = "SI" Then
                    ' The filter matches CLAVE_TRABAJADOR exactly against the settlement's worker
                    ' key. When several rows match, only the first is used.
                    rFilas = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Finiquito.ClaveTrabajador & "'")
                    If rFilas.Length > 0 Then
                        saldo = rFilas(0).Item("SALDO")
                        prestacion = rFilas(0).Item("PRESTACION")
                        duracion = rFilas(0).Item("DURACION")
                        .Item("20B").Cap1 = saldo
                        .Item("20B").Cap2 = prestacion
                        .Item("20B").Cap3 = duracion
                    End If
                End If
                ' These assignments run on every path. A captured entry therefore ends with Cap2
                ' and Cap3 at 0, and an unmatched lookup leaves all three at 0.
                .Item("20B").Cap1 = saldo
                .Item("20B").Cap2 = prestacion
                .Item("20B").Cap3 = duracion

                ' Example: 6 days at SueldoDiario 300 give 1800, all of it in Gravado.
                .Item("20B").Total = saldo * TRABAJADOR.SueldoDiario

                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses how concept 21 is computed: the captured flag or a nonzero Cap3 selects the captured
    ''' routine, and anything else selects the proportional one. p_20A_VacacionesProporcion runs
    ''' first and may mark 21 captured with its days in Cap1. After it, the proportional routine
    ''' runs only when 21 was left uncaptured with a nonzero Cap1 and no Cap3.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 30 as an amount and splits it against an exemption of 30 daily bases, reduced
    ''' by the exempt share already accumulated in the year. A captured entry takes Cap1 as the
    ''' amount, then Cap2. Otherwise F09 settlements use a factor table by years of service. All
    ''' other settlements accrue PrestacionAguinaldo / 365 per day in the leaving year, less counted
    ''' absences. Nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR


                If .Item("30").Capturado Then
                    ' Here Cap1 is an amount, not a day count as in concept 20A.
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        Dim fInicioAniv As Date

                        ' Starts on 1 January of the year of FechaBaja.
                        fInicioAniv = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)

                        ' Service that began in the leaving year starts the span at the hire date
                        ' instead of 1 January.
                        If mFINIQUITO.FechaIngreso >= fInicioAniv Then
                            fInicioAniv = mFINIQUITO.FechaIngreso
                        End If

                        Dim DiasVacAniv As Integer
                        Dim fAguinaldoPorDia As Double = (TRABAJADOR.PrestacionAguinaldo / 365)
                        Dim nDiasAguinaldo As Double
                        Dim fAguinaldo As Double
                        'DIAS AUSENTISMOS
                        Dim rFilasAusentismo() As DataRow
                        Dim fhAusentismo As String
                        Dim Ausentismos As System.Data.DataTable = TRABAJADOR.GetAusentismos
                        Dim nDiasAusentismos As Integer = 0
                        If Ausentismos IsNot Nothing Then
                            ' Each absence row dated inside the span with type F, P, X or S
                            ' removes one day. With no absence table, nothing is removed.
                            fhAusentismo = "(fecha_ausentismo>=#" & Format(fInicioAniv, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            rFilasAusentismo = Ausentismos.Select(fhAusentismo)
                            nDiasAusentismos = rFilasAusentismo.Length
                        End If

                        ' Example: a worker hired in an earlier year and leaving on day 100 of the
                        ' year, with 5 counted absences, has 100 − 5 = 96 days.
                        ' PrestacionAguinaldo 15 then gives 15 / 365 × 96 ≈ 3.945 days, about
                        ' 1183.56 at SueldoDiario 300.
                        DiasVacAniv = DateDiff(DateInterval.Day, fInicioAniv, mFINIQUITO.FechaBaja) + 1 - nDiasAusentismos

                        nDiasAguinaldo = fAguinaldoPorDia * DiasVacAniv
                        fAguinaldo = nDiasAguinaldo * TRABAJADOR.SueldoDiario

                        .Item("30").Cap1 = fAguinaldoPorDia * DiasVacAniv
                        .Item("30").Total = fAguinaldo
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        Dim nAnios As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ' Same as in p_20A: integer division cuts the quotient, so 548 days gives
                        ' 1 year. The year count never goes below 1.
                        nAnios \= 365
                        nAnios = Convert.ToInt32(Decimal.Truncate(nAnios))
                        nAnios = IIf(nAnios <= 0, 1, nAnios)

                        ' Declared as Integer, so a fractional AGUINALDO_DIF is rounded to a whole
                        ' day count before pricing, unlike the Double used in p_20A.
                        Dim DiasVacProp As Integer = 0
                        ' Same lookup as in p_20A, but reading AGUINALDO_DIF. A table with no rows
                        ' makes Rows(0) raise, and the Catch reports it.
                        Dim tblFactorAcumulado As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", nAnios)

                        If tblFactorAcumulado IsNot Nothing Then
                            Dim drwFactorAcumulado As DataRow = tblFactorAcumulado.Rows(0)
                            DiasVacProp = IIf(Not IsDBNull(drwFactorAcumulado("AGUINALDO_DIF")), drwFactorAcumulado("AGUINALDO_DIF"), 0)
                        End If

                        .Item("30").Cap1 = DiasVacProp
                        .Item("30").Total = DiasVacProp * TRABAJADOR.SueldoDiario
                    End If
                End If

                '* 30 
                Dim EXENTO As Double
                ' The exemption is 30 daily bases (UMA or minimum wage, per the concept's flag),
                ' less what EX30 has already accumulated in the annual collection, floored at 0.
                ' With a base of 200 and 1000 already exempt, 6000 − 1000 = 5000, so a Total of
                ' 3000 is fully exempt.
                EXENTO = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                EXENTO -= mANUALES.Item("EX30").AcumuladoAnual
                EXENTO = IIf(EXENTO < 0, 0, EXENTO)

                ' When Total equals a positive EXENTO exactly, none of the three branches runs,
                ' and EX30, Exento and Gravado keep their previous values.
                If .Item("30").Total > EXENTO And EXENTO > 0 Then
                    .Item("EX30").Total = EXENTO
                    .Item("30").Exento = EXENTO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total < EXENTO And EXENTO > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf EXENTO = 0 Then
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
    ''' Prices concept 32 from captured values or from the settlement's amounts and day counts.
    ''' Captured entries for keys other than F05 take Cap1 days at the daily wage, else Cap2, else
    ''' Cap3 as an amount. Otherwise the first nonzero of AntiguedadMonto, IndemnizacionMeses,
    ''' IndeminizacionDias and AntiguedadDias decides Cap1 and Total, and when all four are zero
    ''' nothing is assigned. ClaveFiniquito is compared untrimmed. No exempt or taxable split is
    ''' made here.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")


                'SI ESTA CAPTURADO
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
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
                    'DE LO CONTRARIO SE CALCULA
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then

                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' Cap1 is back-derived as a day count: an AntiguedadMonto of 9000 at
                            ' SueldoDiario 300 gives 30 days.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' The days are IndemnizacionMeses * 30. For example, 3 months gives 90 days.
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        ' For F05 the daily rate is concept 32's Cap3 instead of the worker's
                        ' wage, so Cap3 must already hold a nonzero rate. For example, 90 days at
                        ' a Cap3 of 250 give 22500.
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
    ''' Prices concept 32A from a year count and the worker's Antiguedad, fully taxable. The year
    ''' count comes from a captured Cap1, with Cap2 as the captured amount. Otherwise it is
    ''' AntiguedadDias / 365, rounded up to the next whole year when its fraction reaches 0.49. The
    ''' priced amount is then set for F03 settlements or workers with Antiguedad of 15 or more,
    ''' replacing any captured Total. When neither holds, Total keeps what it had.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try


            Dim EXENTO As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim nAniosIdem As Double
            If mCONCEPTOS.Item("32A").Capturado Then
                nAniosIdem = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                nAniosIdem = mFINIQUITO.AntiguedadDias

                ' Example: 2010 days give 5.507 years; the fraction 0.507 reaches 0.49, so the
                ' count becomes 6. 2000 days give 5.479; the fraction 0.479 is below 0.49, so the
                ' fractional 5.479 is kept rather than truncated.
                nAniosIdem = nAniosIdem / 365
                If (nAniosIdem - Convert.ToDouble(Decimal.Truncate(nAniosIdem))) >= 0.49 Then
                    nAniosIdem = Decimal.Truncate(nAniosIdem) + 1
                Else
                    nAniosIdem = mFINIQUITO.AntiguedadDias / 365
                End If

            End If

            ' A year count of 0 or less, such as a captured Cap1 of 0, skips pricing and keeps
            ' whatever Total holds, including a captured Cap2.
            If nAniosIdem > 0 Then

                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    ' Cap1 becomes the year count times Antiguedad × 365, and Total is that many
                    ' days at the daily wage. For example, 1 year with Antiguedad 1 and
                    ' SueldoDiario 300 gives Cap1 365 and Total 109500.
                    mCONCEPTOS.Item("32A").Cap1 = nAniosIdem * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                End If

                ' Tested independently of F03, so both conditions may apply; the assigned values
                ' are the same either way.
                If mTRABAJADOR.Antiguedad >= 15 Then


                    mCONCEPTOS.Item("32A").Cap1 = nAniosIdem * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                End If

            End If
            ' Set on every path, including when the year count is 0 or less, so Gravado mirrors
            ' Total.
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies a captured Cap1 into Total for concept 32B. An uncaptured entry is left as it is, and
    ''' no exempt split is made here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Prices concept 33 at a daily rate capped at twice the exemption base. Captured entries use
    ''' Cap1 days at that rate, else Cap2 as an amount, else 0. Uncaptured entries are priced only
    ''' for F03 settlements or workers with Antiguedad of 15 or more, as PrimaAntiguedad days per
    ''' year times the rounded years of the settlement's Antiguedad; otherwise Total keeps what it
    ''' had. The exempt split is left to c_EXENTOS_INDEMNIZACION_, which the pipeline runs next.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim EXENTO As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' The rate is the lower of the daily wage and twice the daily base. With a
                    ' base of 200 the cap is 400, so SueldoDiario 600 is priced at 400 while 350
                    ' stays at 350.
                    If mTRABAJADOR.SueldoDiario > (EXENTO * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (EXENTO * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                Dim nAntig As Double
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    nAntig = mFINIQUITO.Antiguedad
                    ' Years round up to the next whole number at a fraction of 0.49 or more and
                    ' are truncated otherwise, unlike p_32A, which keeps the fraction. So 9.6
                    ' becomes 10 and 9.4 becomes 9.
                    If (nAntig - Convert.ToDouble(Decimal.Truncate(nAntig))) >= 0.49 Then
                        nAntig = Decimal.Truncate(nAntig) + 1
                    Else
                        nAntig = Decimal.Truncate(nAntig)
                    End If

                    If mTRABAJADOR.SueldoDiario > (EXENTO * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Example: base 200, SueldoDiario 600, PrimaAntiguedad 12 and 10 years
                        ' give 400 × 12 × 10 = 48000, and Cap1 records the 12.
                        mCONCEPTOS.Item("33").Total = ((EXENTO * 2) * mFINIQUITO.PrimaAntiguedad) * nAntig
                    Else

                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * nAntig
                    End If
                End If
                ' Checked separately from F03, so an F03 worker with Antiguedad 15 or more repeats
                ' the same calculation. The test reads the worker's Antiguedad, while the rounding
                ' reads the settlement's.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    nAntig = mFINIQUITO.Antiguedad
                    If (nAntig - Convert.ToDouble(Decimal.Truncate(nAntig))) >= 0.49 Then
                        nAntig = Decimal.Truncate(nAntig) + 1
                    Else
                        nAntig = Decimal.Truncate(nAntig)
                    End If

                    If mTRABAJADOR.SueldoDiario > (EXENTO * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((EXENTO * 2) * mFINIQUITO.PrimaAntiguedad) * nAntig
                    Else

                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * nAntig
                    End If

                End If

            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes a captured Cap1 as the total of concept 40B, then adds whatever 40B holds, captured or
    ''' not, to PGR1 as fully taxable. p_41C_PREMIO_ASISTENCIA_CC_FIN_ runs later and can overwrite
    ''' 40B's Total after this addition, and neither method adds that later value to PGR1.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Takes Cap2 as the amount when it is nonzero, else Cap1, and copies it into concept 53E.
    ''' 41A's total is added to PGR1 as fully taxable even when the entry is not captured.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then

                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If

                    ' 53E receives the amount only on the captured path.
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
    ''' A captured Cap1 is a day count priced at the daily wage, and the result is also written into
    ''' concept 40B as fully taxable. For example, 2 days at SueldoDiario 300 put 600 in both 41C
    ''' and 40B. Only 41C's total is added to PGR1 here.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * TRABAJADOR.SueldoDiario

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
    ''' Sets concept 44 as wholly exempt and opens EX44 with that amount. A captured entry takes the
    ''' first nonzero of Cap1, Cap2 and Cap3. Otherwise the total is the saldo 54 balance plus
    ''' concept 42's current total as left by earlier steps. EX44 is assigned, not added to, so this
    ''' must run before p_44A_LiquidacionFondoAhorroEmpresa, which adds its own share.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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

                    .Exento = .Total

                    mCONCEPTOS.Item("EX44").Total = .Exento

                Else
                    ' When the balance is missing, Total and Exento are not reset, so concept 42
                    ' is added on top of whatever they held. For example, a balance of 5000 plus
                    ' concept 42 at 250 gives 5250, all exempt.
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
    ''' Same shape as p_44 for concept 44A, using the saldo 54A balance and also adding concept 42's
    ''' total. It adds its exempt amount to EX44 rather than assigning it, so EX44 ends as the sum
    ''' of both concepts when p_44 runs first.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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

    ''' <summary>
    ''' Prices concept 45 and mirrors it into concept 49 and EX49. A captured Cap1 is the amount and
    ''' is treated as fully exempt in 49. Otherwise the amount is the daily wage times the paid days
    ''' times a rate chosen by worker type, with the exempt part capped at 30 daily bases. The day
    ''' count prefers DNOM over DVIG, then adds SEPD and DPEND.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            Dim dFechaVigente As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
            Dim dFechaVigenteAct As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
            Dim eEXENTO As Double = 0

            Dim TotalDiasVale As Integer

            ' When DNOM is set it wins, and DVIG is used only when DNOM is 0. With both at 0, none
            ' of these branches runs and the count starts at 0.
            If (mCONCEPTOS.Item("DVIG").Total <> 0) And (mCONCEPTOS.Item("DNOM").Total = 0) Then
                TotalDiasVale = mCONCEPTOS.Item("DVIG").Total
            ElseIf (mCONCEPTOS.Item("DVIG").Total = 0) And (mCONCEPTOS.Item("DNOM").Total <> 0) Then
                TotalDiasVale = mCONCEPTOS.Item("DNOM").Total
            ElseIf (mCONCEPTOS.Item("DVIG").Total <> 0) And (mCONCEPTOS.Item("DNOM").Total <> 0) Then
                TotalDiasVale = mCONCEPTOS.Item("DNOM").Total
            End If

            ' SEPD and DPEND are added on top of the chosen base count: DNOM 15, SEPD 0 and DPEND
            ' 2 give 17.
            TotalDiasVale = TotalDiasVale + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total

            Dim EXENTO As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
            Dim TOTAL As Double = 0
            ' Zeroed first, so a failure in the lines below leaves 0 rather than an earlier total.
            mCONCEPTOS.Item("45").Total = TOTAL

            If mCONCEPTOS.Item("45").Capturado Then
                TOTAL = mCONCEPTOS.Item("45").Cap1
                mCONCEPTOS.Item("45").Total = TOTAL

                ' In the captured path, 45 itself gets no Exento or Gravado, and the whole
                ' captured amount is treated as exempt in 49 and EX49.
                mCONCEPTOS.Item("49").Total = mCONCEPTOS.Item("45").Total
                mCONCEPTOS.Item("EX49").Total = TOTAL
                mCONCEPTOS.Item("49").Exento = TOTAL
                mCONCEPTOS.Item("49").Gravado = mCONCEPTOS.Item("49").Total - mCONCEPTOS.Item("EX49").Total

            Else
                Dim nMontoVales As Double
                ' A trimmed worker type starting with S selects ValesDespensaSp; any other type
                ' selects ValesDespensaCp.
                If Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    nMontoVales = gPARAMS02.ValesDespensaSp
                Else
                    nMontoVales = gPARAMS02.ValesDespensaCp
                End If
                ' Example: SueldoDiario 300, 15 days and a rate of 0.1 give 450. With a base of
                ' 200 the cap is 6000, so all 450 is exempt.
                TOTAL = TRABAJADOR.SueldoDiario * CDbl(TotalDiasVale) * nMontoVales
                mCONCEPTOS.Item("45").Total = TOTAL

                ' The exempt amount is the lower of the total and the cap. The same split is
                ' written to 45 and 49 so the two concepts agree.
                eEXENTO = IIf(CDbl(mCONCEPTOS.Item("45").Total) <= EXENTO, CDbl(mCONCEPTOS.Item("45").Total), EXENTO)

                mCONCEPTOS.Item("49").Total = mCONCEPTOS.Item("45").Total
                mCONCEPTOS.Item("EX49").Total = eEXENTO
                mCONCEPTOS.Item("49").Exento = eEXENTO
                mCONCEPTOS.Item("49").Gravado = mCONCEPTOS.Item("49").Total - mCONCEPTOS.Item("49").Exento

                mCONCEPTOS.Item("45").Exento = eEXENTO
                mCONCEPTOS.Item("45").Gravado = CDbl(mCONCEPTOS.Item("45").Total) - eEXENTO

            End If
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices concept 45A only when it is captured. A nonzero Cap2 is taken as the amount.
    ''' Otherwise Cap1 is treated as a monthly amount spread over 30 days, scaled by this
    ''' settlement's paid days, then capped at 30 daily bases rounded to a whole unit. The result is
    ''' added to PGR1 and is fully taxable. Uncaptured entries end with a Total of 0.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim PERIODO As CLS_PERIODO = mPERIODO

                .Item("45A").Total = 0
                TRABAJADOR.LoadKardexBasico()
                Dim nDiasMes As Double = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

                ' Paid days are DVIG + DVAC + SEPD + DPEND − DAUS + DIASO, all read from the
                ' current collection, so the day steps must have run first.
                Dim DiasPagoQuincenalesFin As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                DiasPagoQuincenalesFin -= .Item("DAUS").Total
                DiasPagoQuincenalesFin += .Item("DIASO").Total

                Dim DiasPagoQuincenalesFinAcumulado As Double = ANUALES.Item("DVIG").AcumuladoMensual + ANUALES.Item("DVAC").AcumuladoMensual + ANUALES.Item("SEPD").AcumuladoMensual + ANUALES.Item("DPEND").AcumuladoMensual
                DiasPagoQuincenalesFinAcumulado -= ANUALES.Item("DAUS").AcumuladoMensual
                DiasPagoQuincenalesFinAcumulado += ANUALES.Item("DIASO").AcumuladoMensual




                Dim Exento_Anual As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                ' Math.Round with no mode rounds halves to the even neighbour, so 6000.5 becomes
                ' 6000.
                Exento_Anual = Math.Round(Exento_Anual, 0)

                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Example: a Cap1 of 900 over 30 days is 30 per day, so 15 paid days give
                        ' 450, which stays under a cap of 6000 (base 200 × 30). A Cap2 amount is
                        ' not capped.
                        .Item("45A").Total = (.Item("45A").Cap1 / 30) * DiasPagoQuincenalesFin
                        If .Item("45A").Total > Exento_Anual Then .Item("45A").Total = Exento_Anual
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
    ''' A captured entry takes the first nonzero of Cap1, Cap2 and Cap3. Otherwise the saldo 64
    ''' balance becomes the total when present; when it is missing, Total keeps its prior value. No
    ''' exempt split is made.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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

                Else
                    If Not mSALDOS.Item("64") Is Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured entry is priced, taking the first nonzero of Cap1, Cap2 and Cap3. Uncaptured
    ''' entries keep their prior total.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
    ''' Overridable so a derived class can replace this step. This version passes everything,
    ''' including the AplicaPagoSubs flag, to CalculaISRFiniquitoIncisoC.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            Call CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 53 takes a captured Cap1, or else repeats earning 45's total, never below 0. It
    ''' must run after p_45_ValesDespensa_FIN to see that total.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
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
    ''' Computes the total as the saldo 54 and saldo 54A balances plus twice concept 42's current
    ''' total, less the amount already accumulated in the year for 54B. Example: 5000 + 5000 + 2 ×
    ''' 250 − 1000 = 9500. The computed path runs only when the saldo 54 balance exists; otherwise
    ''' an uncaptured entry keeps its total.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim nNoExento As Double = 0
            nNoExento = mANUALES.Item("54B").AcumuladoAnual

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
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + ((mCONCEPTOS.Item("42").Total) * 2) - nNoExento
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets deduction 58, then takes a captured Cap1. Otherwise, when DVIG is nonzero, it takes
    ''' either the fixed gPARAMS02.CuotaSindicalMonto or 3% of the daily wage per net day.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim EXENTO As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    .Item("58").Total = 0
                    If .Item("58").Capturado Then
                        .Item("58").Total = .Item("58").Cap1
                    ElseIf .Item("DVIG").Total <> 0 Then

                        ' And binds tighter than Or in VB, so this reads as (category S, a nonzero
                        ' fixed amount and a company outside the listed keys) or (company 005 with
                        ' a branch other than 005). The second part alone selects the fixed
                        ' amount, even when the category is not S or the amount is 0.
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012" And mTRABAJADOR.ClaveCompania.Trim <> "009") Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            ' Net days are DVIG + DPEND − DAUS. For example, 15 net days at
                            ' SueldoDiario 300 give 300 × 0.03 × 15 = 135.
                            Dim nNetoDiaCuotaSind As Double = .Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total
                            .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * nNetoDiaCuotaSind
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to companies 009 and 012, category S, with at least one day in DNOM. A captured
    ''' Cap1 wins. Otherwise the deduction tops the month up to 69 against the monthly accumulated
    ''' amount, so an accumulated 40 gives 29. Once 69 is reached, Total is not reset and keeps its
    ''' prior value.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim nANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR


                If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then

                    If TRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        ElseIf nANUALES.Item("58A").AcumuladoMensual < 69 Then
                            .Item("58A").Total = 69 - nANUALES.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same rule as d_58A with a monthly ceiling of 5: an accumulated 3 gives 2, and an accumulated
    ''' 5 or more leaves Total untouched.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                Dim nANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then

                    If TRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        ElseIf nANUALES.Item("58B").AcumuladoMensual < 5 Then
                            .Item("58B").Total = 5 - nANUALES.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes deduction 66 only when concept 56 has a nonzero total; otherwise 66 is set to 0. A
    ''' captured entry takes the first nonzero of Cap1, Cap2 and Cap3. Uncaptured, it charges the
    ''' part of gPARAMS02.PolizaSeguroInfonavit not yet accumulated in the bimester, floored at 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    If mCONCEPTOS.Item("56").Total <> 0 Then


                        If mCONCEPTOS.Item("66").Capturado Then
                            If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                            ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                            ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                            Else
                                ' This fallback reassigns Cap1, which is 0 on this path, so a
                                ' captured entry with all three values at 0 ends at 0.
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                            End If

                        Else
                            ' Inside With mANUALES, the leading dot refers to the annual
                            ' collection, so AcumuladoBimestral is read there while the result
                            ' goes to mCONCEPTOS. For example, a premium of 100 with 60
                            ' accumulated charges 40.
                            If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                            Else
                                mCONCEPTOS.Item("66").Total = 0
                            End If

                        End If
                    Else


                        mCONCEPTOS.Item("66").Total = 0


                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies a captured Cap1 into deduction 99. Uncaptured entries keep their prior total.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim FechaInicial As Date
                        Dim FechaFinal As Date

                        Dim nDias As Integer = 0

                        If .Item("DINCAP").Capturado Then
                            .Item("DINCAP").Total = .Item("DINCAP").Cap1
                        Else

                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                FechaInicial = mPERIODO.FechaCorteInicial
                                FechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal
                            End If


                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            Dim rFilas() As DataRow
                            Dim fhAusentismo As String
                            Dim Ausentismos As System.Data.DataTable = mTRABAJADOR.GetAusentismos

                            If Ausentismos IsNot Nothing Then
                                fhAusentismo = "(fecha_ausentismo>=#" & Format(FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                                rFilas = Ausentismos.Select(fhAusentismo)
                                nDias = rFilas.Length
                            End If


                            .Item("DINCAP").Total = nDias

                        End If
                    End With

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured Cap1 wins. Otherwise, only when gPARAMS02.PagoVigencia is NO, the count is the
    ''' number of rows in the global gdtFALTAS whose cve146 equals the trimmed worker key. When
    ''' PagoVigencia is anything else and nothing is captured, Total is left as it was.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim nDias As Integer = 0

                        If .Item("DIASF").Capturado Then
                            .Item("DIASF").Total = .Item("DIASF").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim FechaInicial As Date
                            Dim FechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicial = mPERIODO.FechaCorteInicial
                                FechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal
                            End If


                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            Dim Filtro As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "')"
                            Dim rFilas() As DataRow = gdtFALTAS.Select(Filtro)

                            nDias = rFilas.Length

                            ' Payroll type 1 caps the count at 6, so 8 matching rows give 6.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And nDias > 6 Then
                                nDias = 6
                            End If

                            .Item("DIASF").Cap1 = nDias
                            .Item("DIASF").Total = nDias

                        End If


                    End With
                End With
            End With

        Catch ex As Exception

            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Sets worked days in DVIG from a captured Cap1, or from the worker's DiasTrabajados less the
    ''' vacation days already in DVAC, floored at 0. With PagoConfianza on, a non-SA worker in a
    ''' month-end period of at least 15 days with more than 15 days worked is limited to 15 less
    ''' DVAC; for example, DVAC 3 gives 12. DVAC must therefore be computed before this runs.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            With TRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' A nonzero Cap1 is used even when the entry is not marked captured.
                        If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        ElseIf gPARAMS02.PagoConfianza Then
                            If TRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
                                If mPERIODO.Dias >= 15 And TRABAJADOR.DiasTrabajados > 15 Then
                                    mCONCEPTOS.Item("DVIG").Total = 15 - mCONCEPTOS.Item("DVAC").Total
                                Else
                                    mCONCEPTOS.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - mCONCEPTOS.Item("DVAC").Total
                                End If
                            Else
                                mCONCEPTOS.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - mCONCEPTOS.Item("DVAC").Total
                            End If

                        Else
                            mCONCEPTOS.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - mCONCEPTOS.Item("DVAC").Total

                        End If
                        ' Floors DVIG at 0 when DVAC exceeds the days worked, for example 4 days
                        ' worked against 6 vacation days.
                        If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                    End With
                End With
            End With

        Catch ex As Exception

            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut-off dates into
    ''' DAUS, then subtracts that count from DVIG, floored at 0. Because it subtracts from DVIG
    ''' instead of recomputing it, it must run after DVIG is set, and only once per calculation.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            Dim FechaInicio As String
            Dim FechaFin As String
            Dim nMes As Integer = PERIODO.FechaCorteFinal.Month.ToString - 1
            Dim nAño As Integer = PERIODO.FechaCorteFinal.Year.ToString

            ' A January cut-off gives month 0, which wraps to month 12 of the previous year. Any
            ' other month simply steps back one.
            If nMes <= 0 Then
                nMes = 12
                nAño -= 1
            End If

            Dim fhDImicial As Date = CDate("23/" & nMes & "/" & nAño)
            Dim fhDFinal As Date = CDate("22/" & PERIODO.FechaCorteFinal.Month.ToString & "/" & PERIODO.FechaCorteFinal.Year.ToString)
            Dim rFilas() As DataRow
            Dim fhAusentismo As String
            Dim Ausentismos As System.Data.DataTable = TRABAJADOR.GetAusentismos

            Dim nDiasAusentismos As Integer = 0
            If Ausentismos IsNot Nothing Then
                fhAusentismo = "(fecha_ausentismo>=#" & Format(PERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                rFilas = Ausentismos.Select(fhAusentismo)
                nDiasAusentismos = rFilas.Length
            End If

            CONCEPTOS.Item("DAUS").Total = 0
            ' Reset and then assigned, so DAUS holds only this call's count.
            CONCEPTOS.Item("DAUS").Total = nDiasAusentismos
            With CONCEPTOS.Item("DVIG")
                .Total -= CONCEPTOS.Item("DAUS").Total
                If .Total < 0 Then .Total = 0
            End With


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds net pay to a whole unit and books the rounding difference as REDO inside deductions,
    ''' so that PERC − DEDU still equals TOTA. Example: PERC 1000.00 and DEDU 123.40 give 876.60,
    ''' which rounds to 877; REDO is −0.40, TOTA 877 and DEDU 123.00. Math.Round rounds halves to
    ''' even, so 876.50 becomes 876 with REDO 0.50.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                Dim nTota As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim nRedoAdicional As Double = .Item("TOTA").Total - nTota
                nRedoAdicional = Math.Round(nRedoAdicional, 2)
                .Item("REDO").Total = nRedoAdicional
                .Item("TOTA").Total = nTota
                .Item("DEDU").Total += .Item("REDO").Total
            End With


        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to EXENTOS_INDEMNIZACION_G_. The pipeline calls it right after concepts 32, 32A,
    ''' 32B and 33 are priced; 32, 32B and 33 set no exempt split of their own.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Call EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the whole settlement for one worker by calling the concept steps in a fixed order on
    ''' the same collections. Day counts come first, then earnings, then the PERC, EXEN and PGR1
    ''' totals, then deductions and provisions, and finally the totals again. Later steps read
    ''' values that earlier ones wrote, so moving a call can change results. The steps in this file
    ''' catch their own errors, so one failing step shows a message and the rest still run.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            '-- 1 DIAS
            'Pago Normal
            Call c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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


            Dim zzDNOMplus As Boolean = (mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6")

            '-- 2
            Call p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_10_HORAS_EXTRAS_FIN adds into PGR1, as do many earnings steps below, all ahead of
            ' c_PGR1_PERCEPCION_GRAVADA_.
            Call p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            Call p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            Call p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' p_20A must precede p_21, because it sets DVAC and may mark concept 21 captured with
            ' its day count.
            Call p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            Call p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            Call p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            Call p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' p_42_FondoAhorro runs first because both fund liquidations add concept 42's total.
            ' p_44 must precede p_44A, since p_44 assigns the EX44 that p_44A adds to.
            Call p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Call p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Call p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Call p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' fnAplicaPercepciones and all the earnings steps above run before the PERC, EXEN and
            ' PGR1 totals.
            Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' c_PERC_PERCEPCIONES_ runs here ahead of the deduction steps, and again near the end
            ' after the provisions.
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            Call d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)


            Call d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            ' Deduction 53 repeats earning 45, so it must follow p_45_ValesDespensa_FIN.
            Call d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)


            Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' With no worked days in DVIG, neither d_56_CreditoInfonavit nor
            ' d_66_SEGURO_VIVIENDA_FIN_ is called.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                Call d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            Call d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            Call d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                ' d_66 reads concept 56's total, so it stays after d_56_CreditoInfonavit.
                Call d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            Call d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' totales
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Deductions are totalled after all deduction and provision steps, and
            ' c_CHEQ_NOMINA_ELECTRONICA_ runs after both totals.
            Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
