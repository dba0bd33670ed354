''' <summary>
''' Works out the settlement payroll for one worker. Day counts, earnings, deductions and provisions
''' are all written as Total, Exento, Gravado and Cap1–Cap3 values into one shared
''' CLS_COLLECTION_CONCEPTOS keyed by concept code. Earnings methods split each amount into an
''' exempt part, capped by daily values from gPARAMS02 (UMA_Diario or SalarioMinimoDf), and a
''' taxable part, which many of them also add to the running PGR1 total. ProcesarCalculoFiniquito
''' fixes the call order, because later methods read totals that earlier ones wrote: DVIG, DNOM,
''' DVAC and DAUS for days, EX10 and EX17 for overtime caps, 42 and EX44 for the savings fund. Most
''' methods catch their own exceptions, show a message box and return, so the run goes on with
''' whatever values were already written; only the orchestrator rethrows.
''' </summary>
Public Class CLS_NOMINA_BASE_fin
    Inherits CLS_NOMINA_BASE

    Private OPERACION As String

    ''' <summary>
    ''' Computes overtime (concept 10, with EX10), triple-time hours (11) and the double-paid day
    ''' concepts 17 and 18. The exempt parts of 10, 17 and 18 share a single cap, filled in that
    ''' order, and anything over the cap is added to PGR1. mCONCEPTOSHrs and mPERIODO are not read.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim trabj As CLS_TRABAJADOR = mTRABAJADOR
                ' Only 10, 11 and EX10 are zeroed here. If 10 is not captured, EX10 is therefore 0
                ' when the 17 and 18 caps subtract it; 17, 18, EX17 and EX18 keep their incoming
                ' values unless their own branch rewrites them.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' The cap multiplier comes from concept 10's Cap1 alone, even when 10 is not
                ' captured, and it is reused for 17 and 18. For example, Cap1 = 6 hours gives 1
                ' and Cap1 = 10 gives 2, which doubles every cap below.
                Dim multiplicador As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then
                    ' Cap1 holds hours and Cap2 holds a fixed amount, and exactly one of them must
                    ' be nonzero. With 400 daily salary and Cap1 = 4, the total is 400/8 × 2 × 4 =
                    ' 400. If both are zero or both are set, Total stays at the 0 set above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = (trabj.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    Dim tope_UMA As Double = 0
                    ' The cap is five times the chosen daily value (UMA when Exento_UMA is set,
                    ' otherwise the minimum wage parameter), scaled by the multiplier. With a
                    ' daily value of 100 and multiplier 1, the cap is 500.
                    tope_UMA = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * multiplicador

                    ' A worker at or below the minimum wage parameter gets the whole amount
                    ' exempt, and nothing is added to PGR1.
                    If trabj.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Above the minimum wage, at most half is exempt, up to the cap. With a
                        ' total of 1000 and a cap of 500, half is 500, which is within the cap, so
                        ' 500 is exempt and 500 is taxed. With 1400, half is 700, so exempt is
                        ' held at 500 and PGR1 gains 900.
                        If .Item("10").Total / 2 <= tope_UMA Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = tope_UMA
                            .Item("PGR1").Total += .Item("10").Total - tope_UMA
                            .Item("10").Exento = tope_UMA
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                If .Item("11").Capturado Then
                    ' Concept 11 is hourly pay times three times Cap1 hours. None of it is exempt,
                    ' so the whole amount goes to PGR1.
                    .Item("11").Total = (trabj.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                If .Item("17").Capturado Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Concept 17 uses Cap1 as days paid at double the daily salary, or Cap2 as
                        ' a fixed amount. When neither rule fits, Total is left as it came in.
                        .Item("17").Total = (trabj.SueldoDiario * 2) * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    Dim tope_UMA As Double = 0
                    tope_UMA = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * multiplicador

                    If trabj.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' 17 may use only the room that EX10 left under the same cap. With EX10 =
                        ' 300, a cap of 500 and a 17 total of 600, the test is 300 + 300 > 500, so
                        ' EX17 = 200 and PGR1 gains 400.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= tope_UMA Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = (tope_UMA - .Item("EX10").Total)
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = tope_UMA - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If


                End If

                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = (trabj.SueldoDiario * 2) * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If


                    Dim tope_UMA As Double = 0
                    tope_UMA = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * multiplicador

                    If trabj.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' 18 competes for whatever room remains after both EX10 and EX17 have been
                        ' taken from the cap.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= tope_UMA Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = tope_UMA - .Item("EX10").Total - .Item("EX17").Total
                            ' The room left can come out negative once EX10 and EX17 have used up
                            ' the cap, so EX18 is floored at zero. In that case the whole of 18
                            ' goes to PGR1.
                            If .Item("EX18").Total < 0 Then .Item("EX18").Total = 0
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = .Item("EX18").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If

                        If .Item("EX18").Total <= 0 Then .Item("EX18").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            ' The error is only displayed, and the caller continues with any concepts already half
            ' updated; the same pattern is used by the other calculation methods in this class.
            MessageBox.Show("HORAS_EXTRAS_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the Sunday premium (19) as days × daily salary × gPARAMS02.PrimaDominical. The
    ''' exempt part is capped at one daily parameter value per day counted, and any excess goes to
    ''' PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim trabj As CLS_TRABAJADORc = mTRABAJADOR
                ' Nothing is touched unless a day count was entered or the concept is flagged as
                ' captured.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                    ' Cap2 takes priority and skips the department, position, worker-type and
                    ' rest-day exclusions, which apply only to the Cap1 branch.
                    If .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = .Item("19").Cap2 * (trabj.SueldoDiario) * gPARAMS02.PrimaDominical
                        Dim tope_UMA As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' With a daily salary of 800, a premium factor of 0.25, 2 days and an
                        ' assumed daily value of 150, the total is 400 and the cap is 300. EX19 is
                        ' then 300 and PGR1 gains 100. A 400 salary would give a total of 200,
                        ' which is fully exempt.
                        If .Item("19").Total > (tope_UMA * .Item("19").Cap2) Then
                            .Item("EX19").Total = tope_UMA * .Item("19").Cap2
                            .Item("PGR1").Total += .Item("19").Total - (tope_UMA * .Item("19").Cap2)
                            .Item("19").Exento = tope_UMA * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then
                        'AQUI SE VALIDA SI EL DESCANSO COINCIDE CON LOS NO PAGA PRIMA DOMINICAL
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, trabj.TipoTrabajador.Trim) <> 0 Then .Item("19").Capturado = False : Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, trabj.ClaveDepartamento.Trim) <> 0 Then .Item("19").Capturado = False : Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, trabj.ClavePuesto.Trim) <> 0 Then .Item("19").Capturado = False : Exit Function
                        ' A worker whose first or second rest day is "DOMINGO" receives no premium
                        ' through the Cap1 path.
                        If trabj.Descanso1.Trim = "DOMINGO" Or trabj.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : Exit Function

                        .Item("19").Total = .Item("19").Cap1 * trabj.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim tope_UMA As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > tope_UMA * .Item("19").Cap1 Then
                            .Item("EX19").Total = tope_UMA * .Item("19").Cap1
                            .Item("PGR1").Total += .Item("19").Total - (tope_UMA * .Item("19").Cap1)
                            .Item("19").Exento = tope_UMA * .Item("19").Cap1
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
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes paid vacation days for the settlement (20A) and stores the days in DVAC. It also
    ''' seeds the vacation premium concept 21 with those days so that the premium step treats them
    ''' as captured.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Dim trab As CLS_TRABAJADORc = mTRABAJADOR
        Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            If conceptos.Item("20A").Capturado Then
                ' When captured, Cap1 is a number of days paid at the daily salary; otherwise Cap2
                ' is taken as the amount. Either way the result is fully taxable.
                If conceptos.Item("20A").Cap1 <> 0 Then
                    conceptos.Item("20A").Total = conceptos.Item("20A").Cap1 * trab.SueldoDiario
                Else
                    conceptos.Item("20A").Total = conceptos.Item("20A").Cap2
                End If
                conceptos.Item("20A").Exento = 0
                conceptos.Item("20A").Gravado = conceptos.Item("20A").Total - conceptos.Item("20A").Exento
            Else
                ' Every settlement key other than "F09" accrues days since the last anniversary.
                ' "F09" instead takes a day count from a table looked up by whole years of
                ' service.
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    'PROPORCION DE VACACIONES
                    Dim dias As Integer
                    Dim fechaAniv As Date
                    Dim factdias As Double = 0
                    Dim vacDiario As Double
                    Dim vacPeriodo As Double
                    Dim primavacPeriodo As Double
                    Dim vacPercepcion As Double

                    fechaAniv = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    ' If the exit date falls before the anniversary returned by
                    ' fnUltimoAniversario, the anniversary one year earlier is used instead, so
                    ' the day count is never negative.
                    If mFINIQUITO.FechaBaja < fechaAniv Then fechaAniv = DateAdd(DateInterval.Year, -1, fechaAniv)
                    ' Both ends are counted, so an exit on the anniversary itself counts as 1 day.
                    dias = DateDiff(DateInterval.Day, fechaAniv, mFINIQUITO.FechaBaja) + 1
                    ' With PrestacionVacaciones = 12 and 146 days, the accrual is 12/365 × 146 =
                    ' 4.8 days. At a daily salary of 300 that is 1440. factdias is 0, so it adds
                    ' nothing.
                    vacDiario = trab.PrestacionVacaciones / 365
                    vacPeriodo = factdias + (vacDiario * dias)
                    vacPercepcion = vacPeriodo * trab.SueldoDiario
                    primavacPeriodo = conceptos.Item("20A").Total * (trab.PrestacionPrimaVacacional / 100)
                    ' Cap1 is overwritten with the accrued days, which are fractional, and the
                    ' rest of the method reads them from there.
                    conceptos.Item("20A").Cap1 = vacPeriodo
                    conceptos.Item("20A").Total = vacPercepcion
                    conceptos.Item("20A").Exento = 0
                    conceptos.Item("20A").Gravado = conceptos.Item("20A").Total - conceptos.Item("20A").Exento

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' Years are whole 365-day blocks of inclusive service, and at least 1. For
                    ' example, 800 days gives 2 and 200 days gives 1.
                    Dim anos As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    anos = anos \ 365
                    anos = Decimal.Truncate(anos)
                    anos = CInt(IIf(anos <= 0, 1, anos))
                    Dim Vacaciones As Double = 0
                    ' The vacation days come from the VACACIONES_DIF column of the first returned
                    ' row, and a DBNull becomes 0. A Nothing table leaves 0 days; an empty table
                    ' throws on Rows(0), which lands in the Catch before DVAC is set.
                    Dim fact As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", anos)
                    If fact IsNot Nothing Then
                        Dim fact_reg As DataRow = fact.Rows(0)
                        Vacaciones = CDbl(IIf(Not IsDBNull(fact_reg.Item("VACACIONES_DIF")), fact_reg.Item("VACACIONES_DIF"), 0))
                    End If
                    conceptos.Item("20A").Cap1 = Vacaciones
                    conceptos.Item("20A").Total = Vacaciones * trab.SueldoDiario
                    conceptos.Item("20A").Exento = 0
                    conceptos.Item("20A").Gravado = conceptos.Item("20A").Total - conceptos.Item("20A").Exento
                End If
            End If

            ' DVAC receives the vacation days and overwrites any earlier day-count value.
            ' c_DVIG_DiasTrabajados_FIN and p_45A_ComplementoVales_FIN_ read it.
            mCONCEPTOS.Item("DVAC").Total = conceptos.Item("20A").Cap1

            ' Concept 21 is seeded only when nothing was entered for it (Cap3 = 0, Cap1 = 0 and
            ' not captured). Setting Capturado sends p_21_PRIMA_VACACIONAL_FIN_ down its captured
            ' branch with these days.
            If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    mCONCEPTOS.Item("21").Cap1 = conceptos.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the worker's outstanding vacation balance (20B) at the daily salary, fully taxable. The
    ''' days come either from the captured Cap1 or from gdtVACACIONESSALDOS.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim trab As CLS_TRABAJADORc = mTRABAJADOR
                Dim fin As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO = mFINIQUITO
                Dim dias_vac As Integer = 0
                Dim prestacion As Integer = 0
                Dim duracion As Integer = 0
                If .Item("20B").Capturado Then
                    dias_vac = .Item("20B").Cap1
                Else
                    If fin.PagaVac = "SI" Then
                        ' The balance is looked up only when the settlement's PagaVac is "SI".
                        ' Only the first row matching the worker key is used; with no match, all
                        ' three counters stay 0.
                        Dim dt_rows As DataRow() = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & fin.ClaveTrabajador & "'")
                        If dt_rows.Length > 0 Then
                            ' SALDO is stored into an Integer, so a fractional balance is rounded
                            ' to whole days before it is paid.
                            dias_vac = dt_rows(0).Item("SALDO")
                            prestacion = dt_rows(0).Item("PRESTACION")
                            duracion = dt_rows(0).Item("DURACION")
                            .Item("20B").Cap1 = dias_vac
                            .Item("20B").Cap2 = prestacion
                            .Item("20B").Cap3 = duracion
                        End If
                    End If
                End If
                ' These assignments run on every path. In the captured path they zero Cap2 and
                ' Cap3, because prestacion and duracion stay 0 there.
                .Item("20B").Cap1 = dias_vac
                .Item("20B").Cap2 = prestacion
                .Item("20B").Cap3 = duracion
                .Item("20B").Total = dias_vac * trab.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses how the vacation premium is computed. If concept 21 is captured or has a Cap3, Cap2
    ''' is refreshed from the worker's f_pvaca and the captured routine runs; otherwise the
    ''' proportional routine runs.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim trab As CLS_TRABAJADORc = mTRABAJADOR
                Dim per As CLS_PERIODO = mPERIODO
                Dim conAnual As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                ' p_20A_VacacionesProporcion can flip Capturado to True, so whether it ran first
                ' decides which routine is chosen here.
                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    .Item("21").Cap2 = trab.f_pvaca
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(trab, per, mCONCEPTOS, conAnual)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(trab, per, mCONCEPTOS, conAnual)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the year-end bonus (30) for the settlement and splits it against a yearly exempt
    ''' cap reduced by what EX30 has already used this year. PGR1 is not touched here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim trab As CLS_TRABAJADOR = mTRABAJADOR
                Dim fecha1 As Date
                Dim dias As Integer
                Dim factor_dia As Double
                Dim aguinaldo As Double
                Dim tope_uma As Double
                If .Item("30").Capturado Then
                    ' When captured, Cap1 and Cap2 are both treated as amounts, Cap1 first, unlike
                    ' the day-based Cap1 of other concepts.
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' The year comes from FechaBaja, so the count starts on 1 January of the
                    ' year of exit. "01/01" reads the same in day-first and month-first cultures.
                    fecha1 = CDate("01/01/" + mFINIQUITO.FechaBaja.Year.ToString)
                    ' A worker hired during the exit year starts counting from the hire date
                    ' instead.
                    If mFINIQUITO.FechaIngreso >= fecha1 Then fecha1 = mFINIQUITO.FechaIngreso
                    Dim dtausent As DataTable
                    Dim newFilter As String
                    Dim dias_aus As Integer = 0
                    Dim dias_incap As Integer = 0
                    dtausent = trab.GetAusentismos
                    If dtausent IsNot Nothing Then
                        ' Each absence row of type F, P, X or S inside the range removes one day.
                        newFilter = "(fecha_ausentismo>=#" + Format(fecha1, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        dias_aus = dtausent.Select(newFilter).Length
                    End If
                    If gdtINCAPACIDADES IsNot Nothing Then
                        ' Each disability row for this worker in gdtINCAPACIDADES within the same
                        ' range also removes one day.
                        newFilter = "(CLAVE_TRABAJADOR = '" + trab.Clave + "') and (fecha>='" & Format(fecha1, "dd/MM/yyyy") & "' and fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"
                        dias_incap = gdtINCAPACIDADES.Select(newFilter).Length
                    End If

                    ' Both ends are counted. For example, a 120-day span with 3 absences and 2
                    ' disability rows gives 115 days.
                    dias = DateDiff(DateInterval.Day, fecha1, mFINIQUITO.FechaBaja) + 1 - (dias_aus + dias_incap)
                    ' With PrestacionAguinaldo = 15, the factor is 15/365 ≈ 0.0411 days per day.
                    ' So 115 days earn about 4.73 days, which is about 1417.8 at a daily salary of
                    ' 300; Cap1 keeps the 4.73.
                    factor_dia = trab.PrestacionAguinaldo / 365
                    aguinaldo = factor_dia * dias * trab.SueldoDiario
                    .Item("30").Cap1 = factor_dia * dias
                    .Item("30").Total = aguinaldo
                End If

                ' The yearly cap is 30 daily values minus the EX30 already accumulated this year,
                ' floored at zero. For example, 3000 − 1000 leaves 2000.
                tope_uma = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                tope_uma = tope_uma - mANUALES.Item("EX30").AcumuladoAnual
                tope_uma = IIf(tope_uma < 0, 0, tope_uma)


                ' With 2000 of room, a total of 2500 gives 2000 exempt and 500 taxed, while a
                ' total of 1500 is fully exempt. With no room left, everything is taxed.
                If .Item("30").Total > tope_uma And tope_uma > 0 Then
                    .Item("EX30").Total = tope_uma
                    .Item("30").Exento = tope_uma
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total <= tope_uma And tope_uma > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf tope_uma = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills indemnity concept 32 as an amount with Cap1 in days. Exento and Gravado are not set
    ''' here; c_EXENTOS_INDEMNIZACION_ runs after it in the orchestrator.
    ''' </summary>
    Public Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            If mCONCEPTOS.Item("32").Capturado Then
                ' When captured, Cap1 is days paid at the daily salary and Cap2 is a fixed amount;
                ' if both are zero, the total is 0.
                If mCONCEPTOS.Item("32").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32").Total = mCONCEPTOS.Item("32").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("32").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32").Total = mCONCEPTOS.Item("32").Cap2
                Else
                    mCONCEPTOS.Item("32").Total = 0
                End If
            Else
                ' Settlement data is checked in priority order: amount, then months at 30 days
                ' each, then days. A monthly value of 3 gives 90 days, which is 27000 at 300. If
                ' all three are zero, the concept is left as it came in.
                If mFINIQUITO.IndemnizacionMonto <> 0 Then
                    ' Cap1 is worked back into days from the amount, so reports show a day count
                    ' on every path.
                    mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                    mCONCEPTOS.Item("32").Total = mFINIQUITO.IndemnizacionMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    mCONCEPTOS.Item("32").Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndeminizacionDias
                    mCONCEPTOS.Item("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_GRATIFICACION_RETIRO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes indemnity concept 32A. When it is not captured, the days are derived from
    ''' seniority, and the result is always fully taxable at this step.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim tope_UMA As Double
            tope_UMA = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS.Item("32A").Capturado Then
                If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                Else
                    mCONCEPTOS.Item("32A").Total = 0
                End If
            Else
                Dim multiplicador As Double
                ' A year fraction of 0.49 or more rounds the years up to the next whole year;
                ' below that, the fractional years are kept. For example, 2025/365 = 5.548 becomes
                ' 6, while 1935/365 = 5.30 stays 5.30.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    multiplicador = mFINIQUITO.AntiguedadDias
                    multiplicador /= 365
                    If multiplicador - Decimal.Truncate(multiplicador) >= 0.49 Then
                        multiplicador = Decimal.Truncate(multiplicador) + 1
                    Else
                        multiplicador = mFINIQUITO.AntiguedadDias / 365
                    End If
                    mCONCEPTOS.Item("32A").Cap1 = multiplicador * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
                ' This test does not depend on the key check above and uses the same formula, so
                ' when both hold the values are simply written again. When neither holds, Cap1 and
                ' Total keep their incoming values.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    multiplicador = mFINIQUITO.AntiguedadDias
                    multiplicador /= 365
                    If multiplicador - Decimal.Truncate(multiplicador) >= 0.49 Then
                        multiplicador = Decimal.Truncate(multiplicador) + 1
                    Else
                        multiplicador = mFINIQUITO.AntiguedadDias / 365
                    End If
                    mCONCEPTOS.Item("32A").Cap1 = multiplicador * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If
            ' Exento is zeroed on every path, including the captured one, so the whole amount
            ' starts out as taxable.
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, the amount in Cap1 becomes Total. Otherwise the concept is not touched, and
    ''' Exento and Gravado are never set here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the seniority premium (33) with the daily salary capped at twice the daily
    ''' parameter chosen by AplicaUma. Exento and Gravado are left to the later exemption step.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim tope_UMA As Double
            tope_UMA = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' With a daily salary of 500 and a daily value of 200, the pay rate is capped
                    ' at 400, so a captured Cap1 of 12 days pays 4800.
                    If mTRABAJADOR.SueldoDiario > (tope_UMA * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (tope_UMA * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                ' Not captured: days per year from the settlement × capped rate × years of
                ' seniority. For example, 12 × 400 × 5 = 24000, and Cap1 records the 12.
                If mTRABAJADOR.SueldoDiario > (tope_UMA * 2) Then
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = (tope_UMA * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Puntuality bonus 40B: when captured, its amount is Cap1. In every case the current Total is
    ''' fully taxable and is added to PGR1, so calling this twice adds it twice.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado Then .Item("40B").Total = .Item("40B").Cap1
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Attendance bonus 41A prefers Cap2 over Cap1 as the amount and copies the result into 53E.
    ''' The whole amount is taxable and is added to PGR1 whether or not it was captured.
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
                    .Item("53E").Total = .Item("41A").Total
                End If
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Bonus 41C pays Cap1 days at the daily salary and mirrors that amount into 40B, overwriting
    ''' it. Only the 41C total is added to PGR1 here.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim trab As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * trab.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays out the worker's savings fund (44) as fully exempt income and sets EX44.
    ''' p_44A_LiquidacionFondoAhorroEmpresa then adds to EX44, so this method must run first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                ' When captured, the first nonzero of Cap1, Cap2 and Cap3 is the amount.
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
                    ' If there is no "54" balance, Total and Exento keep their incoming values,
                    ' and this period's concept 42 is still added on top of them.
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
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The company savings-fund payout (44A) follows the same rules as 44, using balance "54A". It
    ''' adds to EX44 rather than replacing it, so the combined exemption is 44 plus 44A.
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
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the food-voucher earning (45), caps its exempt part by a daily parameter times the
    ''' days paid less what was already paid this month, and records the exemption under 49/EX49. It
    ''' also adds to EXEN and PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                Dim trab As CLS_TRABAJADORc = mTRABAJADOR
                Dim cons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim anua As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim fecha2 As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(trab.Clave.Trim, .Ejercicio, .MesAcumula)
                Dim fecha3 As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(trab.Clave.Trim, .Ejercicio, .MesAcumula)
                Dim dias As Integer
                Dim tope_uma As Double
                ' DNOM wins over DVIG whenever it is nonzero. If both are zero the count stays 0;
                ' then SEPD and DPEND days are added.
                If cons.Item("DVIG").Total <> 0 And cons.Item("DNOM").Total = 0 Then
                    dias = cons.Item("DVIG").Total
                ElseIf cons.Item("DVIG").Total = 0 And cons.Item("DNOM").Total <> 0 Then
                    dias = cons.Item("DNOM").Total
                ElseIf cons.Item("DVIG").Total <> 0 And cons.Item("DNOM").Total <> 0 Then
                    dias = cons.Item("DNOM").Total
                End If
                dias = dias + cons.Item("SEPD").Total + cons.Item("DPEND").Total
                tope_uma = IIf(cons.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30

                ' The monthly value is reduced back to a daily one and scaled by the days. For
                ' example, a daily value of 100 gives 3000/30 × 15 = 1500 for 15 days.
                tope_uma = (tope_uma / 30) * dias

                Dim desp As Double = 0.0F

                cons.Item("45").Total = desp
                If cons.Item("45").Capturado Then
                    desp = cons.Item("45").Cap1
                Else
                    Dim factor As Double
                    ' The factor depends on whether the worker type begins with "S". The amount is
                    ' daily salary × days × factor.
                    If Mid(trab.TipoTrabajador.Trim, 1, 1) = "S" Then
                        factor = gPARAMS02.ValesDespensaSp
                    Else
                        factor = gPARAMS02.ValesDespensaCp
                    End If
                    desp = trab.SueldoDiario * dias * factor
                End If

                cons.Item("45").Total = desp
                ' A nonzero Cap2 skips the whole exemption split, so 45 keeps its total but EX49,
                ' EXEN and PGR1 are not updated.
                If desp <> 0 And cons.Item("45").Cap2 = 0 Then

                    If tope_uma > 0 Then
                        ' Only the room left this month is counted. With a cap of 1500, 600
                        ' already paid and 1200 now, the exempt-eligible part drops to 900.
                        If ((desp + anua.Item("45").AcumuladoMensual) > tope_uma) Then
                            desp = Math.Max(0, tope_uma - anua.Item("45").AcumuladoMensual)
                        End If
                    End If
                    ' A fraction strictly above 0.5 rounds up and anything else rounds down, so
                    ' 12.6 becomes 13 and 12.5 becomes 12.
                    If (desp - Decimal.Truncate(desp) > 0.5) Then
                        desp = Decimal.Truncate(desp) + 1
                    Else
                        desp = Decimal.Truncate(desp)
                    End If
                    Dim Exento45 As Double
                    ' The whole amount is exempt while it plus the month's accumulated vouchers
                    ' stays within the cap; otherwise the exempt part is what the month's
                    ' accumulated vouchers leave of the cap.
                    Exento45 = IIf(tope_uma > 0, Math.Min(desp, cons.Item("45").Total), 0)
                    cons.Item("EX49").Total = Exento45
                    cons.Item("EXEN").Total += cons.Item("EX49").Total
                    ' Continuing the example, EX49 = 900 and PGR1 gains 1200 − 900 = 300. Gravado
                    ' for 49 is taken from 49's own Total, not from 45's.
                    cons.Item("PGR1").Total += cons.Item("45").Total - cons.Item("EX49").Total
                    cons.Item("49").Exento = Exento45
                    cons.Item("49").Gravado = cons.Item("49").Total - cons.Item("49").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN " + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the voucher complement 45A as a fully taxable amount added to PGR1. Total is zeroed
    ''' at the start, so it stays 0 unless the concept is captured.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim trab As CLS_TRABAJADORc = mTRABAJADOR
                Dim anua As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim per As CLS_PERIODO = mPERIODO
                .Item("45A").Total = 0
                trab.LoadKardexBasico()

                Dim dias As Double
                Dim dias_mes As Double = Date.DaysInMonth(Year(per.FechaInicial), Month(per.FechaInicial))
                ' The day basis is vigency, vacation, seventh-day and pending days, minus
                ' absences, plus DIASO days.
                dias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                dias = dias - .Item("DAUS").Total
                dias = dias + .Item("DIASO").Total

                Dim monto_acumulado As Double
                monto_acumulado = anua.Item("DVIG").AcumuladoMensual + anua.Item("DVAC").AcumuladoMensual + anua.Item("SEPD").AcumuladoMensual + anua.Item("DPEND").AcumuladoMensual
                monto_acumulado = monto_acumulado - anua.Item("DAUS").AcumuladoMensual
                monto_acumulado = monto_acumulado + anua.Item("DIASO").AcumuladoMensual

                Dim tope_Uma As Double
                ' The cap is 30 daily values (UMA when AplicaUma is "SI"), rounded to a whole
                ' amount.
                tope_Uma = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                tope_Uma = Math.Round(tope_Uma, 0)

                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Cap1 is a monthly amount prorated over the days, so 900/30 × 15 = 450,
                        ' then capped. A nonzero Cap2 is taken as the total without the cap.
                        .Item("45A").Total = (.Item("45A").Cap1 / 30) * dias
                        If .Item("45A").Total > tope_Uma Then .Item("45A").Total = tope_Uma
                    End If
                End If


                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " + ex.Message)
        End Try
    End Function

    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Y")
                ' This single-line If reads as: captured uses Cap1; otherwise the "64" balance is
                ' used when it exists; otherwise Total is left unchanged.
                If .Capturado Then .Total = .Cap1 Else If mSALDOS.Item("64") IsNot Nothing Then .Total = mSALDOS.Item("64").Saldo
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured value is applied; otherwise 49Z keeps whatever it already held.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Z")
                If .Capturado Then .Total = .Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The whole tax computation for the settlement is delegated. AplicaPagoSubs is passed through
    ''' from the settlement data by the orchestrator.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Voucher deduction 53: when captured, Cap1; otherwise it mirrors earning 45's total, with a
    ''' negative total becoming 0.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    If .Item("45").Total < 0 Then .Item("53").Total = 0 Else .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the savings-fund refund deduction 54B from the fund balances, this period's
    ''' contribution and what was already refunded this year.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim devfondo_anual As Double
            devfondo_anual = mANUALES.Item("54B").AcumuladoAnual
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
                ElseIf mSALDOS.Item("54") IsNot Nothing Then
                    ' Concept 42 is counted twice, matching p_44 and p_44A, which each add it
                    ' once. For example, 5000 + 2 × 200 − 1000 + 4000 from "54A" gives 8400.
                    ' Without a "54" balance, nothing is computed and the "54A" balance is
                    ' ignored.
                    .Total = mSALDOS.Item("54").Saldo + (mCONCEPTOS.Item("42").Total * 2) - devfondo_anual
                    If mSALDOS.Item("54A") IsNot Nothing Then .Total += mSALDOS.Item("54A").Saldo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the union-dues deduction 58. It is reset to 0 first, so any early exit leaves no
    ''' charge.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim trab As CLS_TRABAJADORc = mTRABAJADOR
                Dim tope_uma As Double

                tope_uma = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("58").Total = 0
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    ' With no vigency days the deduction stays 0.
                    If .Item("DVIG").Total = 0 Then Exit Function
                    ' Only category "S" is charged: a fixed parameter amount when one is set,
                    ' otherwise 3 % of the daily salary for each day counted.
                    If trab.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf trab.CategoriaFactor.Trim = "S" Then
                        Dim cantidad_dias As Double
                        ' Days are vigency plus pending minus absences. For example, with a daily
                        ' salary of 300 and 14 days, the charge is 9 × 14 = 126.
                        cantidad_dias = .Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total
                        .Item("58").Total = (trab.SueldoDiario * 0.03) * cantidad_dias

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function

    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim anua As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim trab As CLS_TRABAJADORc = mTRABAJADOR
                ' Applies only to company keys "009" or "012", category "S" and at least one
                ' payroll day. In any other case, 58A keeps its incoming value.
                If (trab.ClaveCompania.Trim = "009" Or trab.ClaveCompania.Trim = "012") AndAlso (trab.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1.0) Then
                    If .Item("58A").Capturado Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        ' The charge tops the month up to 69. With 40 already deducted it charges
                        ' 29, and with 69 or more it charges nothing.
                        If anua.Item("58A").AcumuladoMensual < 69 Then
                            .Item("58A").Total = (69 - anua.Item("58A").AcumuladoMensual)
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " + ex.Message)
        End Try
    End Function

    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim anua As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim trab As CLS_TRABAJADORc = mTRABAJADOR
                If (trab.ClaveCompania.Trim = "009" Or trab.ClaveCompania.Trim = "012") AndAlso (trab.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1.0) Then
                    If .Item("58B").Capturado Then
                        .Item("58B").Total = .Item("58B").Cap1
                    Else
                        ' Same rule as 58A, with a monthly ceiling of 5.
                        If anua.Item("58B").AcumuladoMensual < 5 Then
                            .Item("58B").Total = (5 - anua.Item("58B").AcumuladoMensual)
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes housing insurance 66. It is charged only when credit deduction 56 is nonzero, and
    ''' otherwise reset to 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim anua As CLS_COLLECTION_CONCEPTOS = mANUALES

                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        .Item("66").Total = .Item("66").Cap1
                    Else
                        ' Tops the bimonthly accumulation up to the PolizaSeguroInfonavit
                        ' parameter. If that parameter is already reached, the charge is 0.
                        If anua.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - anua.Item("66").AcumuladoBimestral
                        Else
                            .Item("66").Total = 0
                        End If
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts disability days (DINCAP) as absence rows of type "I" in the pay window, unless a
    ''' value was captured in Cap1.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim per As CLS_PERIODO = mPERIODO
                Dim cons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If cons.Item("DINCAP").Capturado Then
                    cons.Item("DINCAP").Total = cons.Item("DINCAP").Cap1
                Else
                    Dim d_ini As DateTime
                    Dim d_fin As DateTime
                    ' "A" selects the cut-off dates, and any other value selects the period's own
                    ' dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        d_ini = per.FechaCorteInicial
                        d_fin = per.FechaCorteFinal
                    Else
                        d_ini = per.FechaInicial
                        d_fin = per.FechaFinal
                    End If

                    ' A worker movement inside the window moves its start to that date, so days
                    ' before it are not counted.
                    If .FechaUltimoMov >= d_ini And .FechaUltimoMov <= d_fin Then
                        d_ini = .FechaUltimoMov
                    End If

                    Dim dtausent As DataTable
                    Dim newFilter As String
                    Dim dias As Integer = 0
                    ' Busca los días capturados en ausentismos en fechas de esta nómina
                    dtausent = .GetAusentismos
                    If dtausent IsNot Nothing Then
                        ' Each matching row counts as one day; when GetAusentismos returns Nothing
                        ' the count is 0.
                        newFilter = "(fecha_ausentismo>=#" + Format(d_ini, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(d_fin, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('I'))"
                        dias = dtausent.Select(newFilter).Length
                    End If
                    cons.Item("DINCAP").Total = dias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absence days (DIASF) when PagoVigencia is "NO", and stores the count in
    ''' both Cap1 and Total. If the parameter has any other value and nothing is captured, DIASF is
    ''' not touched.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim per As CLS_PERIODO = mPERIODO
                Dim cons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim dias As Integer = 0
                If cons.Item("DIASF").Capturado Then
                    cons.Item("DIASF").Total = cons.Item("DIASF").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim newFilter As String
                        Dim fecha_ini_aus As Date
                        Dim fecha_fin_aus As Date
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            fecha_ini_aus = per.FechaCorteInicial
                            fecha_fin_aus = per.FechaCorteFinal
                        Else
                            fecha_ini_aus = per.FechaInicial
                            fecha_fin_aus = per.FechaFinal
                        End If

                        If .FechaUltimoMov >= fecha_ini_aus And .FechaUltimoMov <= fecha_fin_aus Then
                            fecha_ini_aus = .FechaUltimoMov
                        End If

                        ' The count is every gdtFALTAS row whose cve146 equals the trimmed worker
                        ' key, one day per row.
                        newFilter = "(cve146='" & .Clave.Trim & "')"
                        dias = gdtFALTAS.Select(newFilter).Length


                        ' Payroll type "1" is limited to 6 days.
                        If .ClaveTipoNomina.Trim = "1" And dias > 6 Then dias = 6
                        cons.Item("DIASF").Cap1 = dias
                        cons.Item("DIASF").Total = dias
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out vigency days (DVIG) as days worked minus vacation days, floored at zero, unless
    ''' Cap1 or the captured flag supplies the value.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim trab As CLS_TRABAJADORc
        Try
            trab = mTRABAJADOR
            Dim per As CLS_PERIODO = mPERIODO
            Dim cons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If cons.Item("DVIG").Cap1 <> 0 Or cons.Item("DVIG").Capturado Then
                cons.Item("DVIG").Total = cons.Item("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then
                    'CORRECCION
                    If trab.TipoTrabajador.Trim <> "SA" And per.IsMesFin Then

                        If per.Dias >= 15 And trab.DiasTrabajados > 15 Then
                            cons.Item("DVIG").Total = 15 - cons.Item("DVAC").Total
                        Else
                            cons.Item("DVIG").Total = (trab.DiasTrabajados - cons.Item("DVAC").Total)
                        End If
                    Else

                        cons.Item("DVIG").Total = (trab.DiasTrabajados - cons.Item("DVAC").Total)
                    End If
                    'FIN DE CORRECCION
                Else
                    cons.Item("DVIG").Total = (trab.DiasTrabajados - cons.Item("DVAC").Total)
                End If
            End If
            ' Subtracting DVAC can go below zero, so the result is floored here.
            If cons.Item("DVIG").Total < 0 Then cons.Item("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + trab.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence days (DAUS) in the cut-off window and subtracts them from DVIG in place, so
    ''' it must run after DVIG is set and only once per calculation.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim cons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim per As CLS_PERIODO = mPERIODO

                Dim mes_aus As Integer = CInt(per.FechaCorteFinal.Month.ToString) - 1
                Dim anio_aus As Integer = per.FechaCorteFinal.Year.ToString
                If mes_aus <= 0 Then mes_aus = 12 : anio_aus = anio_aus - 1

                Dim fecha_ini_aus As Date = "23/" & mes_aus & "/" & anio_aus
                Dim fecha_fin_aus As Date = "22/" & per.FechaCorteFinal.Month.ToString & "/" & per.FechaCorteFinal.Year.ToString

                Dim dtausent As DataTable
                Dim newFilter As String
                Dim dias As Integer


                dtausent = .GetAusentismos
                If dtausent IsNot Nothing Then
                    ' Rows of types F, I, O, P, R, S and PE between the cut-off dates each count
                    ' as one day.
                    newFilter = "(fecha_ausentismo>=#" + Format(per.FechaCorteInicial, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(per.FechaCorteFinal, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                    dias = dtausent.Select(newFilter).Length
                End If


                cons.Item("DAUS").Total = 0
                cons.Item("DAUS").Total = dias
                With cons.Item("DVIG")
                    ' DVIG is reduced in place and floored at zero. For example, 12 vigency days
                    ' and 3 absences leave 9.
                    .Total -= cons.Item("DAUS").Total
                    If cons.Item("DVIG").Total < 0 Then cons.Item("DVIG").Total = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Rounds the net pay to a whole amount and books the difference as REDO inside deductions, so
    ''' that PERC − DEDU still equals TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                ' Math.Round rounds a midpoint to even. For example, a net of 1234.56 becomes 1235
                ' with REDO = −0.44, and DEDU falls by 0.44. A net of 1234.5 becomes 1234 with
                ' REDO = 0.5.
                Dim redondo As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim _redo As Double = (.Item("TOTA").Total - redondo)
                _redo = Math.Round(_redo, 2)
                .Item("REDO").Total = _redo
                .Item("TOTA").Total = redondo
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " + ex.Message)
        End Try
    End Function

    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The exemption split for the indemnity concepts is delegated, so it must run after
            ' they have their totals.
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs the full settlement calculation for one worker in a fixed order: day counts, then
    ''' earnings, totals of earnings, deductions and tax, provisions, and final totals. Each step
    ''' reads concepts written by the steps before it.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            ' All day-count concepts come first, because the earnings steps read DVIG, DNOM, DVAC,
            ' DAUS, SEPD and DPEND.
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
            ' The seventh-day count is computed only for SEMANAL periods; otherwise SEPD keeps
            ' whatever it held.
            If mPERIODO.Categoria.Trim = "SEMANAL" Then c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The "F" argument is passed to the shared earnings routines here and in the
            ' savings-fund and aggregate calls below.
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

            ' Overtime runs before the Sunday premium and vacations, and it resets EX10, which the
            ' later caps rely on.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Proportional vacations run after the regular vacation step and before the premium
            ' step, so that the DVAC value and the concept 21 seeding are in place.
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
            ' The indemnity exemption runs only after 32, 32A, 32B and 33 have their totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ' The savings-fund payouts come after p_42_FondoAhorro because they add concept 42's
            ' total, and 44 runs before 44A because 44A adds to the EX44 that 44 sets.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' Vouchers run after the day counts and the other earnings, because the voucher split
            ' adds to EXEN and PGR1 before those totals are recomputed.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The aggregates PERC, EXEN and PGR1 are recomputed only after every earnings concept
            ' is final, so the tax step sees the complete taxable base.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' Tax is computed after the saldo-based deductions have been applied and the earnings
            ' totals are final.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The housing credit and its insurance deduction are skipped when the worker has no
            ' vigency days.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS.Item("DVIG").Total > 0 Then d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Provisions are computed after all earnings and deductions are final.
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC is recomputed a second time, then DEDU, because steps after the first total can
            ' change concepts that feed them.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " + ex.Message)
            ' Unlike the individual steps, a failure here is shown and then rethrown, so the
            ' caller learns that the settlement did not complete.
            Throw
        End Try

    End Sub


End Class
