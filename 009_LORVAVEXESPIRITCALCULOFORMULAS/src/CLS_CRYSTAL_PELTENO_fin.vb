''' <summary>
''' Computes a worker's termination-settlement payroll by filling entries in a shared
''' CLS_COLLECTION_CONCEPTOS keyed by concept code, setting each concept's Total and, where it
''' applies, its Exento and Gravado split, and adding taxable amounts to the running PGR1 total.
''' Most methods follow one pattern: a concept marked Capturado takes its entered Cap1, Cap2 or Cap3
''' as days or as an amount, and otherwise its value is derived from SueldoDiario, the CLS_FINIQUITO
''' record, saldo collections, absence tables or the global parameters in gPARAMS02.
''' ProcesarCalculoFiniquito drives the run in a fixed order: day counters, then perceptions, then
''' perception totals, deductions and tax, then provisions and final totals, so later steps read
''' values that earlier ones wrote. Every method defined here catches its own exceptions and reports
''' them in a message box, so one failing concept does not stop the steps after it.
''' </summary>
Public Class CLS_CRYSTAL_PELTENO_fin
    Inherits LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CRYSTAL_PELTENO

    Private OPERACION As String

    ''' <summary>
    ''' Prices overtime and rest-day work for concepts 10, 11, 17 and 18, and splits 10, 17 and 18
    ''' into exempt and taxable parts against one shared limit. The limit is the daily UMA or
    ''' minimum wage (chosen by each concept's Exento_UMA flag) times 5 times factor. Concepts 10,
    ''' 17 and 18 take exempt room in that order, and each subtracts what the earlier ones already
    ''' used. Concept 11 is always fully taxable. A worker whose SueldoDiario is at most
    ''' SalarioMinimoDf gets 10, 17 and 18 wholly exempt, and nothing from them is added to PGR1.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        'HORAS EXTRAS
        '·' Dobles al 200% 
        '·' Triples al 300% 
        '·' Trabajo en días de descanso al 200% (DIAS TRABAJADOS EN DESCANSO ) 

        Try

            With mCONCEPTOS

                With mCONCEPTOS
                    ' Totals for 10, 11 and EX10 are cleared first. A concept left uncaptured, or
                    ' captured with both Cap1 and Cap2 filled, therefore ends at zero, and EX10
                    ' starts empty for the 17 and 18 checks below.
                    .Item("10").Total = 0
                    .Item("11").Total = 0
                    .Item("EX10").Total = 0
                End With
                Dim factor As Integer
                Dim ExentoUMA As Double

                ' factor is 1 when fewer than 9 hours are entered in 10.Cap1 and 2 otherwise. It
                ' is taken from concept 10 alone but also scales the limits for 17 and 18. With a
                ' daily base of 100, 6 hours gives a limit of 100 × 5 × 1 = 500, and 10 hours
                ' gives 1000.
                factor = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then

                        ' Double hours: the daily salary is split into 8 hourly parts and doubled.
                        ' SueldoDiario 400 with 6 hours gives 400 / 8 × 2 × 6 = 600.
                        .Item("10").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If

                    ' An amount in Cap2 is taken as given only when Cap1 is zero. When both are
                    ' filled, neither branch runs and the total stays at the zero set above.
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' CDbl is needed because IIf returns Object. The base is the daily UMA when
                    ' the concept is flagged Exento_UMA, and the minimum wage otherwise.
                    ExentoUMA = CDbl(IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * factor

                    ' At or below the minimum wage the whole amount is exempt, Gravado is zero and
                    ' PGR1 is left untouched.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mCONCEPTOS.Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else

                        ' Above the minimum wage only half of the amount can be exempt, and only
                        ' up to the limit. With total 600 and limit 500, half is 300, which fits:
                        ' 300 goes to EX10 and Exento, and the other 300 is added to PGR1. With
                        ' total 1200 and limit 500, half is 600, which does not fit: exempt is
                        ' 500, and 700 goes to PGR1.
                        If .Item("10").Total / 2 <= ExentoUMA Then
                            mCONCEPTOS.Item("EX10").Total = .Item("10").Total / 2
                            mCONCEPTOS.Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            mCONCEPTOS.Item("EX10").Total = ExentoUMA
                            mCONCEPTOS.Item("PGR1").Total += (.Item("10").Total - ExentoUMA)
                            .Item("10").Exento = ExentoUMA
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If

                    End If
                End If

                ' Triple hours are fully taxable: Exento is forced to zero and the whole total
                ' goes to PGR1. SueldoDiario 400 with 2 hours gives 400 / 8 × 3 × 2 = 300. Unlike
                ' 10, only Cap1 is read here.
                If .Item("11").Capturado Then
                    .Item("11").Total = mTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    mCONCEPTOS.Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                If .Item("17").Capturado Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Rest-day work is priced per day, not per hour: Cap1 days times twice the
                        ' daily salary. Two days at 400 gives 1600.
                        .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If

                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    ' The limit is recomputed with 17's own Exento_UMA flag, but it still uses
                    ' factor from concept 10. The exempt room is therefore shared with 10 rather
                    ' than separate for each concept.
                    ExentoUMA = CDbl(IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * factor

                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mCONCEPTOS.Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Half of 17 may be exempt only if it still fits under the limit together
                        ' with what 10 already took. Example: limit 500, EX10 300 and total 800
                        ' give 400 + 300 = 700, which exceeds 500. Exempt is then 500 − 300 = 200,
                        ' and 600 goes to PGR1.
                        If (.Item("17").Total / 2) + mCONCEPTOS.Item("EX10").Total <= ExentoUMA Then
                            mCONCEPTOS.Item("EX17").Total = .Item("17").Total / 2
                            mCONCEPTOS.Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' EX17 is the room left after EX10, and Exento is set to the same
                            ' figure. PGR1 gets the rest of 17, read after EX17 has just been
                            ' written.
                            mCONCEPTOS.Item("EX17").Total = ExentoUMA - mCONCEPTOS.Item("EX10").Total
                            mCONCEPTOS.Item("PGR1").Total += (.Item("17").Total - mCONCEPTOS.Item("EX17").Total)
                            .Item("17").Exento = ExentoUMA - mCONCEPTOS.Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If

                End If

                ' Concept 18 is priced exactly like 17: Cap1 days × 2 × SueldoDiario, or a Cap2
                ' amount when Cap1 is zero.
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If

                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    ExentoUMA = CDbl(IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * factor

                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mCONCEPTOS.Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total

                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' This follows the same rule as 17, with EX10 and EX17 both counted
                        ' against the limit, so 18 only gets the room left after both.
                        If (.Item("18").Total / 2) + mCONCEPTOS.Item("EX10").Total + mCONCEPTOS.Item("EX17").Total <= ExentoUMA Then
                            mCONCEPTOS.Item("EX18").Total = .Item("18").Total / 2
                            mCONCEPTOS.Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' When half of 18 does not fit, its exempt part is whatever room
                            ' remains. PGR1 gets Total − EX18, which is read after EX18 is set on
                            ' this line.
                            mCONCEPTOS.Item("EX18").Total = ExentoUMA - mCONCEPTOS.Item("EX10").Total - mCONCEPTOS.Item("EX17").Total
                            mCONCEPTOS.Item("PGR1").Total += (.Item("18").Total - mCONCEPTOS.Item("EX18").Total)
                            .Item("18").Exento = ExentoUMA - mCONCEPTOS.Item("EX10").Total - mCONCEPTOS.Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If

                    End If

                End If


            End With


        Catch ex As Exception
            ' The message is shown and the method returns normally. The caller then goes on with
            ' concepts whose totals may be only partly set.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Prices the Sunday premium (concept 19) as days × SueldoDiario × the PrimaDominical rate. Up
    ''' to one daily UMA or minimum wage per day is exempt, and the excess is added to PGR1. The day
    ''' count comes from Cap2 when set, used as given. Otherwise it comes from Cap1, which first
    ''' passes exclusion checks on worker type, department, position and rest days.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR


                With mCONCEPTOS
                    ' The premium is computed when any of Cap1, Cap2 or Capturado is set. A
                    ' Capturado entry with both counts at zero leaves every 19 value untouched.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                        Dim UmaExento As Double

                        ' Cap2 takes priority over Cap1 and skips the exclusion checks below, so a
                        ' Cap2 count is paid even for workers the Cap1 path would exclude.
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            UmaExento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' The exempt room is one daily base per day. Example: SueldoDiario
                            ' 600, rate 0.25 and 2 days give 300. With a base of 100 the room is
                            ' 200, so 200 is exempt and 100 goes to PGR1. At SueldoDiario 400 the
                            ' total of 200 does not exceed 200 and is wholly exempt.
                            If .Item("19").Total > UmaExento * .Item("19").Cap2 Then

                                .Item("EX19").Total = UmaExento * .Item("19").Cap2

                                mCONCEPTOS.Item("PGR1").Total += (.Item("19").Total - (UmaExento * .Item("19").Cap2))
                                .Item("19").Exento = UmaExento * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                            Else

                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                            End If

                        ElseIf .Item("19").Cap1 <> 0 Then

                            ' InStr returns the match position, and any non-zero value counts as
                            ' true. It is a substring search, so the trimmed key matches anywhere
                            ' inside the parameter string. Each exclusion clears Capturado and
                            ' leaves the method, so Total, Exento and EX19 keep whatever they held
                            ' before.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Workers whose first or second rest day is DOMINGO get no premium.
                            ' The comparison is exact after trimming, so case and spelling must
                            ' match the stored value.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' The pricing and exempt split match the Cap2 branch, with Cap1 as the
                            ' day count.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            UmaExento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            If .Item("19").Total > UmaExento * .Item("19").Cap1 Then

                                .Item("EX19").Total = UmaExento * .Item("19").Cap1

                                mCONCEPTOS.Item("PGR1").Total += (.Item("19").Total - (UmaExento * .Item("19").Cap1))
                                .Item("19").Exento = UmaExento * .Item("19").Cap1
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
    ''' Sets proportional vacation pay (20A) and seeds the vacation premium (21) with the resulting
    ''' days, so it has to run before p_21_PRIMA_VACACIONAL_FIN_. A captured 20A is Cap1 days ×
    ''' SueldoDiario, or the Cap2 amount when Cap1 is zero. Otherwise, termination key F09 reads
    ''' days from the FactoresDiferentes table, and every other key accrues days since the last
    ''' anniversary. 20A is always fully taxable, but only the accrual branch adds it to PGR1.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        With mTRABAJADOR

            With mCONCEPTOS
                Try

                    If .Item("20A").Capturado Then
                        If .Item("20A").Cap1 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("20A").Total = .Item("20A").Cap2
                        End If

                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    Else

                        ' For every key other than F09, 21 is reset. The block at the end of this
                        ' method can then reload it with the accrued days when 21.Cap3 is zero.
                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                            mCONCEPTOS.Item("21").Cap1 = 0
                            mCONCEPTOS.Item("21").Capturado = False
                            Dim Dias As Integer

                            Dim FechaInicialc As Date


                            Dim TotalDias As Double = 0
                            ' The accrual starts on the date fnUltimoAniversario gives for
                            ' FechaIngreso. When FechaBaja is earlier than that date, the start
                            ' moves back one year.
                            FechaInicialc = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                            If mFINIQUITO.FechaBaja < FechaInicialc Then
                                FechaInicialc = DateAdd(DateInterval.Year, -1, FechaInicialc)
                            End If

                            Dim TasaAnual As Double
                            Dim ImporteTasaAnual As Double
                            Dim TotalVacaciones As Double
                            Dim ImporteVacaciones As Double

                            ' Both end dates count, hence the + 1. Example: PrestacionVacaciones
                            ' 12 over 73 days gives 12 / 365 × 73 = 2.4 days, and at SueldoDiario
                            ' 500 an amount of 1200. Cap1 keeps the fractional 2.4 days.
                            Dias = DateDiff(DateInterval.Day, FechaInicialc, mFINIQUITO.FechaBaja) + 1
                            TasaAnual = mTRABAJADOR.PrestacionVacaciones / 365
                            TotalDias = TotalDias + (TasaAnual * Dias)
                            ImporteTasaAnual = TotalDias * mTRABAJADOR.SueldoDiario

                            TotalVacaciones = .Item("20A").Total
                            ImporteVacaciones = mTRABAJADOR.PrestacionPrimaVacacional / 100

                            .Item("20A").Cap1 = TotalDias
                            .Item("20A").Total = ImporteTasaAnual
                            mCONCEPTOS.Item("PGR1").Total += ImporteTasaAnual
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                        ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                            ' F09 also clears 21, so it can be seeded from the table days at the
                            ' end of the method.
                            mCONCEPTOS.Item("21").Cap1 = 0
                            mCONCEPTOS.Item("21").Capturado = False
                            ' Whole years of service are found by integer division, then floored
                            ' at 1. So 800 days gives 2 years, and 200 days gives 0, which becomes
                            ' 1.
                            Dim Dias As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                            Dias = Dias \ 365
                            Dias = Decimal.Truncate(Dias)
                            Dias = IIf(Dias <= 0, 1, Dias)
                            Dim mDiasA As Double = 0

                            ' FactoresDiferentes receives the company key, the fixed codes SAE and
                            ' SA, and the year count. VACACIONES_DIF from the first returned row
                            ' becomes the day count. It is 0 when the value is DBNull or when no
                            ' table comes back.
                            Dim dt As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Dias)

                            If Not dt Is Nothing Then
                                Dim dr As DataRow = dt.Rows(0)

                                mDiasA = IIf(Not IsDBNull(dr("VACACIONES_DIF")), dr("VACACIONES_DIF"), 0)
                            End If


                            .Item("20A").Cap1 = mDiasA
                            .Item("20A").Total = mDiasA * mTRABAJADOR.SueldoDiario
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        End If
                    End If

                    ' DVACF records the vacation days from 20A.Cap1, whichever branch set them.
                    mCONCEPTOS.Item("DVACF").Total = .Item("20A").Cap1

                    ' 21 is seeded only when it has no Cap3, is not captured and its Cap1 is still
                    ' zero. It then gets the 20A days and Capturado True, which sends
                    ' p_21_PRIMA_VACACIONAL_FIN_ down its captured path.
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


        End With


    End Function

    ''' <summary>
    ''' Pays the remaining vacation balance (20B) as balance days × SueldoDiario, fully taxable and
    ''' not added to PGR1. The days come from a captured Cap1. Otherwise, when the settlement's
    ''' PagaVac is SI, they come from the worker's row in gdtVACACIONESSALDOS, with PRESTACION and
    ''' DURACION kept in Cap2 and Cap3.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    Dim dr As DataRow()
                    Dim mSaldoVac As Integer = 0
                    Dim mPrestacionVac As Integer = 0
                    Dim mDuracionVac As Integer = 0
                    If mCONCEPTOS.Item("20B").Capturado Then
                        mSaldoVac = mCONCEPTOS.Item("20B").Cap1
                    ElseIf mFINIQUITO.PagaVac = "SI" Then
                        ' Rows are filtered by worker key and only the first match is used. With
                        ' no match, all three values stay 0.
                        dr = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
                        If dr.Length > 0 Then
                            mSaldoVac = dr(0)("SALDO")
                            mPrestacionVac = dr(0)("PRESTACION")
                            mDuracionVac = dr(0)("DURACION")

                            mCONCEPTOS.Item("20B").Cap1 = mSaldoVac
                            mCONCEPTOS.Item("20B").Cap2 = mPrestacionVac
                            mCONCEPTOS.Item("20B").Cap3 = mDuracionVac

                        End If
                    End If

                    ' Cap1 to Cap3 are rewritten in every case, so a captured 20B keeps its Cap1
                    ' but has Cap2 and Cap3 reset to 0. The locals are Integer, so fractional
                    ' balances are rounded to whole days before pricing: 10 days at 350 pays 3500.
                    mCONCEPTOS.Item("20B").Cap1 = mSaldoVac
                    mCONCEPTOS.Item("20B").Cap2 = mPrestacionVac
                    mCONCEPTOS.Item("20B").Cap3 = mDuracionVac
                    mCONCEPTOS.Item("20B").Total = mSaldoVac * .SueldoDiario
                    mCONCEPTOS.Item("20B").Exento = 0
                    mCONCEPTOS.Item("20B").Gravado = mCONCEPTOS.Item("20B").Total
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses between the captured and the proportional vacation-premium routines. A 21 already
    ''' marked Capturado, or one with a non-zero Cap3, takes the captured routine. That includes a
    ''' 21 seeded by p_20A_VacacionesProporcion.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, _
                        mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the Christmas bonus (30) and its exempt share. A captured value is an amount in
    ''' Cap1 or Cap2, unlike 20A, where Cap1 holds days. F09 terminations read AGUINALDO_DIF days
    ''' from FactoresDiferentes. Any other key accrues PrestacionAguinaldo days over the part of the
    ''' termination year worked, less certain absences. Whatever the source, the exempt cap is 30
    ''' daily bases minus the EX30 already accumulated this year.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        'Aguinaldo*  Se calculada de acuerdo a su prestación tabaja 61 días T= días tabajados A=Aguinaldo (T/365)*A

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("30").Capturado Then
                        If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                            mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1
                        ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                            mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                        Else
                            mCONCEPTOS.Item("30").Total = 0
                        End If
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        Dim Dias As Integer
                        Dim FiniCalculoAguinaldo As Date
                        ' The period starts on 1 January of the termination year. "01/01" reads
                        ' the same under day-first and month-first cultures.
                        FiniCalculoAguinaldo = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                        ' A worker hired during the termination year accrues from the hiring date
                        ' instead of 1 January.
                        If mFINIQUITO.FechaIngreso >= FiniCalculoAguinaldo Then
                            FiniCalculoAguinaldo = mFINIQUITO.FechaIngreso
                        End If
                        Dim dt As DataTable = mTRABAJADOR.GetAusentismos
                        Dim filtro As String
                        Dim ausentismos As Integer

                        If Not dt Is Nothing Then
                            ' DataTable filter date literals are enclosed in # and read
                            ' month-first whatever the culture, hence MM/dd/yyyy. Each absence row
                            ' of type F, P, X or S inside the window takes one day off. With no
                            ' table, ausentismos stays 0.
                            filtro = "(fecha_ausentismo>=#" & Format(FiniCalculoAguinaldo, "MM/dd/yyyy") _
                                       & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") _
                                       & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            ausentismos = dt.Select(filtro).Length
                        End If

                        ' Example: 1 January to 1 March of a non-leap year is 59 + 1 = 60 days.
                        ' With no absences and PrestacionAguinaldo 15, that is 15 / 365 × 60 ≈
                        ' 2.466 days, about 986.30 at SueldoDiario 400. Cap1 keeps the fractional
                        ' days.
                        Dias = DateDiff(DateInterval.Day, FiniCalculoAguinaldo, mFINIQUITO.FechaBaja) + 1 - ausentismos

                        Dim TasaAnual As Double
                        Dim Importe As Double
                        TasaAnual = .PrestacionAguinaldo / 365
                        Importe = (TasaAnual * CInt(Dias)) * .SueldoDiario

                        mCONCEPTOS.Item("30").Cap1 = TasaAnual * Dias
                        mCONCEPTOS.Item("30").Total = Importe
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        Dim Dias As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        Dias = Dias \ 365
                        Dias = Decimal.Truncate(Dias)
                        Dias = IIf(Dias <= 0, 1, Dias)
                        ' mDiasA is an Integer here but a Double in p_20A_VacacionesProporcion, so
                        ' a fractional AGUINALDO_DIF is rounded to whole days.
                        Dim mDiasA As Integer = 0
                        Dim dt As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Dias)
                        If Not dt Is Nothing Then
                            Dim dr As DataRow = dt.Rows(0)
                            mDiasA = IIf(Not IsDBNull(dr("AGUINALDO_DIF")), dr("AGUINALDO_DIF"), 0)
                        End If
                        mCONCEPTOS.Item("30").Cap1 = mDiasA
                        mCONCEPTOS.Item("30").Total = mDiasA * mTRABAJADOR.SueldoDiario
                    End If

                    Dim HastaUMA As Double


                    ' The yearly cap is 30 daily bases, using the UMA or the minimum wage
                    ' according to the concept's Exento_UMA flag. What mANUALES shows as already
                    ' exempt is subtracted, and the result is floored at 0.
                    HastaUMA = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                    'Cuando la uma sube o existe ya un exento hay que restar ya lo aplicado 

                    HastaUMA -= mANUALES.Item("EX30").AcumuladoAnual

                    HastaUMA = IIf(HastaUMA < 0, 0, HastaUMA)

                    ' Example: a base of 100 gives 3000, and with 1000 already accumulated 2000
                    ' remains. A bonus of 2500 then splits into 2000 exempt and 500 taxable, while
                    ' a bonus of 1500 is wholly exempt.
                    If mCONCEPTOS.Item("30").Total > HastaUMA And HastaUMA > 0 Then
                        mCONCEPTOS.Item("EX30").Total = HastaUMA
                        mCONCEPTOS.Item("30").Exento = HastaUMA
                        mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
                    ElseIf mCONCEPTOS.Item("30").Total <= HastaUMA And HastaUMA > 0 Then
                        mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                        mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                        mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
                    ElseIf HastaUMA = 0 Then
                        mCONCEPTOS.Item("EX30").Total = 0.01
                        mCONCEPTOS.Item("30").Exento = 0.01
                        mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets the indemnity (32) days in Cap1 and the amount in Total; no exempt split is made here.
    ''' Outside termination key F05, a captured 32 is priced as Cap1 days × SueldoDiario, or taken
    ''' from Cap2 or Cap3 as an amount. An uncaptured one uses the first non-zero of the
    ''' settlement's AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias or AntiguedadDias.
    ''' Under F05 the settlement chain runs whether or not 32 is captured, priced at Cap3 as the
    ''' daily rate.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        'SE PAGA : 30 DIAS CUANDO EL DESPIDO HALLA SIDO INJUSTIFICADO EN CUALQUIER TIEMPO 
        Try
            With mCONCEPTOS.Item("32")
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
                ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' The first non-zero source wins. IndemnizacionMeses 3 at SueldoDiario 500
                    ' gives Cap1 = 90 days and a Total of 45000. A fixed AntiguedadMonto is kept
                    ' as the amount and converted back to days for Cap1. If all four sources are
                    ' zero, Cap1 and Total keep their previous values.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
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

                    ' Under F05, Cap3 supplies the daily rate, so IndeminizacionDias 45 with Cap3
                    ' 400 gives 18000. AntiguedadMonto is divided by Cap3 to get Cap1 days.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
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
            End With

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the 32A indemnity from a year count and the worker's Antiguedad, and leaves it
    ''' fully taxable. The year count is the captured Cap1, with Cap2 as the amount. Otherwise it is
    ''' AntiguedadDias / 365, rounded up when the fraction is 0.49 or more. The amount is
    ''' recalculated only for termination key F03 or when mTRABAJADOR.Antiguedad is 15 or more, and
    ''' then it replaces any captured amount.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        'SE PAGA : COMO INDEMNIZACION 20 DIAS DE SDI POR CADA AÑO LABORADO.

        Try
            Dim SalarioMinimo_Zona As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim NumeroAÑos As Double

            If mCONCEPTOS.Item("32A").Capturado Then
                NumeroAÑos = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                NumeroAÑos = mFINIQUITO.AntiguedadDias
                NumeroAÑos = NumeroAÑos / 365
                ' Example: 2005 days is 5.49 years, which becomes 6. 1900 days is 5.21 years and
                ' stays fractional, because the else branch keeps the raw quotient instead of
                ' truncating it.
                If (NumeroAÑos - Decimal.Truncate(NumeroAÑos)) >= 0.49 Then
                    NumeroAÑos = Decimal.Truncate(NumeroAÑos) + 1
                Else
                    NumeroAÑos = mFINIQUITO.AntiguedadDias / 365
                End If
            End If

            ' Both conditions apply the same formula, Cap1 = years × (Antiguedad × 365) and Total
            ' = SueldoDiario × Cap1, so meeting either one is enough. When neither holds, Total
            ' keeps the captured Cap2 or its earlier value.
            If NumeroAÑos > 0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS.Item("32A").Cap1 = NumeroAÑos * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If

                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = NumeroAÑos * (mTRABAJADOR.Antiguedad * 365)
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
    ''' The retirement gratuity (32B) is only ever taken from the captured Cap1 amount. Without a
    ''' capture its Total stays as it was, and no exempt or taxable split is set.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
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
    ''' Computes the seniority premium (33) with the daily rate capped at twice the daily UMA or
    ''' minimum wage; AplicaUma SI selects the UMA. A captured 33 uses Cap1 as days at the capped
    ''' rate, or Cap2 as an amount. Otherwise the premium is PrimaAntiguedad days per year of
    ''' mFINIQUITO.Antiguedad, computed only for termination key F03 or when mTRABAJADOR.Antiguedad
    ''' is 15 or more. No exempt or taxable split is set here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        Try

            With mTRABAJADOR
                Dim VSalarioMinimo As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                If mCONCEPTOS.Item("33").Capturado Then
                    If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                        ' The rate is capped at twice the base. With a base of 100 the cap is 200,
                        ' so SueldoDiario 300 pays Cap1 × 200, while SueldoDiario 150 pays Cap1 ×
                        ' 150.
                        If .SueldoDiario > VSalarioMinimo * 2 Then
                            mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (VSalarioMinimo * 2)
                        Else
                            mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * .SueldoDiario
                        End If
                    Else
                        If mCONCEPTOS.Item("33").Cap2 <> 0 Then
                            mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                        Else
                            mCONCEPTOS.Item("33").Total = 0
                        End If

                    End If
                Else
                    Dim Antiguedad As Double

                    If mFINIQUITO.ClaveFiniquito = "F03" Then

                        Antiguedad = mFINIQUITO.Antiguedad
                        ' Years round up when the fraction is 0.49 or more and down otherwise: 7.6
                        ' becomes 8 and 7.3 becomes 7. Example: base 100, SueldoDiario 300,
                        ' PrimaAntiguedad 12 and 7.6 years give 200 × 12 × 8 = 19200, with Cap1
                        ' holding the 12 days per year.
                        If (Antiguedad - Decimal.Truncate(Antiguedad)) >= 0.49 Then
                            Antiguedad = Decimal.Truncate(Antiguedad) + 1
                        Else
                            Antiguedad = Decimal.Truncate(Antiguedad)
                        End If

                        If .SueldoDiario > VSalarioMinimo * 2 Then
                            mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS.Item("33").Total = (VSalarioMinimo * 2) * mFINIQUITO.PrimaAntiguedad * Antiguedad
                        Else
                            mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                        End If
                    End If

                    ' This block repeats the F03 calculation for long-serving workers. The
                    ' threshold is read from mTRABAJADOR, but the years come from mFINIQUITO.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        Antiguedad = mFINIQUITO.Antiguedad
                        If (Antiguedad - Decimal.Truncate(Antiguedad)) >= 0.49 Then
                            Antiguedad = Decimal.Truncate(Antiguedad) + 1
                        Else
                            Antiguedad = Decimal.Truncate(Antiguedad)
                        End If

                        If .SueldoDiario > VSalarioMinimo * 2 Then
                            mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS.Item("33").Total = (VSalarioMinimo * 2) * mFINIQUITO.PrimaAntiguedad * Antiguedad
                        Else
                            mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                        End If
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds the punctuality award (40B) to PGR1 as wholly taxable. A captured Cap1 replaces the
    ''' Total; otherwise the Total already on 40B is used.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If

                mCONCEPTOS.Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento


            End With


        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the attendance award (41A) to PGR1 as wholly taxable. A capture takes the Cap2 amount,
    ''' or Cap1 when Cap2 is zero; otherwise the Total already present is used. Only the captured
    ''' path copies the amount into 53E.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If

                    mCONCEPTOS.Item("53E").Total = mCONCEPTOS.Item("41A").Total
                End If

                mCONCEPTOS.Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices the 41C award as Cap1 days × SueldoDiario when captured. An uncaptured 41C adds
    ''' whatever Total it already holds.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    With mTRABAJADOR
                        mCONCEPTOS.Item("41C").Total = mCONCEPTOS.Item("41C").Cap1 * .SueldoDiario
                        ' 41C's amount, days times SueldoDiario, is added to 40B, which is
                        ' wholly taxable.
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Total + mCONCEPTOS.Item("41C").Total
                        mCONCEPTOS.Item("40B").Exento = 0
                        mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                    End With


                End If

                ' PGR1 receives 41C through its own total here. ProcesarCalculoFiniquito runs
                ' p_40B_PREMIO_PUNTUALIDAD_A_FIN_ first, so 40B was added to PGR1 before this
                ' method raised it, and the 41C amount is not counted twice.
                mCONCEPTOS.Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays out the worker's savings-fund balance (44) as fully exempt. A captured 44 takes the
    ''' first non-zero of Cap1, Cap2 and Cap3. Otherwise it is the 54 saldo plus the current 42
    ''' total. EX44 is assigned here, while p_44A_LiquidacionFondoAhorroEmpresa adds to it, so this
    ''' method must run first or the company share is overwritten.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim con As CLS_CONCEPTO
            con = mCONCEPTOS.Item("44")

            With mTRABAJADOR
                If con.Capturado Then
                    If con.Cap1 <> 0 Then
                        con.Total = con.Cap1
                    Else
                        If con.Cap2 <> 0 Then
                            con.Total = con.Cap2
                        Else
                            If con.Cap3 <> 0 Then
                                con.Total = con.Cap3
                            Else
                                con.Total = 0
                            End If
                        End If
                    End If
                    ' Exento equals Total in both branches, so 44 carries no taxable part and
                    ' nothing goes to PGR1.
                    con.Exento = con.Total
                    mCONCEPTOS.Item("EX44").Total = con.Exento
                Else

                    ' When no 54 saldo exists, Total and Exento keep their earlier values, and 42
                    ' is still added on top.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        con.Total = mSALDOS.Item("54").Saldo
                        con.Exento = mSALDOS.Item("54").Saldo
                    End If

                    con.Total += mCONCEPTOS.Item("42").Total
                    con.Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = con.Exento

                End If

            End With


        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Handles the company savings share (44A) the same way as
    ''' p_44_LiquidacionFondoAhorroTrabajador, but reads the 54A saldo and adds its exempt amount to
    ''' EX44 instead of replacing it. For example, if 44 leaves EX44 at 5000, a 44A of 5000 raises
    ''' it to 10000.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim con As CLS_CONCEPTO
            con = mCONCEPTOS.Item("44A")

            With mTRABAJADOR
                If con.Capturado Then
                    If con.Cap1 <> 0 Then
                        con.Total = con.Cap1
                    Else
                        If con.Cap2 <> 0 Then
                            con.Total = con.Cap2
                        Else
                            If con.Cap3 <> 0 Then
                                con.Total = con.Cap3
                            Else
                                con.Total = 0
                            End If
                        End If
                    End If
                    con.Exento = con.Total
                    mCONCEPTOS.Item("EX44").Total += con.Exento
                Else

                    If Not mSALDOS.Item("54A") Is Nothing Then
                        con.Total = mSALDOS.Item("54A").Saldo
                        con.Exento = mSALDOS.Item("54A").Saldo
                    End If

                    ' The same current 42 total is added to both 44 and 44A when neither is
                    ' captured.
                    con.Total += mCONCEPTOS.Item("42").Total
                    con.Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += con.Exento

                End If

            End With


        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes food vouchers (45) from a day count and puts the exempt and taxable split on
    ''' concept 49 and EX49; 45's own Exento and Gravado are not set. A captured Cap1 is taken as
    ''' the amount and is wholly exempt. Otherwise the amount is SueldoDiario × days × the voucher
    ''' quota, and the exempt part is capped at one daily UMA or minimum wage per day.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
    , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mPERIODO

                With mTRABAJADOR
                    CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                    CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)

                    With mCONCEPTOS
                        Dim elsueldo As Integer
                        Dim exento_uma As Double
                        ' The day count comes from DNOM whenever DNOM is non-zero, and from DVIG
                        ' only when DNOM is zero; it stays 0 when both are zero. SEPD and DPEND
                        ' days are then added. elsueldo is an Integer, so fractional day totals
                        ' are rounded.
                        If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                            elsueldo = .Item("DVIG").Total
                        ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                            elsueldo = .Item("DNOM").Total
                        ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                            elsueldo = .Item("DNOM").Total
                        End If

                        elsueldo = elsueldo + .Item("SEPD").Total + .Item("DPEND").Total
                        ' Multiplying the base by 30, dividing by 30 and multiplying by the days
                        ' leaves one daily base per day: a base of 100 and 15 days give 1500.
                        exento_uma = CDbl(IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                        exento_uma = exento_uma / 30 * elsueldo
                        Dim ValesMensuales As Double = 0
                        ' 45's Total is cleared before either branch, so each run starts from
                        ' zero.
                        .Item("45").Total = ValesMensuales

                        If .Item("45").Capturado Then
                            ValesMensuales = .Item("45").Cap1
                            .Item("45").Total = ValesMensuales
                            .Item("49").Total = .Item("45").Total
                            .Item("EX49").Total = ValesMensuales
                            .Item("49").Exento = ValesMensuales
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                        Else

                            Dim cuota_vale_despensa As Double
                            ' The quota depends only on the first letter of TipoTrabajador: S
                            ' selects ValesDespensaSp and anything else ValesDespensaCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                cuota_vale_despensa = gPARAMS02.ValesDespensaSp
                            Else
                                cuota_vale_despensa = gPARAMS02.ValesDespensaCp
                            End If
                            ' Example: SueldoDiario 400, 15 days and quota 0.1 give 600, which is
                            ' wholly exempt under a cap of 1500. A quota of 0.3 gives 1800, of
                            ' which 1500 is exempt and 300 taxable.
                            ValesMensuales = (mTRABAJADOR.SueldoDiario * elsueldo) * cuota_vale_despensa
                            .Item("45").Total = ValesMensuales
                            Dim total_cv As Double
                            total_cv = IIf(.Item("45").Total <= exento_uma, .Item("45").Total, exento_uma)
                            .Item("49").Total = .Item("45").Total
                            .Item("EX49").Total = total_cv
                            .Item("49").Exento = total_cv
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
    ''' Computes the voucher complement (45A), which is set only from a capture and is always wholly
    ''' taxable and added to PGR1. An uncaptured 45A ends at zero because Total is cleared first.
    ''' The captured amount is Cap2 as given, or Cap1 as a monthly figure prorated over the worked
    ''' days and capped at 30 daily UMA or minimum-wage units.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
    , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                mCONCEPTOS.Item("45A").Total = 0
                With mTRABAJADOR
                    .LoadKardexBasico()

                    Dim diasmes As Double = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    Dim diastrabajados As Double
                    ' Worked days are the DVIG, DVAC, SEPD and DPEND days, minus DAUS absences,
                    ' plus DIASO days, as left by the day-counting steps earlier in the run.
                    diastrabajados = CDbl(mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total)
                    diastrabajados = diastrabajados - mCONCEPTOS.Item("DAUS").Total
                    diastrabajados = diastrabajados + mCONCEPTOS.Item("DIASO").Total

                    Dim DiasAcumuladosMes As Double
                    DiasAcumuladosMes = CDbl(mANUALES.Item("DVIG").AcumuladoMensual + _
                    mANUALES.Item("DVAC").AcumuladoMensual + _
                    mANUALES.Item("SEPD").AcumuladoMensual + _
                    mANUALES.Item("DPEND").AcumuladoMensual)
                    DiasAcumuladosMes = DiasAcumuladosMes - mANUALES.Item("DAUS").AcumuladoMensual
                    DiasAcumuladosMes = DiasAcumuladosMes + mANUALES.Item("DIASO").AcumuladoMensual

                    Dim ExentoUMA As Double
                    ' AplicaUma SI selects the UMA. The monthly cap is rounded to a whole unit.
                    ExentoUMA = CDbl(IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                    ExentoUMA = Math.Round(ExentoUMA, 0)

                    If mCONCEPTOS.Item("45A").Capturado Then
                        If mCONCEPTOS.Item("45A").Cap2 <> 0 Then
                            mCONCEPTOS.Item("45A").Total = mCONCEPTOS.Item("45A").Cap2
                        Else
                            ' Example: Cap1 3000 over 15 worked days gives 3000 / 30 × 15 = 1500.
                            ' With a base of 100 the cap is 3000, so the 1500 stands. A Cap2
                            ' amount bypasses this cap.
                            mCONCEPTOS.Item("45A").Total = (mCONCEPTOS.Item("45A").Cap1 / 30) * (diastrabajados)
                            If mCONCEPTOS.Item("45A").Total > ExentoUMA Then
                                mCONCEPTOS.Item("45A").Total = ExentoUMA
                            End If
                        End If
                    End If

                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("45A").Total
                    mCONCEPTOS.Item("45A").Exento = 0
                    mCONCEPTOS.Item("45A").Gravado = mCONCEPTOS.Item("45A").Total - mCONCEPTOS.Item("45A").Exento

                End With


            End With


        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Pays out the savings-box balance (49Y). A captured value takes the first non-zero of Cap1,
    ''' Cap2 and Cap3; otherwise the 64 saldo is used when present. No exempt or taxable split and
    ''' no PGR1 update is made here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim con As CLS_CONCEPTO
            con = mCONCEPTOS.Item("49Y")

            If con.Capturado Then
                If con.Cap1 <> 0 Then
                    con.Total = con.Cap1
                Else
                    If con.Cap2 <> 0 Then
                        con.Total = con.Cap2
                    Else
                        If con.Cap3 <> 0 Then
                            con.Total = con.Cap3
                        Else
                            con.Total = 0
                        End If
                    End If
                End If
            Else
                If Not mSALDOS.Item("64") Is Nothing Then
                    con.Total = mSALDOS.Item("64").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Interest on the savings box (49Z) is taken only from a capture, as the first non-zero of
    ''' Cap1, Cap2 and Cap3. Without one, the Total is left unchanged.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim con As CLS_CONCEPTO
            con = mCONCEPTOS.Item("49Z")

            If con.Capturado Then
                If con.Cap1 <> 0 Then
                    con.Total = con.Cap1
                Else
                    If con.Cap2 <> 0 Then
                        con.Total = con.Cap2
                    Else
                        If con.Cap3 <> 0 Then
                            con.Total = con.Cap3
                        Else
                            con.Total = 0
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Delegates the settlement income tax to CalculaISRFiniquitoIncisoC with the caller's
    ''' AplicaPagoSubs flag. Being Overridable, it can be replaced in a derived class.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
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
    ''' Deduction 53 mirrors the voucher amount in 45.Total, floored at 0, unless a captured Cap1
    ''' replaces it. p_45_ValesDespensa_FIN must therefore run first, as it does in
    ''' ProcesarCalculoFiniquito.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Returns the savings fund to the worker as deduction 54B. When not captured, it adds the 54
    ''' and 54A saldos and twice the current 42 total, then subtracts what 54B has already
    ''' accumulated this year in mANUALES. Example: 5000 + 5000 + 2 × 200 − 0 = 10400. Without a 54
    ''' saldo the Total is left unchanged.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim AguinaldoEx As Double
            AguinaldoEx = mANUALES.Item("54B").AcumuladoAnual
            Dim con As CLS_CONCEPTO
            con = mCONCEPTOS.Item("54B")
            With mCONCEPTOS
                If con.Capturado Then
                    If con.Cap1 <> 0 Then
                        con.Total = con.Cap1
                    Else
                        If con.Cap2 <> 0 Then
                            con.Total = con.Cap2
                        Else
                            If con.Cap3 <> 0 Then
                                con.Total = con.Cap3
                            Else
                                con.Total = 0
                            End If
                        End If
                    End If
                Else

                    If Not mSALDOS.Item("54") Is Nothing Then

                        con.Total = CDbl(mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + mCONCEPTOS.Item("42").Total * 2 - AguinaldoEx)
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets the union fee (58) after clearing it to zero. A capture takes Cap1; otherwise a fee is
    ''' charged only when DVIG is non-zero. The flat CuotaSindicalMonto applies to category S
    ''' workers of companies outside the listed keys when that parameter is non-zero. For the
    ''' remaining S workers, company 003 pays 3% of SueldoDiario per DNOM day, and company 009 pays
    ''' twice the flat fee minus what 58A has accumulated this month.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    Dim ExentoUMA As Double
                    ExentoUMA = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    mCONCEPTOS.Item("58").Total = 0
                    If mCONCEPTOS.Item("58").Capturado Then
                        mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                    ElseIf mCONCEPTOS.Item("DVIG").Total <> 0 Then
                        ' And binds tighter than Or, so the second clause stands alone. A company
                        ' 005 worker outside branch 005 gets the flat fee even when
                        ' CategoriaFactor is not S or the fee parameter is zero.
                        If (.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (.ClaveCompania.Trim <> "001" And .ClaveCompania.Trim <> "002" And .ClaveCompania.Trim <> "003" And .ClaveCompania.Trim <> "004" And .ClaveCompania.Trim <> "006" And .ClaveCompania.Trim <> "012" And .ClaveCompania.Trim <> "009")) Or (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim <> "005") Then
                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        Else
                            ' Category S workers of companies 001, 002, 004, 006 and 012 reach
                            ' this point and get no fee.
                            If .CategoriaFactor.Trim = "S" Then
                                If .ClaveCompania.Trim = "003" Then
                                    ' Example: SueldoDiario 300 with 15 DNOM days gives 300 × 0.03
                                    ' × 15 = 135.
                                    mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.03 * mCONCEPTOS.Item("DNOM").Total
                                End If

                                If .ClaveCompania.Trim = "009" And mCONCEPTOS.Item("DNOM").Total > 0 Then
                                    ' Example: a flat fee of 50 with 30 already accumulated on 58A
                                    ' this month gives 100 − 30 = 70.
                                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - mANUALES.Item("58A").AcumuladoMensual
                                End If
                            End If
                        End If

                    End If


                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies to category S workers of companies 009 or 012 with at least one DNOM day. It tops
    ''' the monthly life-insurance charge (58A) up to 69: with 40 already charged this month it
    ''' charges 29, and at 69 or more the Total is not set. For every other worker 58A is left
    ''' untouched, and a capture replaces the calculation with Cap1.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso (.CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1) Then
                        If mCONCEPTOS.Item("58A").Capturado Then
                            mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                        Else
                            If mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                            End If

                        End If

                    End If


                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies the same top-up rule as d_58A_SEGURO_VIDA_CROC_FIN_ to 58B, with a monthly ceiling
    ''' of 5: after 2 already charged this month, 3 remains.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso (.CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1) Then
                        If mCONCEPTOS.Item("58B").Capturado Then
                            mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                        Else

                            If mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                            End If

                        End If

                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges the housing insurance premium (66) only when concept 56 is non-zero, and zeroes it
    ''' otherwise. When not captured, it tops the two-month accumulated charge up to
    ''' PolizaSeguroInfonavit: a policy of 15 with 10 already charged adds 5. A capture takes the
    ''' first non-zero of Cap1, Cap2 and Cap3.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mANUALES
                    If mCONCEPTOS.Item("56").Total <> 0 Then
                        If mCONCEPTOS.Item("66").Capturado Then
                            If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                            Else
                                If mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                                Else
                                    If mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                                    Else
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                    End If
                                End If
                            End If
                        Else
                            If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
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
    ''' The overdraft deduction 99 is set only from a captured Cap1; otherwise its Total is left
    ''' unchanged.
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

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR

                With mCONCEPTOS
                    With mPERIODO
                        Dim dt As DataTable
                        Dim filtro As String
                        Dim dias As Integer = 0
                        Dim FiniI As Date
                        Dim FiniF As Date


                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                FiniI = mPERIODO.FechaCorteInicial
                                FiniF = mPERIODO.FechaCorteFinal
                            Else
                                FiniI = mPERIODO.FechaInicial
                                FiniF = mPERIODO.FechaFinal
                            End If
                            ' When the worker's last movement falls inside the window, the window
                            ' starts on that date, so absences before it are not counted.
                            If mTRABAJADOR.FechaUltimoMov >= FiniI And mTRABAJADOR.FechaUltimoMov <= FiniF Then
                                FiniI = mTRABAJADOR.FechaUltimoMov
                            End If

                            dt = mTRABAJADOR.GetAusentismos
                            If Not dt Is Nothing Then
                                filtro = "(fecha_ausentismo>=#" & Format(FiniI, "MM/dd/yyyy") _
                                           & "#) AND (fecha_ausentismo<=#" & Format(FiniF, "MM/dd/yyyy") _
                                           & "#) AND (tipo_ausentismo IN ('I'))"
                                ' Each matching row counts as one day. With no absence table, the
                                ' count stays 0.
                                dias = dt.Select(filtro).Length
                            End If
                            mCONCEPTOS.Item("DINCAP").Total = dias
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets unjustified-absence days (DIASF) from a capture or, when PagoVigencia is NO, from the
    ''' number of gdtFALTAS rows for the worker key. Under any other PagoVigencia, an uncaptured
    ''' DIASF keeps its value. Cap1 and Total both receive the count.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR

                With mCONCEPTOS
                    With mPERIODO
                        Dim filtro As String
                        Dim Dfaltas As Integer = 0
                        Dim FI, FF As Date

                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FI = mPERIODO.FechaCorteInicial
                                FF = mPERIODO.FechaCorteFinal
                            Else
                                FI = mPERIODO.FechaInicial
                                FF = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= FI And mTRABAJADOR.FechaUltimoMov <= FF Then
                                FI = mTRABAJADOR.FechaUltimoMov
                            End If

                            filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "')"
                            Dfaltas = gdtFALTAS.Select(filtro).Length

                            ' Payroll type 1 is capped at 6 absence days, so 8 rows count as 6.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Dfaltas > 6 Then
                                Dfaltas = 6
                            End If

                            mCONCEPTOS.Item("DIASF").Cap1 = Dfaltas
                            mCONCEPTOS.Item("DIASF").Total = Dfaltas

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets worked days (DVIG) to DiasTrabajados minus the vacation days in DVAC, floored at 0.
    ''' When Cap1 is non-zero or DVIG is captured, Cap1 is used instead. With PagoConfianza on, a
    ''' non-SA worker in a month-end period with at least 15 period days and more than 15 worked
    ''' days is limited to 15 − DVAC. Example: 16 worked days and 3 vacation days give 12 under that
    ''' limit and 13 otherwise.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR

                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        Else
                            If gPARAMS02.PagoConfianza Then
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
                    End With
                    With mCONCEPTOS
                        If .Item("DVIG").Total < 0 Then
                            .Item("DVIG").Total = 0
                        End If
                    End With

                End With


            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut dates into
    ''' DAUS, and subtracts them from DVIG, floored at 0. Because DVIG is reduced in place, this
    ''' must run after DVIG is set and only once per calculation; otherwise the days are subtracted
    ''' again.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
    , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim dt As DataTable
            Dim filtro As String
            Dim dias As Integer
            With mTRABAJADOR

                With mCONCEPTOS
                    With mPERIODO
                        Dim mes As Integer = .FechaCorteFinal.Month.ToString - 1
                        Dim ano As Integer = .FechaCorteFinal.Year.ToString

                        If mes <= 0 Then
                            mes = 12
                            ano = ano - 1
                        End If


                        Dim finiF As Date = CDate("23" & "/" & mes & "/" & ano)
                        Dim ffinF As Date = CDate("22" & "/" & .FechaCorteFinal.Month.ToString & "/" & .FechaCorteFinal.Year.ToString)

                        dt = mTRABAJADOR.GetAusentismos
                        If Not dt Is Nothing Then

                            ' IN compares whole values, so PE rows match PE and are not caught by
                            ' P.
                            filtro = "(fecha_ausentismo>=#" & Format(.FechaCorteInicial, "MM/dd/yyyy") _
                                       & "#) AND (fecha_ausentismo<=#" & Format(.FechaCorteFinal, "MM/dd/yyyy") _
                                       & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"


                            dias = dt.Select(filtro).Length


                        End If

                        mCONCEPTOS.Item("DAUS").Total = 0
                        mCONCEPTOS.Item("DAUS").Total = dias
                        mCONCEPTOS.Item("DVIG").Total -= mCONCEPTOS.Item("DAUS").Total

                        If mCONCEPTOS.Item("DVIG").Total < 0 Then
                            mCONCEPTOS.Item("DVIG").Total = 0
                        End If
                    End With

                End With


            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net pay (PERC − DEDU) to a whole unit and books the difference as REDO. REDO is
    ''' then added to DEDU, so PERC − DEDU equals the rounded TOTA. Example: a net of 10234.56
    ''' rounds to 10235, REDO is −0.44, and DEDU drops by 0.44. Math.Round uses banker's rounding by
    ''' default, so an exact .50 goes to the even unit.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                Dim dbTotDecimal As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim dbRedoDecimal As Double = (.Item("TOTA").Total - dbTotDecimal)
                dbRedoDecimal = Math.Round(dbRedoDecimal, 2)

                .Item("REDO").Total = dbRedoDecimal

                .Item("TOTA").Total = dbTotDecimal
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Delegates to EXENTOS_INDEMNIZACION_G_ with the same arguments and adds message-box error
    ''' reporting.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR _
            , mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Runs the whole settlement for one worker in a fixed order: day counters, then each
    ''' perception, then the perception totals, then deductions and tax, then provisions and final
    ''' totals. Data flows between steps through mCONCEPTOS. The methods defined in this class catch
    ''' their own errors, so a failure in one of them is reported and the run goes on. Exceptions
    ''' that escape other steps reach the outer handler and skip the remaining steps.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
    , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
    , ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO _
    , ByVal LiqPrestamos As Boolean)
        Try
            ' Day counters come first, because perception steps such as p_45_ValesDespensa_FIN and
            ' p_45A_ComplementoVales_FIN_ read DVIG, DNOM, SEPD, DPEND, DAUS and DIASO.
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            c_DIASO_DiasPermisoSolidario(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            c_DIASR_DiasRetardo(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            c_DIASS_DiasSuspendido(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            c_DAUS_DiasDeAusentismos(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)


            c_DDESC_DiasDeDescanso(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            c_DVAC_DiasDeVacaciones(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            c_DVIG_DiasTrabajados(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            c_DNOM_DiasDeNomina(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)
            ' Seventh-day days are counted only for SEMANAL periods whose TipoNomina is not 6; for
            ' other periods this step is skipped.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR,
                        mPERIODO,
                        mCONCEPTOS)

            End If


            p_01_Sueldo(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mSALDOS,
                            mHORAsEXTRAS, "F")

            p_02_SeptimoDia(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mSALDOS,
                            mHORAsEXTRAS)

            p_02A_FaltaInjust(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mSALDOS,
                            mHORAsEXTRAS)

            p_02B_IncapEG(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mSALDOS,
                            mHORAsEXTRAS)

            p_02C_IncapMaternidad(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mSALDOS,
                            mHORAsEXTRAS)


            p_02D_IncapRT(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mSALDOS,
                            mHORAsEXTRAS)


            p_02E_PermisoSolidario(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mSALDOS,
                            mHORAsEXTRAS)

            p_02F_PermisoSSueldo(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mSALDOS,
                            mHORAsEXTRAS)

            p_02G_Retardos(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mSALDOS,
                            mHORAsEXTRAS)

            p_02H_Suspendido(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mSALDOS,
                            mHORAsEXTRAS)

            p_02I_PermisoCSueldo(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mSALDOS,
                            mHORAsEXTRAS)


            p_03_Comisiones(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mSALDOS,
                            mHORAsEXTRAS)

            p_04_CuartosExtras(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mSALDOS,
                            mHORAsEXTRAS)

            p_05_DiasPendientes(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mSALDOS,
                            mHORAsEXTRAS, "F")


            p_06_RembolsoInfonavit(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mSALDOS,
                            mHORAsEXTRAS)


            p_07_CompensacionRET(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mSALDOS,
                            mHORAsEXTRAS)


            p_08_CompensacionEXT(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mSALDOS,
                            mHORAsEXTRAS)

            p_08A_CompensacionCCT(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mSALDOS,
                            mHORAsEXTRAS)
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mHORAsEXTRAS)

            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mHORAsEXTRAS)


            p_12_COMPENSACION_SALARIO_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            p_12_COMPENSACION_SALARIO_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)


            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mSALDOS,
                            mHORAsEXTRAS)

            p_14_COMPENSACION_RENTA_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)
            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)
            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)
            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)
            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)
            ' Vacation pay runs before the vacation premium, because p_20A_VacacionesProporcion
            ' seeds 21.Cap1 and 21.Capturado, which decide the branch p_21_PRIMA_VACACIONAL_FIN_
            ' takes.
            p_20A_VacacionesProporcion(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mFINIQUITO)

            p_20B_LiqSaldoVacaciones(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mFINIQUITO)

            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES)

            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            p_25_INCENTIVO_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)


            p_27_AYUDA_RENTA_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            p_27B_AYUDA_GASOLINA_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            p_27E_UTILES_ESCOLARES_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)
            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_29_BONO_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)


            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            p_30_AguinaldoProporcion(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mFINIQUITO)

            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            p_32_Indemnizacion(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mFINIQUITO)

            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mFINIQUITO)

            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)


            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mFINIQUITO)

            ' This runs after 32, 32A, 32B and 33 have their totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR,
                        mPERIODO,
                        mCONCEPTOS,
                        mANUALES,
                        mSALDOS,
                        mHORAsEXTRAS)

            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR,
                        mPERIODO,
                        mCONCEPTOS,
                        mANUALES,
                        mSALDOS,
                        mHORAsEXTRAS)


            p_41_PremioAsistencia(mTRABAJADOR,
                        mPERIODO,
                        mCONCEPTOS,
                        mANUALES,
                        mSALDOS,
                        mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR,
                        mPERIODO,
                        mCONCEPTOS,
                        mANUALES,
                        mSALDOS,
                        mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR,
                        mPERIODO,
                        mCONCEPTOS,
                        mANUALES,
                        mSALDOS,
                        mHORAsEXTRAS)
            ' 41C runs after 40B, because it raises 40B.Total after 40B has already been added to
            ' PGR1.
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR,
                        mPERIODO,
                        mCONCEPTOS,
                        mANUALES,
                        mSALDOS,
                        mHORAsEXTRAS)

            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR,
                        mPERIODO,
                        mCONCEPTOS,
                        mANUALES,
                        mSALDOS,
                        mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR,
                        mPERIODO,
                        mCONCEPTOS,
                        mANUALES,
                        mSALDOS,
                        mHORAsEXTRAS)

            p_42_FondoAhorro(mTRABAJADOR,
                        mPERIODO,
                        mCONCEPTOS,
                        mANUALES,
                        mSALDOS,
                        mHORAsEXTRAS, "F")


            p_43_ValesGasolina_(mTRABAJADOR,
                        mPERIODO,
                        mCONCEPTOS)

            ' The voucher step runs before d_53_VALES_DESPENSA_FIN, which reads 45.Total.
            p_45_ValesDespensa_FIN(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mSALDOS,
                            mHORAsEXTRAS)

            p_45A_ComplementoVales_FIN_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mSALDOS,
                            mHORAsEXTRAS)


            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR,
                        mPERIODO,
                        mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mSALDOS)

            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            p_56B_RembolsoInfonavit(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mSALDOS,
                            mHORAsEXTRAS)

            ' fnAplicaPercepciones runs after every specific perception step and before the PERC,
            ' EXEN and PGR1 totals are formed.
            fnAplicaPercepciones(mTRABAJADOR,
            mPERIODO,
            mCONCEPTOS,
            mANUALES,
            mSALDOS,
            mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            ' The first pass of perception, exempt and taxable totals is taken before any
            ' deduction and before d_51_ISPT_ProyectaSUBSMen_FIN.
            c_PERC_PERCEPCIONES_(mTRABAJADOR,
                    mPERIODO,
                    mCONCEPTOS)

            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR,
                    mPERIODO,
                    mCONCEPTOS)

            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR,
                    mPERIODO, mCONCEPTOS)

            'CALCULO DE DEDUCCIONES------

            fnAplicaSaldoSyDeducciones(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mSALDOS,
                            mHORAsEXTRAS,
                            LiqPrestamos, "F")


            ' The subsidy flag comes from the settlement record, not from the period.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mFINIQUITO.AplicaPagoSubs)


            d_51x_REGLAMENTO_86_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            d_51xx_REGLAMENTO_79_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mSALDOS)

            d_52_Imss(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mSALDOS,
                            mHORAsEXTRAS, "F")

            d_53_VALES_DESPENSA_FIN(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            d_54_FONDO_AHORRO_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mSALDOS,
                            mANUALES)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            ' The housing credit deduction runs only when DVIG is positive.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR,
                                mPERIODO,
                                mCONCEPTOS,
                                mANUALES,
                                mSALDOS,
                                mHORAsEXTRAS)
            End If

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES)

            d_59_COMEDOREMPLEADOS_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            d_61_ANTICIPO_SUELDO_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            ' The same DVIG gate as above applies, and d_66_SEGURO_VIVIENDA_FIN_ also checks
            ' concept 56 itself.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR,
                                mPERIODO,
                                mCONCEPTOS,
                                mANUALES)
            End If

            d_99_SobreGiroFin_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            c_PIMSP_PROVISION_IMSS_G_(mTRABAJADOR,
                    mPERIODO,
                    mCONCEPTOS,
                    mANUALES)

            c_PINFP_PROVISION_INFONAVIT_G_(mTRABAJADOR,
                    mPERIODO,
                    mCONCEPTOS,
                    mANUALES)

            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR,
                    mPERIODO,
                    mCONCEPTOS)

            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            c_SAR_PROVISION_SAR_G_(mTRABAJADOR,
                    mPERIODO,
                    mCONCEPTOS,
                    mANUALES)

            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR,
                        mPERIODO,
                        mCONCEPTOS)

            ' PERC is computed a second time, after deductions and provisions, with DEDU right
            ' after it, so c_CHEQ_NOMINA_ELECTRONICA_ and c_DOS_POR_CIENTO_SN_ run on the final
            ' totals.
            c_PERC_PERCEPCIONES_(mTRABAJADOR,
                        mPERIODO,
                        mCONCEPTOS)

            c_DEDU_DEDUCCIONES_(mTRABAJADOR,
                        mPERIODO,
                        mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR,
                        mPERIODO,
                        mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR,
                        mPERIODO,
                        mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub


End Class
