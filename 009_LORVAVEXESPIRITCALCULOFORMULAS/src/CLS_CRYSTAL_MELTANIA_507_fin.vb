' These routines extend CLS_CRYSTAL_MELTANIA_507 with the finiquito version of each concept
' calculation for one worker. Every routine reads and writes entries of one shared
' CLS_COLLECTION_CONCEPTOS, keyed by concept code, together with parameters from gPARAMS02 and the
' worker, period and finiquito objects. ProcesarCalculoFiniquito calls them in a fixed order: day
' counters, then earnings, then the totals of perceptions, exempt and taxable amounts, then
' deductions, provisions and final totals. Later routines depend on values that earlier ones
' wrote, for example DVAC from 20A, 21 marked captured by 20A, 40B before 41C, and 45 before 53.
' Many earning routines split a Total into Exento and Gravado and add the taxable part to the
' running PGR1 total. Every method here wraps its body in Try/Catch and shows the error in a
' message box, so a failing concept keeps whatever values it had and the sequence goes on.
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Public Class CLS_CRYSTAL_MELTANIA_507_fin
    Inherits CLS_CRYSTAL_MELTANIA_507


    Dim OPERACION As String


#Region "PERCEPCIONES FINIQUITOS"
    ''' <summary>
    ''' Computes concepts 10, 11, 17 and 18 from captured values. For 10, 17 and 18, the taxable
    ''' share is added to PGR1 and the exempt share is recorded in EX10, EX17 and EX18. All three
    ''' exempt shares come out of one cap of five daily minimum or UMA units per quincena. They are
    ''' checked in the order 10, 17, 18, and each later concept subtracts the exempt amounts already
    ''' granted. Concept 11 is fully taxable and has no exempt share.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' 10, 11 and EX10 start at zero, so an uncaptured concept adds nothing. EX10 must
                ' start at zero because the caps for 17 and 18 further down read it even when 10
                ' was not captured.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' QUINCENAS is taken from concept 10's Cap1 and applies to all three concepts.
                ' Cap1 of 6 gives 1 and Cap1 of 12 gives 2, which doubles every exempt cap below.
                Dim QUINCENAS As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                If .Item("10").Capturado Then
                    ' When only Cap1 is set, it is a count of hours paid at double the hourly
                    ' rate, where the hourly rate is SueldoDiario / 8. With SueldoDiario 400 and
                    ' Cap1 6: 400 / 8 = 50, times 2 = 100, times 6 = 600. If both Cap1 and Cap2
                    ' are non-zero, neither branch runs and Total stays at the zero set above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = ((mTRABAJADOR.SueldoDiario / 8) * 2) * .Item("10").Cap1
                    End If
                    ' When only Cap2 is set, it is taken as the amount itself.
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' The cap is five minimum-wage or UMA days per quincena, depending on the
                    ' concept's Exento_UMA flag. With a minimum of 250 the cap is 1250 for one
                    ' quincena and 2500 for two.
                    Dim mEXENTO As Double = (IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5) * QUINCENAS
                    ' A worker whose daily wage is at most the minimum gets the whole amount
                    ' exempt, Gravado becomes 0 and nothing is added to PGR1.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half the amount is exempt, up to the cap. With Total 600, half
                        ' is 300, which is within 1250: EX10 is 300 and the other 300 goes to
                        ' PGR1.
                        If .Item("10").Total / 2 <= mEXENTO Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' With Total 4000, half is 2000, which exceeds 1250: EX10 is 1250 and
                            ' 4000 - 1250 = 2750 goes to PGR1 as taxable.
                            .Item("EX10").Total = mEXENTO
                            .Item("PGR1").Total += .Item("10").Total - mEXENTO
                            .Item("10").Exento = mEXENTO
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If
                If .Item("11").Capturado Then
                    ' Concept 11 pays Cap1 hours at triple the hourly rate and is fully taxable.
                    ' With SueldoDiario 400 and Cap1 4: 50 × 3 × 4 = 600, all of it added to PGR1.
                    .Item("11").Total = ((mTRABAJADOR.SueldoDiario / 8) * 3) * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If
                If .Item("17").Capturado Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Concept 17 pays Cap1 days at twice the daily wage. With SueldoDiario 400
                        ' and Cap1 1 the Total is 800. Cap2 is a direct amount, and when both are
                        ' set the Total is left as it was.
                        .Item("17").Total = (mTRABAJADOR.SueldoDiario * 2) * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    Dim mEXENTO As Double = (IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5) * QUINCENAS
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The exempt half of 17 must fit in what concept 10 left of the shared
                        ' cap. With cap 1250, EX10 300 and Total 800: 400 + 300 = 700, which fits,
                        ' so EX17 = 400.
                        If ((.Item("17").Total / 2) + .Item("EX10").Total) <= mEXENTO Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' When the half does not fit, EX17 gets only the remaining room. With
                            ' Total 2400: 1200 + 300 > 1250, so EX17 = 1250 - 300 = 950 and 2400 -
                            ' 950 = 1450 goes to PGR1.
                            .Item("EX17").Total = mEXENTO - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = mEXENTO - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        ' Concept 18 uses the same rule as 17: Cap1 days at double the daily wage,
                        ' or the Cap2 amount.
                        .Item("18").Total = (mTRABAJADOR.SueldoDiario * 2) * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    Dim mEXENTO As Double = (IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5) * QUINCENAS
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Concept 18 shares the same cap and is checked last, so the exempt
                        ' amounts of both 10 and 17 are deducted before its half is compared.
                        If ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total) <= mEXENTO Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' With cap 1250, EX10 300 and EX17 950, the remaining room is 0. The
                            ' whole of 18 is then taxable and goes to PGR1.
                            .Item("EX18").Total = mEXENTO - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = mEXENTO - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 19 from days and the PrimaDominical factor. Exempt is one minimum or UMA
    ''' daily unit per day counted, and the excess goes to PGR1 as taxable. Cap2 days take priority
    ''' over Cap1 days. Only the Cap1 path checks the exclusion lists and the worker's rest days.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        If .Item("19").Cap2 <> 0 Then
                            ' If PrimaDominical is 0.25, then Cap2 2 with SueldoDiario 400 gives 2
                            ' × 400 × 0.25 = 200. With a minimum of 250 the limit is 500, so all
                            ' 200 is exempt.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim mEXENTO As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The exempt limit grows with the days counted. With a Total of 900
                            ' for 2 days and unit 250, EX19 = 500 and 400 goes to PGR1.
                            If .Item("19").Total > (mEXENTO * .Item("19").Cap2) Then
                                .Item("EX19").Total = mEXENTO * .Item("19").Cap2
                                .Item("PGR1").Total += .Item("19").Total - (mEXENTO * .Item("19").Cap2)
                                .Item("19").Exento = mEXENTO * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' InStr checks whether the trimmed worker type appears anywhere inside
                            ' the parameter string, so a match inside a longer list entry also
                            ' counts. On a match, Capturado is cleared and the routine returns
                            ' without setting a Total. The department, position and Sunday
                            ' rest-day checks below return the same way.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' A worker with Sunday as either rest day gets no prima from Cap1
                            ' days. The comparison is exact against the upper-case trimmed text.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim mEXENTO As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (mEXENTO * .Item("19").Cap1) Then
                                .Item("EX19").Total = mEXENTO * .Item("19").Cap1
                                .Item("PGR1").Total += .Item("19").Total - (mEXENTO * .Item("19").Cap1)
                                .Item("19").Exento = mEXENTO * .Item("19").Cap1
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
    ''' Sets concept 20A, the proportional vacation days and amount, in one of three ways. If
    ''' captured, it uses the captured values. Otherwise it accrues days since the last anniversary,
    ''' or, when ClaveFiniquito is F09, it looks the days up in FactoresDiferentes. It then copies
    ''' the day count into DVAC and, unless 21 has its own values, into 21.Cap1. That makes
    ''' p_21_PRIMA_VACACIONAL_FIN_ take its captured path.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try

            If oConceptos.Item("20A").Capturado Then
                ' A non-zero Cap1 is a day count multiplied by the daily wage; otherwise Cap2 is
                ' the amount. Either way the result is fully taxable and is added to PGR1.
                If oConceptos.Item("20A").Cap1 <> 0 Then
                    oConceptos.Item("20A").Total = oConceptos.Item("20A").Cap1 * mTrab.SueldoDiario
                Else
                    oConceptos.Item("20A").Total = oConceptos.Item("20A").Cap2
                End If

                oConceptos.Item("PGR1").Total += oConceptos.Item("20A").Total
                oConceptos.Item("20A").Exento = 0
                oConceptos.Item("20A").Gravado = oConceptos.Item("20A").Total - oConceptos.Item("20A").Exento
            Else

                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                    ' 21 is cleared here so that the block after the If can refill 21.Cap1 with
                    ' the days calculated below.
                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False

                    Dim lDiasVac As Double = 0
                    Dim lAniversario As Date
                    lAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    ' If FechaBaja falls before the date fnUltimoAniversario returns, that date is
                    ' moved back one year so the count below does not start after the termination
                    ' date.
                    If mFINIQUITO.FechaBaja < lAniversario Then
                        lAniversario = DateAdd(DateInterval.Year, -1, lAniversario)
                    End If
                    Dim lDias As Integer
                    ' The day count includes both ends, so a termination on the anniversary itself
                    ' counts 1 day.
                    lDias = DateDiff(DateInterval.Day, lAniversario, mFINIQUITO.FechaBaja) + 1

                    Dim lDiasXAño As Double
                    Dim lDiasCalculados As Double
                    Dim lImporteVac As Double
                    Dim lPrimaVacacional As Double

                    ' The yearly entitlement is spread evenly over 365 days. With
                    ' PrestacionVacaciones 12 and lDias 73: 12 / 365 × 73 = 2.4 days, and with
                    ' SueldoDiario 400 that is 960.
                    lDiasXAño = mTrab.PrestacionVacaciones / 365

                    ' lDiasVac is always 0 here, so the calculated days are only the accrual since
                    ' the anniversary.
                    lDiasCalculados = lDiasVac
                    lDiasCalculados = lDiasCalculados + lDiasXAño * lDias

                    lImporteVac = lDiasCalculados * mTrab.SueldoDiario
                    lPrimaVacacional = oConceptos.Item("20A").Total * (mTrab.PrestacionPrimaVacacional / 100)

                    ' Cap1 keeps the fractional days. DVAC and possibly 21.Cap1 are taken from it
                    ' further down.
                    oConceptos.Item("20A").Cap1 = lDiasCalculados
                    oConceptos.Item("20A").Total = lImporteVac

                    oConceptos.Item("PGR1").Total += lImporteVac
                    oConceptos.Item("20A").Exento = 0
                    oConceptos.Item("20A").Gravado = oConceptos.Item("20A").Total - oConceptos.Item("20A").Exento

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False
                    Dim lAntigüedad As Integer
                    ' Whole years: 547 and 548 days both give 1.
                    lAntigüedad = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    lAntigüedad = lAntigüedad \ 365
                    lAntigüedad = CInt(Decimal.Truncate(lAntigüedad))
                    ' Anything under a year counts as one year, so the factor lookup
                    ' never asks for year 0.
                    lAntigüedad = IIf(lAntigüedad <= 0, 1, lAntigüedad)

                    Dim lDiasCalculados As Double
                    Dim dtValores As DataTable
                    Dim rValor As DataRow
                    lDiasCalculados = 0
                    ' The lookup passes the company, the fixed codes "SAE" and "SA", and the years
                    ' of service. Only the first row is read. A Nothing table leaves 0 days. A
                    ' table with no rows makes Rows(0) throw, so the Catch shows the error and the
                    ' DVAC and 21 steps below are skipped.
                    dtValores = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", lAntigüedad)
                    If Not dtValores Is Nothing Then
                        rValor = dtValores.Rows(0)
                        ' A DBNull VACACIONES_DIF is treated as 0 days.
                        lDiasCalculados = IIf(Not IsDBNull(rValor("VACACIONES_DIF")), rValor("VACACIONES_DIF"), 0)
                    End If

                    oConceptos.Item("20A").Cap1 = lDiasCalculados
                    oConceptos.Item("20A").Total = lDiasCalculados * mTrab.SueldoDiario

                    oConceptos.Item("20A").Exento = 0
                    oConceptos.Item("20A").Gravado = oConceptos.Item("20A").Total - oConceptos.Item("20A").Exento

                End If

            End If

            ' DVAC now holds 20A's Cap1 and replaces any value set by the earlier
            ' c_DVAC_DiasDeVacaciones call. p_45A_ComplementoVales_FIN_ adds DVAC to its day
            ' total. In the captured path with only Cap2 set, Cap1 may be 0.
            mCONCEPTOS.Item("DVAC").Total = oConceptos.Item("20A").Cap1

            ' 21 is filled only when it has neither a Cap3 nor a Capturado flag. After the two
            ' computed branches this always holds, because both clear 21 first. After the captured
            ' branch, any values already entered in 21 are kept.
            If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    mCONCEPTOS.Item("21").Cap1 = oConceptos.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Sets concept 20B from a balance of days multiplied by the daily wage, all taxable. The
    ''' balance is the captured Cap1, or else the first row for the worker in gdtVACACIONESSALDOS
    ''' when PagaVac is "SI". Cap1, Cap2 and Cap3 are rewritten with the balance, entitlement and
    ''' duration used.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try

            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mFin As FINIQUITOS.CLS_FINIQUITO = mFINIQUITO
            Dim RowSet As DataRow()

            ' All three start at zero, so an uncaptured concept with PagaVac not "SI" or no
            ' matching row ends with Cap1 to Cap3 and Total all 0.
            Dim mSaldo As Integer = 0
            Dim mPrestacion As Integer = 0
            Dim mDuracion As Integer = 0

            If oConceptos.Item("20B").Capturado Then
                ' mSaldo is an Integer, so a fractional Cap1 is rounded to even on assignment: 2.5
                ' becomes 2 and 3.5 becomes 4. Cap2 and Cap3 are reset to 0 by the lines after the
                ' If.
                mSaldo = oConceptos.Item("20B").Cap1
            Else
                If mFin.PagaVac = "SI" Then
                    ' Only the first matching row is used. A DBNull in SALDO, PRESTACION or
                    ' DURACION makes the Integer conversion throw, and the Catch leaves 20B as it
                    ' was.
                    RowSet = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFin.ClaveTrabajador & "'")
                    If RowSet.Length > 0 Then
                        mSaldo = RowSet(0)("SALDO")
                        mPrestacion = RowSet(0)("PRESTACION")
                        mDuracion = RowSet(0)("DURACION")

                        oConceptos.Item("20B").Cap1 = mSaldo
                        oConceptos.Item("20B").Cap2 = mPrestacion
                        oConceptos.Item("20B").Cap3 = mDuracion
                    End If
                End If
            End If

            oConceptos.Item("20B").Cap1 = mSaldo
            oConceptos.Item("20B").Cap2 = mPrestacion
            oConceptos.Item("20B").Cap3 = mDuracion
            ' With a balance of 6 days and SueldoDiario 400, Total is 2400, and Gravado equals
            ' Total.
            oConceptos.Item("20B").Total = mSaldo * mTrab.SueldoDiario
            oConceptos.Item("20B").Exento = 0
            oConceptos.Item("20B").Gravado = oConceptos.Item("20B").Total
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses between the captured and proportional prima vacacional routines. 21 counts as
    ''' captured when its flag is set or Cap3 is non-zero, which p_20A_VacacionesProporcion arranges
    ''' by marking 21 captured with the vacation days. That is why ProcesarCalculoFiniquito must
    ''' call 20A first.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mANUA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            If oConceptos.Item("21").Capturado Or oConceptos.Item("21").Cap3 <> 0 Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTrab, mPer, oConceptos, mANUA)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTrab, mPer, oConceptos, mANUA)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 30 as an amount, then splits it against a yearly exemption of 30 minimum or UMA
    ''' days, less EX30 already accumulated in the year. The amount comes from captured values, from
    ''' days worked since the start of the year net of absences, or from the FactoresDiferentes
    ''' lookup when ClaveFiniquito is F09.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
        Dim mEXENTO As Double
        Try
            If oConceptos.Item("30").Capturado Then
                ' In the captured case both Cap1 and Cap2 are amounts, with Cap1 taking priority.
                ' If neither is set, the Total is 0.
                If oConceptos.Item("30").Cap1 <> 0 Then
                    oConceptos.Item("30").Total = oConceptos.Item("30").Cap1
                ElseIf oConceptos.Item("30").Cap2 <> 0 Then
                    oConceptos.Item("30").Total = oConceptos.Item("30").Cap2
                Else
                    oConceptos.Item("30").Total = 0
                End If
            Else


                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                    Dim tAUSENTISMOS As System.Data.DataTable
                    Dim rAUSENTISMOS() As System.Data.DataRow
                    Dim StrFiltro As String
                    Dim lTotalDias As Integer

                    Dim lDiasAus As Integer
                    Dim lAnos As Double
                    ' The cut-off is 1 January of the year of the termination date. Because day
                    ' and month are both 1, the parse does not depend on the date order of the
                    ' culture.
                    Dim FECHA_CORTE As Date = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                    ' The count starts at whichever is later, the start of the year or
                    ' FechaIngreso, so a worker hired mid-year accrues only from the hiring date.
                    If mFINIQUITO.FechaIngreso >= FECHA_CORTE Then FECHA_CORTE = mFINIQUITO.FechaIngreso
                    Dim Dias As Integer

                    tAUSENTISMOS = mTrab.GetAusentismos
                    If Not tAUSENTISMOS Is Nothing Then
                        ' The dates are written as #MM/dd/yyyy#, the form DataTable.Select reads
                        ' as month/day/year whatever the culture. Both ends are inclusive and only
                        ' types F, P, X and S reduce the days. If GetAusentismos returns Nothing,
                        ' no days are deducted.
                        StrFiltro = "(fecha_ausentismo>=#" & Format(FECHA_CORTE, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"

                        rAUSENTISMOS = tAUSENTISMOS.Select(StrFiltro)

                        lDiasAus = rAUSENTISMOS.Length
                    End If

                    ' With 120 days from cut-off to termination (inclusive) and 5 absences,
                    ' lTotalDias is 115. With PrestacionAguinaldo 15: 15 / 365 × 115 ≈ 4.73 days,
                    ' which at SueldoDiario 400 is about 1890.
                    lTotalDias = DateDiff(DateInterval.Day, FECHA_CORTE, mFINIQUITO.FechaBaja) + 1 - lDiasAus
                    lAnos = mTrab.PrestacionAguinaldo / 365
                    Dias = lTotalDias
                    Dim lImporte As Double = lAnos * Dias * mTrab.SueldoDiario

                    ' Cap1 stores the fractional aguinaldo days and Total the amount.
                    oConceptos.Item("30").Cap1 = lAnos * Dias
                    oConceptos.Item("30").Total = lImporte


                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                    Dim lAntigüedad As Integer
                    ' The years of service here follow the same whole-year rule as the F09 branch
                    ' of p_20A_VacacionesProporcion, including the minimum of one year.
                    lAntigüedad = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    lAntigüedad = lAntigüedad \ 365
                    lAntigüedad = CInt(Decimal.Truncate(lAntigüedad))
                    lAntigüedad = IIf(lAntigüedad <= 0, 1, lAntigüedad)

                    Dim lDias As Integer
                    Dim lImporte As Double
                    Dim dtValores As DataTable
                    Dim rValor As DataRow
                    lDias = 0
                    ' This is the same first-row lookup as for vacations but reads AGUINALDO_DIF.
                    ' lDias is an Integer, so a fractional value is rounded to even on assignment.
                    dtValores = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", lAntigüedad)
                    If Not dtValores Is Nothing Then
                        rValor = dtValores.Rows(0)
                        lDias = IIf(Not IsDBNull(rValor("AGUINALDO_DIF")), rValor("AGUINALDO_DIF"), 0)
                    End If

                    oConceptos.Item("30").Cap1 = lDias
                    oConceptos.Item("30").Total = lDias * mTrab.SueldoDiario

                End If
            End If

            ' With a minimum of 250 the yearly exemption is 7500. If 2000 of EX30 has already
            ' accrued this year, 5500 remains, and a negative remainder is clamped to 0.
            mEXENTO = IIf(oConceptos.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            mEXENTO = mEXENTO - mANUALES.Item("EX30").AcumuladoAnual
            mEXENTO = IIf(mEXENTO < 0, 0, mEXENTO)

            ' mEXENTO is never negative at this point, so exactly one branch runs. With 5500 left,
            ' a Total of 8000 splits into 5500 exempt and 2500 taxable, and a Total of 1890 is
            ' exempt in full.
            If oConceptos.Item("30").Total > mEXENTO And mEXENTO > 0 Then
                oConceptos.Item("EX30").Total = mEXENTO
                oConceptos.Item("30").Exento = mEXENTO
                oConceptos.Item("30").Gravado = oConceptos.Item("30").Total - oConceptos.Item("30").Exento
            ElseIf oConceptos.Item("30").Total <= mEXENTO And mEXENTO > 0 Then
                oConceptos.Item("EX30").Total = oConceptos.Item("30").Total
                oConceptos.Item("30").Exento = oConceptos.Item("30").Total
                oConceptos.Item("30").Gravado = oConceptos.Item("30").Total - oConceptos.Item("30").Exento
            ElseIf mEXENTO = 0 Then
                oConceptos.Item("EX30").Total = 0
                oConceptos.Item("30").Exento = 0
                oConceptos.Item("30").Gravado = oConceptos.Item("30").Total - oConceptos.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets concept 32 in days and amount. Captured values apply unless ClaveFiniquito is F05.
    ''' Otherwise the first non-zero finiquito field is used, in this order: AntiguedadMonto,
    ''' IndemnizacionMeses, IndeminizacionDias, AntiguedadDias. Under F05 the daily rate is 32's own
    ''' Cap3 instead of SueldoDiario. If every field is zero, 32 keeps its previous values.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Try
            With mCONCEPTOS.Item("32")

                ' Under F05 a captured 32 still falls to the Else branch, so its captured Cap1 and
                ' Cap2 are replaced by the computed values.
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
                        ' Cap1 is days at the daily wage, while Cap2 and Cap3 are amounts taken as
                        ' they are.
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
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' An amount is converted back to days for Cap1. With AntiguedadMonto
                            ' 12000 and SueldoDiario 400, Cap1 is 30.
                            .Cap1 = (mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario)
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months count as 30 days each. With 3 months and SueldoDiario 400,
                            ' Cap1 is 90 and Total is 36000.
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    Else

                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' Under F05, Cap3 serves as the daily rate and must already be set.
                            ' With Cap3 500 and IndeminizacionDias 20, Cap1 is 20 and Total is
                            ' 10000.
                            .Cap1 = (mFINIQUITO.AntiguedadMonto / .Cap3)
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * .Cap3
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
    ''' Sets concept 32A from a year count. The count is the captured Cap1, or else AntiguedadDias /
    ''' 365 rounded up when its fraction is at least 0.49. Only under F03, or when the worker's
    ''' Antiguedad is at least 15, are Cap1 and Total recomputed from that count; otherwise Total is
    ''' the captured Cap2 or stays as it was. The result is always fully taxable.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try

            Dim mUMA As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mDias As Double
            If mCONCEPTOS.Item("32A").Capturado Then
                mDias = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                mDias = mFINIQUITO.AntiguedadDias
                mDias = mDias / 365
                ' 910 days gives 2.493, whose fraction is at least 0.49, so the count becomes 3.
                ' 900 days gives 2.466, which is kept as a fraction.
                If (mDias - Decimal.Truncate(mDias)) >= 0.49 Then
                    mDias = Decimal.Truncate(mDias) + 1
                Else
                    mDias = mFINIQUITO.AntiguedadDias / 365
                End If
            End If
            ' Both blocks compute the same values, so meeting either condition is enough, and
            ' meeting both gives the same result. With mDias 3 and Antiguedad 2, Cap1 = 3 × 730 =
            ' 2190 and Total = 2190 × SueldoDiario. This replaces any captured Total.
            If mDias > 0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS.Item("32A").Cap1 = mDias * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = mDias * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If

            End If
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 32B is only set from a captured Cap1 amount. Otherwise its Total is left unchanged,
    ''' and no exempt or taxable split is done here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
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
    ''' Sets concept 33 with the daily rate limited to twice the minimum or UMA unit chosen by
    ''' AplicaUma. Captured Cap1 is days at that limited rate, and Cap2 is an amount. Otherwise,
    ''' under F03 or when the worker's Antiguedad is at least 15, Total is the rate times
    ''' PrimaAntiguedad times the rounded years from the finiquito's Antiguedad.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim mUMA As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mDias As Double

            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' With unit 250 the limit is 500. A SueldoDiario of 600 is paid at 500 per day
                    ' and one of 400 is paid at 400.
                    If mTRABAJADOR.SueldoDiario > (mUMA * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (mUMA * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else

                If mFINIQUITO.ClaveFiniquito = "F03" Then

                    mDias = mFINIQUITO.Antiguedad
                    ' Years round up when the fraction is at least 0.49 and are truncated
                    ' otherwise: 4.6 gives 5 and 4.4 gives 4.
                    If (mDias - Decimal.Truncate(mDias)) >= 0.49 Then
                        mDias = Decimal.Truncate(mDias) + 1
                    Else
                        mDias = Decimal.Truncate(mDias)
                    End If

                    If mTRABAJADOR.SueldoDiario > mUMA * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' With limit 500, PrimaAntiguedad 12 and 5 years, Total is 500 × 12 × 5 =
                        ' 30000. Cap1 holds PrimaAntiguedad, not the day count.
                        mCONCEPTOS.Item("33").Total = (mUMA * 2) * mFINIQUITO.PrimaAntiguedad * mDias
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mDias
                    End If

                End If

                ' This condition reads the worker's Antiguedad, while the years come from the
                ' finiquito's Antiguedad. If neither this nor F03 applies, an uncaptured 33 keeps
                ' its previous Total.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mDias = mFINIQUITO.Antiguedad
                    If (mDias - Decimal.Truncate(mDias)) >= 0.49 Then
                        mDias = Decimal.Truncate(mDias) + 1
                    Else
                        mDias = Decimal.Truncate(mDias)
                    End If
                    If mTRABAJADOR.SueldoDiario > mUMA * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mUMA * 2) * mFINIQUITO.PrimaAntiguedad * mDias
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mDias
                    End If
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "PERCEPCIONES DEDUCIBLES PARA ISR  FIN"


    ''' <summary>
    ''' Concept 40B takes a captured Cap1 as its Total; otherwise the Total already in the concept
    ''' is kept. Whichever Total results is added in full to PGR1 and marked fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado = True Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "PERCEPCIONES EXENTAS PARA ISR FIN"

    ''' <summary>
    ''' A captured 41A takes Cap2 if it is non-zero and otherwise Cap1, and the same amount is
    ''' copied to 53E. The whole Total, captured or already present, is added to PGR1 as taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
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
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("41C").Capturado Then
                        ' Cap1 is a day count. With Cap1 2 and SueldoDiario 400 the Total is 800.
                        .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                        ' 41C is added to 40B, which p_40B_PREMIO_PUNTUALIDAD_A_FIN_ has already
                        ' added to PGR1 earlier in ProcesarCalculoFiniquito. The value added here
                        ' reaches PGR1 only through 41C below.
                        .Item("40B").Total = .Item("40B").Total + .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                    ' PGR1 receives 41C's Total even when 41C was not captured, so any value
                    ' already in 41C is counted as well.
                    .Item("PGR1").Total += .Item("41C").Total
                    .Item("41C").Exento = 0
                    .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
                End With
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "PERCEPCIONES NO GRAVABLES"

    ''' <summary>
    ''' Sets concept 44 as a fully exempt amount. A captured value is the first non-zero of Cap1 to
    ''' Cap3. Otherwise it is the saldo "54" plus this run's concept 42. EX44 is assigned here, not
    ''' added to, so this routine must run before p_44A_LiquidacionFondoAhorroEmpresa, which adds
    ''' onto EX44.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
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
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' When saldo "54" is missing, Total and Exento keep their previous values
                    ' before 42 is added. With a saldo of 5000 and 42 of 200, both become 5200.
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
    ''' Same rules as p_44_LiquidacionFondoAhorroTrabajador but for concept 44A and saldo "54A". Its
    ''' exempt amount is added to EX44, so together the two routines leave the sum of both exempt
    ''' amounts in EX44.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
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
    ''' Sets concept 45 as the vales amount and copies it into concept 49 with its exempt part.
    ''' Exempt is one minimum or UMA daily unit per day. The days are DNOM when non-zero and
    ''' otherwise DVIG, plus SEPD and DPEND. A captured Cap1 is exempt in full; otherwise the amount
    ''' is the daily wage times those days times a factor chosen by worker type.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTrab As CLS_TRABAJADORc
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim mPer As CLS_PERIODO
        Dim mExento As Double
        Dim vDias As Integer
        Try
            mPer = mPERIODO
            mTrab = mTRABAJADOR
            oConceptos = mCONCEPTOS
            ' ***********************  Búsqueda de días
            Dim lDiasVigencia As Integer
            Dim lDiasNomina As Integer
            lDiasVigencia = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTrab.Clave.Trim, mPer.Ejercicio, mPer.MesAcumula)
            lDiasVigencia = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTrab.Clave.Trim, mPer.Ejercicio, mPer.MesAcumula)
            ' When DVIG and DNOM are both 0, vDias stays 0, so only SEPD and DPEND count and the
            ' uncaptured amount and exemption shrink to match.
            If oConceptos.Item("DVIG").Total <> 0 And oConceptos.Item("DNOM").Total = 0 Then
                vDias = oConceptos.Item("DVIG").Total
            ElseIf oConceptos.Item("DVIG").Total = 0 And oConceptos.Item("DNOM").Total <> 0 Then
                vDias = oConceptos.Item("DNOM").Total
            ElseIf oConceptos.Item("DVIG").Total <> 0 And oConceptos.Item("DNOM").Total <> 0 Then
                vDias = oConceptos.Item("DNOM").Total
            End If
            vDias = (vDias + oConceptos.Item("SEPD").Total + oConceptos.Item("DPEND").Total)
            mExento = IIf(oConceptos.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Multiplying by 30 and dividing by 30 leaves one unit per day. With unit 250 and 15
            ' days, the exemption is 3750.
            mExento = (mExento * 30)
            mExento = mExento / 30 * vDias
            Dim mTotal As Double = 0
            ' 45 is reset first, so an exception further on leaves it at 0 rather than at a
            ' previous run's value.
            oConceptos.Item("45").Total = mTotal
            If oConceptos.Item("45").Capturado Then
                mTotal = oConceptos.Item("45").Cap1
                oConceptos.Item("45").Total = mTotal
                oConceptos.Item("49").Total = oConceptos.Item("45").Total
                oConceptos.Item("EX49").Total = mTotal
                oConceptos.Item("49").Exento = mTotal
                oConceptos.Item("49").Gravado = oConceptos.Item("49").Total - oConceptos.Item("49").Exento
            Else
                Dim arrGratif As Double
                ' A worker type whose first trimmed character is "S" uses ValesDespensaSp; every
                ' other type uses ValesDespensaCp.
                If Mid(mTrab.TipoTrabajador.Trim, 1, 1) = "S" Then
                    arrGratif = gPARAMS02.ValesDespensaSp
                Else
                    arrGratif = gPARAMS02.ValesDespensaCp
                End If
                ' With SueldoDiario 400, 15 days and a factor of 0.1, the Total is 600. That is
                ' within 3750, so 49 is 600, fully exempt.
                mTotal = (mTrab.SueldoDiario * vDias) * arrGratif
                oConceptos.Item("45").Total = mTotal
                ' The exempt part is the smaller of the amount and the daily-unit limit, and the
                ' remainder becomes 49's Gravado.
                Dim mExentoVales As Double = IIf(oConceptos.Item("45").Total <= mExento, oConceptos.Item("45").Total, mExento)
                oConceptos.Item("49").Total = oConceptos.Item("45").Total
                oConceptos.Item("EX49").Total = mExentoVales
                oConceptos.Item("49").Exento = mExentoVales
                oConceptos.Item("49").Gravado = oConceptos.Item("49").Total - oConceptos.Item("49").Exento
            End If
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 45A, fully taxable and added to PGR1. A captured Cap2 is taken as it is.
    ''' Otherwise a monthly Cap1 is prorated over the days DVIG + DVAC + SEPD + DPEND − DAUS + DIASO
    ''' and capped at 30 minimum or UMA days. An uncaptured 45A ends at 0.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mTRABAJADOR

                With mCONCEPTOS

                    Dim oConceptosMensuales As CLS_COLLECTION_CONCEPTOS = mANUALES
                    Dim mPERIOD As CLS_PERIODO = mPERIODO
                    Dim DIAS_A_LABORAR As Double

                    .Item("45A").Total = 0

                    mTRABAJADOR.LoadKardexBasico()

                    Dim DIAS_TOTAL As Double = System.DateTime.DaysInMonth(Year(mPERIOD.FechaInicial), Month(mPERIOD.FechaInicial))

                    ' TOTAL_DIAS depends on DVAC, which p_20A_VacacionesProporcion sets earlier in
                    ' ProcesarCalculoFiniquito.
                    Dim TOTAL_DIAS As Double = mCONCEPTOS.Item("DVIG").Total + _
                        mCONCEPTOS.Item("DVAC").Total + _
                        mCONCEPTOS.Item("SEPD").Total + _
                        mCONCEPTOS.Item("DPEND").Total
                    TOTAL_DIAS = TOTAL_DIAS - mCONCEPTOS.Item("DAUS").Total
                    TOTAL_DIAS = TOTAL_DIAS + mCONCEPTOS.Item("DIASO").Total

                    Dim ACUMULADO_DIAS As Double = oConceptosMensuales.Item("DVIG").AcumuladoMensual + _
                        oConceptosMensuales.Item("DVAC").AcumuladoMensual + _
                        oConceptosMensuales.Item("SEPD").AcumuladoMensual + _
                        oConceptosMensuales.Item("DPEND").AcumuladoMensual
                    ACUMULADO_DIAS = ACUMULADO_DIAS - oConceptosMensuales.Item("DAUS").AcumuladoMensual
                    ACUMULADO_DIAS = ACUMULADO_DIAS + oConceptosMensuales.Item("DIASO").AcumuladoMensual

                    Dim mEXENTO As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    mEXENTO = mEXENTO * 30
                    ' Math.Round rounds half to even: a unit of 250.35 gives 7510.5, which rounds
                    ' to 7510.
                    mEXENTO = Math.Round(mEXENTO, 0)

                    If .Item("45A").Capturado Then
                        If .Item("45A").Cap2 <> 0 Then
                            .Item("45A").Total = .Item("45A").Cap2
                        Else
                            ' With Cap1 3000 and 20 days: 3000 / 30 × 20 = 2000, well under the
                            ' cap of 7500. A Cap2 amount is never capped.
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * TOTAL_DIAS
                            If .Item("45A").Total > mEXENTO Then
                                .Item("45A").Total = mEXENTO
                            End If
                        End If
                    End If

                    .Item("PGR1").Total += .Item("45A").Total
                    .Item("45A").Exento = 0
                    .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

                End With

            End With

            Exit Function

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 49Y from the first non-zero captured Cap1 to Cap3, or else from saldo "64". If
    ''' that saldo is missing, the Total is left as it was. No exempt or taxable split is made here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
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
    ''' Only a captured 49Z is set, from its first non-zero Cap. Otherwise the Total is left
    ''' unchanged.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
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

#End Region
#Region "DEDUCCIONES FINIQUITOS"
    ''' <summary>
    ''' Overridable so a derived class can replace the finiquito ISR step. The base version passes
    ''' everything, including the finiquito's AplicaPagoSubs flag, to CalculaISRFiniquitoIncisoC.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
            ByVal AplicaPagoSubs As Boolean)
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 53 takes a captured Cap1, or else concept 45's Total floored at 0. It therefore
    ''' has to run after p_45_ValesDespensa_FIN, as it does in ProcesarCalculoFiniquito.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim mAnualACumulado As Double = 0
            Dim mConcepto As CLS_CONCEPTO
            Dim mColCncp As CLS_COLLECTION_CONCEPTOS
            mAnualACumulado = mANUALES.Item("54B").AcumuladoAnual

            mConcepto = mCONCEPTOS.Item("54B")
            mColCncp = mCONCEPTOS

            If mConcepto.Capturado Then
                If mConcepto.Cap1 <> 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf mConcepto.Cap2 <> 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf mConcepto.Cap3 <> 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
            Else
                ' The refund is both saldos plus twice this run's 42, less 54B already deducted in
                ' the year. With saldos 5000 and 4000, 42 of 200 and 1000 accumulated: 9000 + 400
                ' − 1000 = 8400. Only saldo "54" is checked before the sum.
                If Not mSALDOS.Item("54") Is Nothing Then
                    mConcepto.Total = (mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo) + (mColCncp.Item("42").Total * 2) - mAnualACumulado
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets deduction 58 to zero, then to a captured Cap1, or, when DVIG is non-zero, by company
    ''' and category rules. In those rules a fixed CuotaSindicalMonto comes first, then 3% of wages
    ''' for company "003", then twice the monthly amount less 58A for company "009".
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTrab As CLS_TRABAJADORc
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim oConceptosMes As CLS_COLLECTION_CONCEPTOS
        Dim mExento As Double
        Try
            oConceptos = mCONCEPTOS
            mTrab = mTRABAJADOR
            oConceptosMes = mANUALES
            mExento = IIf(oConceptos.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            oConceptos.Item("58").Total = 0
            If oConceptos.Item("58").Capturado Then
                oConceptos.Item("58").Total = oConceptos.Item("58").Cap1
            Else
                If oConceptos.Item("DVIG").Total <> 0 Then
                    ' And binds tighter than Or, so this reads as (category "S" and monto non-zero
                    ' and company not in the listed codes) or (company "005" with branch not
                    ' "005"). The second group alone is enough, whatever the category or monto.
                    If mTrab.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTrab.ClaveCompania.Trim <> "001" And mTrab.ClaveCompania.Trim <> "002" And mTrab.ClaveCompania.Trim <> "003" And mTrab.ClaveCompania.Trim <> "004" And mTrab.ClaveCompania.Trim <> "006" And mTrab.ClaveCompania.Trim <> "012" And mTrab.ClaveCompania.Trim <> "009") Or (mTrab.ClaveCompania.Trim = "005" And mTrab.ClaveSucursal.Trim <> "005") Then
                        oConceptos.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf mTrab.CategoriaFactor.Trim = "S" Then
                        If mTrab.ClaveCompania.Trim = "003" Then
                            ' With SueldoDiario 400 and DNOM 15: 400 × 0.03 × 15 = 180.
                            oConceptos.Item("58").Total = mTrab.SueldoDiario * 0.03 * oConceptos.Item("DNOM").Total
                        End If
                        If mTrab.ClaveCompania.Trim = "009" And oConceptos.Item("DNOM").Total > 0 Then
                            ' With CuotaSindicalMonto 50 and 69 of 58A already taken this month:
                            ' 100 − 69 = 31. If the accumulated amount exceeds 100, the result is
                            ' negative.
                            oConceptos.Item("58").Total = ((gPARAMS02.CuotaSindicalMonto * 2) - oConceptosMes.Item("58A").AcumuladoMensual)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For companies "009" and "012", category "S" and at least one DNOM day, 58A takes a captured
    ''' Cap1. Otherwise it tops up the month's accumulated 58A to 69: with 40 accumulated the Total
    ''' is 29. At 69 or above the Total is left as it was.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTrab As CLS_TRABAJADORc
            Dim mConc As CLS_COLLECTION_CONCEPTOS
            Dim mConcMEN As CLS_COLLECTION_CONCEPTOS
            mConc = mCONCEPTOS
            mConcMEN = mANUALES
            mTrab = mTRABAJADOR
            With mConc
                If mTrab.ClaveCompania.Trim = "009" Or mTrab.ClaveCompania.Trim = "012" Then
                    If mTrab.CategoriaFactor.Trim = "S" And (.Item("DNOM").Total >= 1) Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        ElseIf mConcMEN.Item("58A").AcumuladoMensual < 69 Then
                            .Item("58A").Total = 69 - mConcMEN.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rules as p_58A but for 58B with a monthly ceiling of 5. With 2 accumulated the Total is
    ''' 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTrab As CLS_TRABAJADORc
            Dim mConc As CLS_COLLECTION_CONCEPTOS
            Dim mConcMEN As CLS_COLLECTION_CONCEPTOS
            mConc = mCONCEPTOS
            mConcMEN = mANUALES
            mTrab = mTRABAJADOR
            With mConc
                If mTrab.ClaveCompania.Trim = "009" Or mTrab.ClaveCompania.Trim = "012" Then
                    If mTrab.CategoriaFactor.Trim = "S" And (.Item("DNOM").Total >= 1) Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        ElseIf mConcMEN.Item("58B").AcumuladoMensual < 5 Then
                            .Item("58B").Total = 5 - mConcMEN.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction 66 applies only when deduction 56 is non-zero in this run; otherwise it is 0. A
    ''' captured 66 takes its first non-zero Cap, and 0 if none. Otherwise it tops the bimestral
    ''' accumulated 66 up to PolizaSeguroInfonavit: a policy of 100 with 30 accumulated gives 70.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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
                        If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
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
#End Region
    ''' <summary>
    ''' Deduction 99 is only set from a captured Cap1; otherwise its Total is left unchanged.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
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
    ''' Counts type 'I' absences into DINCAP unless a captured Cap1 is given. Overridable so a
    ''' derived class can change the counting.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO

            Dim INI_INCAPACIDADES As Date
            Dim FIN_INCAPACIDADES As Date
            Dim nDays As Integer = 0

            If oConceptos.Item("DINCAP").Capturado Then
                oConceptos.Item("DINCAP").Total = oConceptos.Item("DINCAP").Cap1
            Else

                ' A setting of "A" counts within the period's cut-off dates; any other value uses
                ' the period's start and end dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    INI_INCAPACIDADES = mPer.FechaCorteInicial
                    FIN_INCAPACIDADES = mPer.FechaCorteFinal
                Else
                    INI_INCAPACIDADES = mPer.FechaInicial
                    FIN_INCAPACIDADES = mPer.FechaFinal
                End If


                ' When the worker's last movement falls inside the window, counting starts there.
                ' With a window of days 1 to 15 and a movement on day 8, only days 8 to 15 are
                ' counted.
                If mTrab.FechaUltimoMov >= INI_INCAPACIDADES And mTrab.FechaUltimoMov <= FIN_INCAPACIDADES Then
                    INI_INCAPACIDADES = mTrab.FechaUltimoMov
                End If

                Dim tAUSENTISMOS As System.Data.DataTable
                Dim rAUSENTISMOS() As System.Data.DataRow
                Dim StrFiltro As String



                tAUSENTISMOS = mTrab.GetAusentismos

                If Not tAUSENTISMOS Is Nothing Then
                    ' Each matching row counts as one day, and both window ends are inclusive.
                    ' With no absence table, DINCAP becomes 0.
                    StrFiltro = "(fecha_ausentismo>=#" & Format(INI_INCAPACIDADES, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(FIN_INCAPACIDADES, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                    rAUSENTISMOS = tAUSENTISMOS.Select(StrFiltro)

                    nDays = rAUSENTISMOS.Length
                End If


                oConceptos.Item("DINCAP").Total = nDays
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absences into DIASF. A captured Cap1 wins and returns at once. Without a
    ''' capture, the count happens only when PagoVigencia is "NO"; otherwise DIASF is left
    ''' unchanged.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim nDays As Integer = 0

            If oConceptos.Item("DIASF").Capturado Then
                oConceptos.Item("DIASF").Total = oConceptos.Item("DIASF").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then

                Dim INI_AUSENTISMOS As Date
                Dim FIN_AUSENTISMOS As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    INI_AUSENTISMOS = mPer.FechaCorteInicial
                    FIN_AUSENTISMOS = mPer.FechaCorteFinal
                Else
                    INI_AUSENTISMOS = mPer.FechaInicial
                    FIN_AUSENTISMOS = mPer.FechaFinal
                End If

                If mTrab.FechaUltimoMov >= INI_AUSENTISMOS And mTrab.FechaUltimoMov <= FIN_AUSENTISMOS Then
                    INI_AUSENTISMOS = mTrab.FechaUltimoMov
                End If

                Dim strSQLIncapacidades As String
                ' The count is every row of gdtFALTAS whose cve146 equals the trimmed worker key,
                ' with no date condition in the filter.
                strSQLIncapacidades = "(cve146='" & mTrab.Clave.Trim & "')"

                nDays = gdtFALTAS.Select(strSQLIncapacidades).Length
                ' Payroll type "1" is limited to 6 days, so 8 matching rows give 6. Cap1 and Total
                ' both receive the count.
                If mTrab.ClaveTipoNomina.Trim = "1" And nDays > 6 Then
                    nDays = 6
                End If

                oConceptos.Item("DIASF").Cap1 = nDays
                oConceptos.Item("DIASF").Total = nDays

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVIG, the days worked. A non-zero Cap1 or a capture takes Cap1. Otherwise the value is
    ''' DiasTrabajados minus DVAC, limited to 15 minus DVAC when PagoConfianza is on, the worker
    ''' type is not "SA", the period is a month end, Dias is at least 15 and more than 15 days were
    ''' worked.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTrab As CLS_TRABAJADORc
        Try
            mTrab = mTRABAJADOR
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oConceptos.Item("DVIG").Cap1 <> 0 Or oConceptos.Item("DVIG").Capturado Then
                oConceptos.Item("DVIG").Total = oConceptos.Item("DVIG").Cap1
            ElseIf gPARAMS02.PagoConfianza Then

                If mTrab.TipoTrabajador.Trim <> "SA" And mPer.IsMesFin Then
                    If mPer.Dias >= 15 And mTrab.DiasTrabajados > 15 Then
                        ' With DiasTrabajados 16, Dias 16 and DVAC 3, DVIG is 15 − 3 = 12 instead
                        ' of 13.
                        oConceptos.Item("DVIG").Total = 15 - oConceptos.Item("DVAC").Total
                    Else
                        oConceptos.Item("DVIG").Total = mTrab.DiasTrabajados - oConceptos.Item("DVAC").Total
                    End If
                Else
                    oConceptos.Item("DVIG").Total = mTrab.DiasTrabajados - oConceptos.Item("DVAC").Total
                End If
            Else
                oConceptos.Item("DVIG").Total = mTrab.DiasTrabajados - oConceptos.Item("DVAC").Total
            End If

            ' Vacation days larger than days worked would give a negative count, so DVIG is
            ' floored at 0.
            If oConceptos.Item("DVIG").Total < 0 Then oConceptos.Item("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO

            Dim mes As Integer = CInt(mPer.FechaCorteFinal.Month.ToString) - 1
            Dim ano As Integer = CInt(mPer.FechaCorteFinal.Year.ToString)

            If mes <= 0 Then
                mes = 12
                ano = ano - 1
            End If

            Dim FECHA_INI As Date = CDate("23" & "/" & mes & "/" & ano)
            Dim FECHA_FIN As Date = CDate("22" & "/" & mPer.FechaCorteFinal.Month.ToString & "/" & mPer.FechaCorteFinal.Year.ToString)

            Dim tAUSENTISMOS As System.Data.DataTable
            Dim rAUSENTISMOS() As System.Data.DataRow
            Dim StrFiltro As String
            Dim nDays As Integer

            tAUSENTISMOS = mTrab.GetAusentismos

            If Not tAUSENTISMOS Is Nothing Then
                ' Counts absences of types F, I, O, P, R, S and PE between the period's cut-off
                ' dates, both inclusive, in the #MM/dd/yyyy# form DataTable.Select expects.
                StrFiltro = "(fecha_ausentismo>=#" & Format(mPer.FechaCorteInicial, "MM/dd/yyyy") & "#) " & _
                            "AND (fecha_ausentismo<=#" & Format(mPer.FechaCorteFinal, "MM/dd/yyyy") & "#) " & _
                            "AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                rAUSENTISMOS = tAUSENTISMOS.Select(StrFiltro)
                nDays = rAUSENTISMOS.Length
            End If

            ' DAUS is overwritten, but DVIG is reduced cumulatively, so this must run once per
            ' calculation and after DVIG is set. With DVIG 15 and 3 absences, DVIG becomes 12, and
            ' it never goes below 0.
            oConceptos.Item("DAUS").Total = 0
            oConceptos.Item("DAUS").Total = nDays
            With oConceptos.Item("DVIG")
                .Total -= oConceptos.Item("DAUS").Total
                If oConceptos.Item("DVIG").Total < 0 Then
                    oConceptos.Item("DVIG").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net payment TOTA to whole units and books the difference as REDO, added to the
    ''' deductions so that PERC − DEDU still equals the rounded TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                Dim lTOTA_ENTERO As Double = .Item("TOTA").Total

                ' Math.Round rounds half to even. A net of 8000.40 gives TOTA 8000, REDO 0.40 and
                ' DEDU up by 0.40. A net of 8000.60 gives 8001 and REDO −0.40, which lowers DEDU.
                ' A net of 8000.50 gives 8000.
                lTOTA_ENTERO = Math.Round(lTOTA_ENTERO, 0)
                Dim lREDONDEO As Double = .Item("TOTA").Total - lTOTA_ENTERO
                lREDONDEO = Math.Round(lREDONDEO, 2)

                .Item("REDO").Total = lREDONDEO
                .Item("TOTA").Total = lTOTA_ENTERO
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Passes the three arguments unchanged to EXENTOS_INDEMNIZACION_G_ and only adds this
    ''' routine's own error message.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

#Region "CALCULO_FINIQUITOS"
    ''' <summary>
    ''' Runs the whole finiquito for one worker over one shared concept collection. Day counters
    ''' come first because earnings read them, and earnings come before the perception, exempt and
    ''' PGR1 totals. Those totals come before loans and deductions, ISR, the remaining deductions,
    ''' the provisions and the final PERC, DEDU and CHEQ totals. Reordering calls breaks the
    ''' dependencies noted in the routines, such as 20A before 21 and 45A, 40B before 41C, 45 before
    ''' 53, and 56 before 66.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, _
                                    ByVal LiqPrestamos As Boolean)
        Try
            ' The counters fill DIASF, DINCAP, DAUS, DVAC, DVIG, DNOM and, for weekly payrolls,
            ' SEPD. The earning routines below read these totals.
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
            ' The seventh-day counter runs only for a "SEMANAL" period whose payroll type is not
            ' "6".
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            ' The "F" argument is passed to the shared routines in every call that takes it.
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
            ' 20A overwrites DVAC and may mark 21 as captured, so it must stay after
            ' c_DVAC_DiasDeVacaciones and before p_21_PRIMA_VACACIONAL_FIN_ and
            ' p_45A_ComplementoVales_FIN_.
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
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' This runs after 32, 32A, 32B and 33 so that their Totals are already set.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Each call up to this point adds its own taxable share to PGR1. The totalling
            ' routines that follow then work on the complete set of earnings.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' ISR runs after perceptions, exempt amounts and the PGR1 total are known, and before
            ' the other deductions.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Deduction 56 is calculated only when days were worked. Deduction 66 below depends on
            ' it and is guarded by the same condition.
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
            'Comienzan los Conceptos de Provisión (PROVISION DE IMSS,INFONAVIT,AGUINALDO,VACACIONES,SAR)
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC is calculated again after the provisions and deductions, then DEDU, then the
            ' electronic-payroll totals.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            ' Only an exception that a called routine does not catch itself reaches here. It stops
            ' every call after the one that failed.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub
#End Region
End Class
