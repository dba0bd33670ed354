' Computes a leaving worker's settlement by writing Total, Exento and Gravado into the items of a
' concepts collection keyed by code. Each method either takes captured inputs (Capturado, Cap1 to
' Cap3) or derives an amount from the daily wage, service dates, absence tables and the limits in
' gPARAMS02. ProcesarCalculoFiniquito drives one run: day counts first, then earnings, then the
' summary totals, then deductions, provisions and final totals. The order matters because later
' steps read what earlier ones left in shared items such as DVIG, DVAC, EX10, EX44 and the running
' taxable sum PGR1. A second collection supplies annual, monthly or bimonthly accumulations for
' limits that span several payrolls, and every method but the driver catches and shows its own
' exception, leaving its items as far as it got.
Imports LORVAVEX.ESPIRIT.COMMON.IO
Imports LORVAVEX.ESPIRIT.COMMON

''' <summary>
''' Methods receive the worker, period and collections as arguments and change the collection items
''' in place; they end without Return, so callers read results from the items, not from the Function
''' value.
''' </summary>
Public Class CLS_CRYSTAL_MELTANIA_fin
    Inherits CLS_CRYSTAL_MELTANIA
    Dim OPERACION As String

    ''' <summary>
    ''' Overtime for concept 10 and concept 11, priced per Cap1 unit from an eighth of the daily
    ''' wage, and for concepts 17 and 18, priced per Cap1 unit of whole daily wages. Concepts 10, 17
    ''' and 18 share one exempt limit in that order: 17 checks its half against what EX10 already
    ''' used, and 18 checks against EX10 plus EX17, so the three blocks must stay in this sequence.
    ''' Exempt parts go to the EXnn items and taxable parts are added to PGR1; mCONCEPTOSHrs and
    ''' mPERIODO are not read.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTRABAJADORLocal As CLS_TRABAJADOR = mTRABAJADOR
                ' Only 10, 11 and EX10 are cleared before work starts; 17, 18, EX17 and EX18 keep
                ' whatever values they held unless their own block rewrites them.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' The factor depends only on concept 10's Cap1, yet it also scales the limits for
                ' 17 and 18: a Cap1 of 6 gives 1, and a Cap1 of 9 or more gives 2.
                Dim FactorHorasExtras As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                If .Item("10").Capturado Then
                    ' Cap1 and Cap2 are alternatives: Cap1 alone is priced, Cap2 alone is a ready
                    ' amount, and when both or neither are nonzero Total keeps the 0 set above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        ' Each Cap1 unit is paid at twice an eighth of the daily wage: a wage of
                        ' 400 and a Cap1 of 3 give 400 / 8 * 2 * 3 = 300.
                        .Item("10").Total = (mTRABAJADORLocal.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    ElseIf .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' The limit is the UMA or the minimum wage, chosen by Exento_UMA, times 5 and
                    ' times the factor; with a minimum wage of 250 and a factor of 1 it is 1250.
                    Dim LimiteExentoHE As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario,
                                                       gPARAMS02.SalarioMinimoDf) * 5 * FactorHorasExtras
                    ' At or below the minimum wage the whole amount is exempt, and nothing is
                    ' added to PGR1 because the taxable part is 0.
                    If mTRABAJADORLocal.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Above the minimum wage, half the amount is exempt while that half fits
                        ' the limit: a Total of 300 gives 150 exempt and 150 taxable; a Total of
                        ' 3000 against a limit of 1250 gives 1250 exempt and 1750 taxable.
                        If .Item("10").Total / 2 <= LimiteExentoHE Then
                            .Item("EX10").Total = .Item("10").Total / 2

                            ' PGR1 accumulates only the taxable part, which here is the other
                            ' half.
                            .Item("PGR1").Total += .Item("10").Total / 2

                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = LimiteExentoHE

                            .Item("PGR1").Total += .Item("10").Total - LimiteExentoHE

                            .Item("10").Exento = LimiteExentoHE
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If
                ' Concept 11 pays three times an eighth of the daily wage per Cap1 unit and has no
                ' exemption, so all of it is taxable and goes to PGR1; Cap2 is not used.
                If .Item("11").Capturado Then
                    .Item("11").Total = (mTRABAJADORLocal.SueldoDiario / 8) * 3 * .Item("11").Cap1

                    .Item("PGR1").Total += .Item("11").Total

                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If
                ' Concept 17 prices Cap1 as whole daily wages at double rate, so a wage of 400 and
                ' a Cap1 of 2 give 1600. Its limit is rebuilt from 17's own Exento_UMA but uses
                ' the factor taken from concept 10.
                If .Item("17").Capturado Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = mTRABAJADORLocal.SueldoDiario * 2 * .Item("17").Cap1
                    ElseIf .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    Dim LimiteExentoHE As Double = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario,
                                                       gPARAMS02.SalarioMinimoDf) * 5 * FactorHorasExtras
                    If mTRABAJADORLocal.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The check counts EX10 so that 10 and 17 together stay within one limit.
                        ' EX10 of 900, a limit of 1250 and a Total of 800 give 400 + 900 = 1300,
                        ' which is over, so EX17 becomes 350 and 450 is taxable.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= LimiteExentoHE Then
                            .Item("EX17").Total = .Item("17").Total / 2

                            .Item("PGR1").Total += .Item("17").Total / 2

                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' In the over-limit branch EX17 is written first, so the PGR1 line
                            ' below reads the remainder just set.
                            .Item("EX17").Total = LimiteExentoHE - .Item("EX10").Total

                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total

                            .Item("17").Exento = LimiteExentoHE - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = mTRABAJADORLocal.SueldoDiario * 2 * .Item("18").Cap1
                    ElseIf .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    Dim LimiteExentoHE As Double = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario,
                                                       gPARAMS02.SalarioMinimoDf) * 5 * FactorHorasExtras
                    If mTRABAJADORLocal.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Concept 18 repeats the pattern with both EX10 and EX17 counted against
                        ' the limit; EX17 is read even when 17 was not captured in this run.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= LimiteExentoHE Then
                            .Item("EX18").Total = .Item("18").Total / 2

                            .Item("PGR1").Total += .Item("18").Total / 2

                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = LimiteExentoHE - .Item("EX10").Total - .Item("EX17").Total

                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total

                            .Item("18").Exento = LimiteExentoHE - .Item("EX10").Total - .Item("EX17").Total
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
    ''' Computes concept 19 from either Cap2 or Cap1 as a count of units, each priced at the daily
    ''' wage times gPARAMS02.PrimaDominical, with one UMA or minimum wage exempt per unit. Cap2
    ''' takes precedence and bypasses the exclusion checks. The Cap1 path first drops the concept
    ''' for workers matched by the exclusion parameters or whose rest day is DOMINGO.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim LimiteExento As Double
            With mCONCEPTOS
                ' The block runs when either capture is nonzero, even if Capturado is False. With
                ' Capturado True but both captures 0, neither inner branch runs and Total is left
                ' as it was.
                If (.Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado) Then
                    If (.Item("19").Cap2 <> 0) Then
                        .Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)

                        LimiteExento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario,
                                           gPARAMS02.SalarioMinimoDf)
                        ' The exempt cap scales with the unit count. A wage of 300, a factor of
                        ' 0.25 and a Cap2 of 2 give a Total of 150 against a cap of 2 * 250 = 500
                        ' at a minimum wage of 250, so all 150 is exempt and PGR1 is not touched.
                        If .Item("19").Total > LimiteExento * .Item("19").Cap2 Then
                            .Item("EX19").Total = LimiteExento * .Item("19").Cap2

                            ' Only the part above the cap is taxable and added to PGR1.
                            .Item("PGR1").Total += .Item("19").Total - LimiteExento * .Item("19").Cap2

                            .Item("19").Exento = LimiteExento * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total

                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf ((.Item("19").Cap1 <> 0)) Then
                        ' InStr gives a position, and any position above 0 counts as True, so a
                        ' match anywhere in the parameter string excludes the worker.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) Then
                            ' An excluded worker gets Capturado set to False and jumps to salir,
                            ' which leaves Total, EX19, Exento and Gravado untouched.
                            .Item("19").Capturado = False
                            GoTo salir
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) Then
                            .Item("19").Capturado = False
                            GoTo salir
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) Then
                            .Item("19").Capturado = False
                            GoTo salir
                        End If
                        ' Either of the two rest days set to DOMINGO excludes the worker in the
                        ' same way.
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            GoTo salir
                        End If


                        ' Uses the same pricing and per-unit cap as the Cap2 path, with Cap1 as
                        ' the count.
                        .Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)

                        LimiteExento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario,
                                           gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > LimiteExento * .Item("19").Cap1 Then
                            .Item("EX19").Total = LimiteExento * .Item("19").Cap1

                            .Item("PGR1").Total += .Item("19").Total - LimiteExento * .Item("19").Cap1

                            .Item("19").Exento = LimiteExento * .Item("19").Cap1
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
' This is the target of the exclusion jumps; it sits after End Try, so those exits leave the
' method without any further work.
salir:
    End Function

    ''' <summary>
    ''' Fills concept 20A with vacation days and their value, then mirrors the days into DVAC and
    ''' may seed concept 21's Cap1 for the prima step that runs later. A captured 20A is priced
    ''' directly. Otherwise key F09 reads days from a factor table by completed years, and any other
    ''' key accrues days for the span since the last anniversary.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim mTRABAJADORLocal As CLS_TRABAJADORc = mTRABAJADOR
        Dim mCONCEPTOSLocal As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try
            ' Captured: a nonzero Cap1 is days times the daily wage, otherwise Cap2 is the amount.
            ' A Cap1 of 0 leaves 20A.Cap1, and so DVAC, at 0.
            If mCONCEPTOSLocal.Item("20A").Capturado Then
                If mCONCEPTOSLocal.Item("20A").Cap1 <> 0 Then 'DIAS
                    mCONCEPTOSLocal.Item("20A").Total = mCONCEPTOSLocal.Item("20A").Cap1 * mTRABAJADORLocal.SueldoDiario
                Else
                    mCONCEPTOSLocal.Item("20A").Total = mCONCEPTOSLocal.Item("20A").Cap2
                End If

                ' Vacation pay has no exemption here: the whole Total is taxable and joins PGR1.
                mCONCEPTOSLocal.Item("PGR1").Total += mCONCEPTOSLocal.Item("20A").Total

                mCONCEPTOSLocal.Item("20A").Exento = 0
                mCONCEPTOSLocal.Item("20A").Gravado = mCONCEPTOSLocal.Item("20A").Total - mCONCEPTOSLocal.Item("20A").Exento
            ElseIf Not mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                ' Clearing 21 here means the block at the end of the method copies these days into
                ' 21.Cap1, unless 21.Cap3 is nonzero.
                mCONCEPTOSLocal.Item("21").Cap1 = 0
                mCONCEPTOSLocal.Item("21").Capturado = False

                Dim PrestacionPrimaVacacional As Double
                Dim Numer As Integer
                Dim Cantidad As Double
                Dim Importe As Double
                Dim ImporteFinal As Double
                Dim FechaAniversario As Date
                Dim DiasAniversario As Integer

                ' fnUltimoAniversario works from the hire date. When the leaving date falls before
                ' the date it returns, the start moves back one year, so the span is counted from
                ' the earlier anniversary.
                FechaAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                If mFINIQUITO.FechaBaja < FechaAniversario Then
                    FechaAniversario = DateAdd(DateInterval.Year, -1, FechaAniversario)
                End If
                ' Both ends are counted: an anniversary of 1 March and a leaving date of 1 March
                ' give 1 day.
                DiasAniversario = DateDiff(DateInterval.Day, FechaAniversario, mFINIQUITO.FechaBaja) + 1

                Dim iDiasTrabajoFactores As Integer = DiasAniversario


                ' Days earned are the annual entitlement prorated over 365. An entitlement of 12
                ' and 146 days give 12 / 365 * 146 = 4.8 days, worth 1920 at a wage of 400; the
                ' 4.8 is stored in Cap1.
                Cantidad = mTRABAJADORLocal.PrestacionVacaciones / 365
                Numer = iDiasTrabajoFactores
                Importe = Cantidad * Numer

                ImporteFinal = Importe * mTRABAJADORLocal.SueldoDiario

                PrestacionPrimaVacacional = Importe * (mTRABAJADORLocal.PrestacionPrimaVacacional / 100)

                mCONCEPTOSLocal.Item("20A").Cap1 = Importe '(Dias)
                mCONCEPTOSLocal.Item("20A").Total = ImporteFinal

                mCONCEPTOSLocal.Item("PGR1").Total += ImporteFinal

                mCONCEPTOSLocal.Item("20A").Exento = 0
                mCONCEPTOSLocal.Item("20A").Gravado = mCONCEPTOSLocal.Item("20A").Total - mCONCEPTOSLocal.Item("20A").Exento
            ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                mCONCEPTOSLocal.Item("21").Cap1 = 0
                mCONCEPTOSLocal.Item("21").Capturado = False

                Dim Numer As Integer
                ' Service years are inclusive days over 365, in whole years: 548 days gives 1
                ' and 400 days gives 1.
                Numer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                Numer = Numer \ 365
                Numer = Convert.ToInt32(Decimal.Truncate(Numer))
                ' Less than a year gives 0; the floor of 1 keeps the table lookup on
                ' the first year.
                Numer = IIf(Numer <= 0, 1, Numer)

                Dim Vacaciones As Double = 0
                ' FactoresDiferentes is asked for the company, the codes SAE and SA, and the year
                ' count; only the first row's VACACIONES_DIF is used.
                Dim gdtFACTORES_LOCAL As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE",
                                                                                   "SA", Numer)

                If gdtFACTORES_LOCAL IsNot Nothing Then
                    Dim oFactoresdr As DataRow = gdtFACTORES_LOCAL.Rows(0)
                    ' A DBNull column gives 0 days, and a Nothing table also leaves Vacaciones at
                    ' 0.
                    Vacaciones = IIf(Not IsDBNull(oFactoresdr("VACACIONES_DIF")), oFactoresdr("VACACIONES_DIF"), 0)
                End If
                mCONCEPTOSLocal.Item("20A").Cap1 = Vacaciones
                mCONCEPTOSLocal.Item("20A").Total = Vacaciones * mTRABAJADORLocal.SueldoDiario
                mCONCEPTOSLocal.Item("20A").Exento = 0
                mCONCEPTOSLocal.Item("20A").Gravado = mCONCEPTOSLocal.Item("20A").Total - mCONCEPTOSLocal.Item("20A").Exento
            End If

            ' DVAC ends as the days in 20A.Cap1, whichever branch ran; p_45A_ComplementoVales_FIN_
            ' later adds it to the voucher days.
            mCONCEPTOSLocal.Item("DVAC").Total = mCONCEPTOSLocal.Item("20A").Cap1
            ' Concept 21 keeps its own input when Cap3 is nonzero, or when Cap1 is nonzero, or
            ' when it is still marked captured. Only otherwise does it receive the vacation days
            ' and Capturado True, which sends p_21 down its captured path.
            If mCONCEPTOSLocal.Item("21").Cap3 <> 0 Or mCONCEPTOSLocal.Item("21").Capturado Then

            ElseIf mCONCEPTOSLocal.Item("21").Cap1 <> 0 Or mCONCEPTOSLocal.Item("21").Capturado Then

            Else
                mCONCEPTOSLocal.Item("21").Cap1 = mCONCEPTOSLocal.Item("20A").Cap1
                mCONCEPTOSLocal.Item("21").Capturado = True
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the unused vacation balance as concept 20B at the daily wage, all taxable and not added
    ''' to PGR1. The balance comes from a captured Cap1 or, when PagaVac is SI, from the first row
    ''' of MOD_TABLAS.gdtVACACIONESSALDOS for the worker; with neither, 20B ends at 0.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim mTRABAJADORLocal As CLS_TRABAJADORc = mTRABAJADOR
        Dim mCONCEPTOSLocal As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mFINIQUITOLocal As FINIQUITOS.CLS_FINIQUITO = mFINIQUITO
        Dim SaldoVacacional As Integer = 0
        Dim Prestacion As Integer = 0
        Dim Duracion As Integer = 0
        Dim drs() As DataRow
        Try
            If (mCONCEPTOSLocal.Item("20B").Capturado) Then
                ' CInt rounds half to even, so a captured 2.5 becomes 2 days. Prestacion and
                ' Duracion stay 0 on this path, so the writes below set Cap2 and Cap3 to 0.
                SaldoVacacional = CInt(mCONCEPTOSLocal.Item("20B").Cap1)
            ElseIf mFINIQUITOLocal.PagaVac = "SI" Then
                ' Single quotes in the worker key are doubled so the key stays one literal in the
                ' Select filter.
                drs = MOD_TABLAS.gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITOLocal.ClaveTrabajador, "'", "''") & "'")
                If drs.Length > 0 Then
                    SaldoVacacional = drs(0).Item("SALDO")
                    Prestacion = drs(0).Item("PRESTACION")
                    Duracion = drs(0).Item("DURACION")
                    mCONCEPTOSLocal.Item("20B").Cap1 = SaldoVacacional
                    mCONCEPTOSLocal.Item("20B").Cap2 = Prestacion
                    mCONCEPTOSLocal.Item("20B").Cap3 = Duracion
                End If
            End If
            ' The Cap fields are written on every path, so 20B reflects the days actually priced.
            mCONCEPTOSLocal.Item("20B").Cap1 = SaldoVacacional '(Dias)
            mCONCEPTOSLocal.Item("20B").Cap2 = Prestacion
            mCONCEPTOSLocal.Item("20B").Cap3 = Duracion
            ' A balance of 10 days at a wage of 400 gives 4000.
            mCONCEPTOSLocal.Item("20B").Total = (SaldoVacacional * mTRABAJADORLocal.SueldoDiario)
            mCONCEPTOSLocal.Item("20B").Exento = 0
            mCONCEPTOSLocal.Item("20B").Gravado = mCONCEPTOSLocal.Item("20B").Total
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses between p_21_PRIMA_VACACIONAL_CAPTURADA_ and p_21_PRIMA_VACACIONAL_PROPORCIONAL_ for
    ''' concept 21 and passes the same arguments through.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORLocal As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSLocal As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUALESLocal As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim mPERIODOLocal As CLS_PERIODO = mPERIODO
            ' The captured path is taken when Capturado is set, including when p_20A seeded it, or
            ' when Cap3 is nonzero.
            If mCONCEPTOSLocal.Item("21").Capturado Or mCONCEPTOSLocal.Item("21").Cap3 <> 0 Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADORLocal, mPERIODOLocal, mCONCEPTOSLocal, mANUALESLocal)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADORLocal, mPERIODOLocal, mCONCEPTOSLocal, mANUALESLocal)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 30 as a captured amount, a table value for key F09, or the days earned this
    ''' calendar year net of absences. It then splits the amount against an exemption of 30 UMA or
    ''' minimum-wage days, less the EX30 already accumulated this year. The taxable part is not
    ''' added to PGR1 here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim mCONCEPTOSLocal As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORLocal As CLS_TRABAJADOR = mTRABAJADOR
            Dim gdtAUSENTISMOS_LOCAL As DataTable
            Dim AguinaldoFinal As Double
            Dim FechaInicioAnio As Date
            Dim AgunaldoCantidad As Double
            Dim AguinaldoImporte As Double
            Dim AguinaldoExento As Double
            Dim AguinaldoMontoAnual As Double
            Dim I As Integer
            Dim mEspEjercicio As String
            Dim iDiasAusentismos As Integer
            If mCONCEPTOSLocal.Item("30").Capturado Then
                ' A captured Cap1 is taken as the amount itself, not multiplied by the wage; Cap2
                ' is the fallback.
                If mCONCEPTOSLocal.Item("30").Cap1 <> 0 Then 'DIAS
                    mCONCEPTOSLocal.Item("30").Total = mCONCEPTOSLocal.Item("30").Cap1
                ElseIf mCONCEPTOSLocal.Item("30").Cap2 <> 0 Then
                    mCONCEPTOSLocal.Item("30").Total = mCONCEPTOSLocal.Item("30").Cap2
                Else
                    mCONCEPTOSLocal.Item("30").Total = 0
                End If
            Else
                If Not mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' The year is the leaving date's. A first-of-January date reads the same as
                    ' day/month or month/day.
                    FechaInicioAnio = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                    ' A worker hired this year accrues from the hire date instead of 1 January.
                    If mFINIQUITO.FechaIngreso >= FechaInicioAnio Then
                        FechaInicioAnio = mFINIQUITO.FechaIngreso
                    End If
                    gdtAUSENTISMOS_LOCAL = mTRABAJADORLocal.GetAusentismos()
                    If gdtAUSENTISMOS_LOCAL IsNot Nothing Then
                        ' Absences of types F, P, X and S between the start and the leaving date,
                        ' both inclusive, reduce the days, and each matching row counts as one
                        ' day. Dates are written month-first inside # for the DataTable
                        ' expression.
                        mEspEjercicio = "(fecha_ausentismo>=#" & Format(FechaInicioAnio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        iDiasAusentismos = gdtAUSENTISMOS_LOCAL.Select(mEspEjercicio).Length
                    End If
                    ' Example: a start of 1 January and a leaving date of 31 March in a non-leap
                    ' year give 90 days. Five absences leave 85, and an entitlement of 15 gives 15
                    ' / 365 * 85, about 3.49 days, worth about 1397 at a wage of 400.
                    I = DateDiff(DateInterval.Day, FechaInicioAnio, mFINIQUITO.FechaBaja) + 1 - iDiasAusentismos
                    AgunaldoCantidad = mTRABAJADORLocal.PrestacionAguinaldo / 365
                    AguinaldoImporte = AgunaldoCantidad * I
                    AguinaldoFinal = AguinaldoImporte * mTRABAJADORLocal.SueldoDiario


                    mCONCEPTOSLocal.Item("30").Cap1 = (AgunaldoCantidad * I)
                    mCONCEPTOSLocal.Item("30").Total = AguinaldoFinal
                Else
                    Dim Numer As Integer
                    Numer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    ' Same whole service years and floor of 1 as in p_20A.
                    Numer = Numer \ 365
                    Numer = Convert.ToInt32(Decimal.Truncate(Numer))
                    Numer = IIf(Numer <= 0, 1, Numer)
                    I = 0
                    ' Years are computed as in p_20A, and the first row's AGUINALDO_DIF is taken
                    ' as days.
                    Dim gdtFACTORES_LOCAL As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Numer)
                    If gdtFACTORES_LOCAL IsNot Nothing Then
                        Dim oFactoresdr As DataRow = gdtFACTORES_LOCAL.Rows(0)
                        I = IIf(Not IsDBNull(oFactoresdr("AGUINALDO_DIF")), oFactoresdr("AGUINALDO_DIF"), 0)
                    End If
                    mCONCEPTOSLocal.Item("30").Cap1 = I
                    mCONCEPTOSLocal.Item("30").Total = I * mTRABAJADORLocal.SueldoDiario
                End If
            End If
            ' The annual cap is 30 days of UMA or minimum wage, chosen by Exento_UMA. The
            ' exemption already used this year, from mANUALES EX30, is taken off and the remainder
            ' floored at 0.
            AguinaldoExento = IIf(mCONCEPTOSLocal.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30,
                                  gPARAMS02.SalarioMinimoDf * 30)
            AguinaldoMontoAnual = mANUALES.Item("EX30").AcumuladoAnual

            AguinaldoExento -= AguinaldoMontoAnual
            AguinaldoExento = IIf(AguinaldoExento < 0, 0, AguinaldoExento)

            ' Example: a minimum wage of 250 gives 7500, and 2000 already used leaves 5500. A
            ' Total of 1397 is then wholly exempt, while 8000 would be 5500 exempt and 2500
            ' taxable. With nothing left, all of Total is taxable.
            If mCONCEPTOSLocal.Item("30").Total > AguinaldoExento And AguinaldoExento > 0 Then

                mCONCEPTOSLocal.Item("EX30").Total = AguinaldoExento
                mCONCEPTOSLocal.Item("30").Exento = AguinaldoExento
                mCONCEPTOSLocal.Item("30").Gravado = mCONCEPTOSLocal.Item("30").Total - mCONCEPTOSLocal.Item("30").Exento
            ElseIf mCONCEPTOSLocal.Item("30").Total <= AguinaldoExento And AguinaldoExento > 0 Then
                mCONCEPTOSLocal.Item("EX30").Total = mCONCEPTOSLocal.Item("30").Total
                mCONCEPTOSLocal.Item("30").Exento = mCONCEPTOSLocal.Item("30").Total
                mCONCEPTOSLocal.Item("30").Gravado = mCONCEPTOSLocal.Item("30").Total - mCONCEPTOSLocal.Item("30").Exento
            ElseIf AguinaldoExento = 0 Then
                mCONCEPTOSLocal.Item("EX30").Total = 0
                mCONCEPTOSLocal.Item("30").Exento = 0
                mCONCEPTOSLocal.Item("30").Gravado = mCONCEPTOSLocal.Item("30").Total - mCONCEPTOSLocal.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 32 from a captured input or from the settlement record's seniority amount,
    ''' months or days, in that order of precedence. Key F05 ignores Capturado and prices days with
    ''' 32.Cap3 as the daily rate instead of the worker's wage.
    ''' </summary>
    Public Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim mDeduccionLocal As CLS_CONCEPTO = mCONCEPTOS.Item("32")
            ' Captured and not F05: Cap1 is days at the daily wage, otherwise Cap2, otherwise Cap3
            ' as the amount.
            If mDeduccionLocal.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                'NO APLICA PARA AUTOMATICOS
                If mDeduccionLocal.Cap1 <> 0 Then
                    mDeduccionLocal.Total = mDeduccionLocal.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mDeduccionLocal.Cap2 <> 0 Then
                    mDeduccionLocal.Total = mDeduccionLocal.Cap2
                ElseIf mDeduccionLocal.Cap3 <> 0 Then
                    mDeduccionLocal.Total = mDeduccionLocal.Cap3
                Else
                    mDeduccionLocal.Total = 0
                End If
            ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then


                ' Not captured: the first nonzero source wins, and Cap1 records the equivalent
                ' days. If all four sources are 0, the item is left unchanged.
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    mDeduccionLocal.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    mDeduccionLocal.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    ' Months count as 30 days: 3 months give a Cap1 of 90 and, at a wage of 400, a
                    ' Total of 36000.
                    mDeduccionLocal.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    mDeduccionLocal.Total = ((mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario)

                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    mDeduccionLocal.Cap1 = mFINIQUITO.IndeminizacionDias
                    mDeduccionLocal.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    mDeduccionLocal.Cap1 = mFINIQUITO.AntiguedadDias
                    mDeduccionLocal.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                End If
            Else
                ' F05 uses Cap3 as the rate, so 3 months at a Cap3 of 350 give 31500. A fixed
                ' AntiguedadMonto is turned back into days by dividing by Cap3.
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    mDeduccionLocal.Cap1 = mFINIQUITO.AntiguedadMonto / mDeduccionLocal.Cap3
                    mDeduccionLocal.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    mDeduccionLocal.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    mDeduccionLocal.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mDeduccionLocal.Cap3
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    mDeduccionLocal.Cap1 = mFINIQUITO.IndeminizacionDias
                    mDeduccionLocal.Total = mFINIQUITO.IndeminizacionDias * mDeduccionLocal.Cap3
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    mDeduccionLocal.Cap1 = mFINIQUITO.AntiguedadDias
                    mDeduccionLocal.Total = mFINIQUITO.AntiguedadDias * mDeduccionLocal.Cap3
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 32A takes a captured day count and amount, or derives a year count from
    ''' AntiguedadDias. For key F03, or a worker whose Antiguedad is 15 or more, it then recomputes
    ''' Cap1 and Total from that count, replacing a captured Total too. The result is wholly taxable
    ''' and is not added to PGR1.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim tope_uma As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario,
                                         gPARAMS02.SalarioMinimoDf)

            Dim Dias32A As Double
            ' Captured: Cap1 is the count used below and Cap2 is the amount.
            If mCONCEPTOS.Item("32A").Capturado Then
                Dias32A = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                Dias32A = mFINIQUITO.AntiguedadDias

                Dias32A = Dias32A / 365

                ' Years are rounded up only when the fraction is 0.49 or more. 1640 days give
                ' 4.493, so 5; 1600 days give 4.384, which stays fractional because the else
                ' branch recomputes the same quotient.
                If Dias32A - Convert.ToDouble(Decimal.Truncate(New Decimal(Dias32A))) >= 49 / 100 Then
                    Dias32A = Decimal.Add(Decimal.Truncate(New Decimal(Dias32A)), 1)
                Else
                    Dias32A = mFINIQUITO.AntiguedadDias / 365
                End If
            End If
            ' Cap1 is the count times Antiguedad expressed in days, and Total is that times the
            ' daily wage. A count of 5 and an Antiguedad of 2 give 5 * 730 = 3650, and 1460000 at
            ' a wage of 400.
            If Dias32A > 0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS.Item("32A").Cap1 = Dias32A * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If

                ' When both conditions hold, the second block writes the same values again.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = Dias32A * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If
            ' Exento is 0 on every path, so Gravado equals Total.
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 32B takes Cap1 as its amount. Otherwise Total is left as it was, and no exempt or
    ''' taxable split is made here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSLocal As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOSLocal.Item("32B").Capturado Then
                mCONCEPTOSLocal.Item("32B").Total = mCONCEPTOSLocal.Item("32B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 33 prices days at the daily wage capped at twice topeUma, which is the UMA when
    ''' AplicaUma is SI and the minimum wage otherwise. Captured Cap1 days use that capped rate, and
    ''' Cap2 is a ready amount. Uncaptured, key F03 or a worker Antiguedad of 15 or more multiplies
    ''' the rate by PrimaAntiguedad and by FINIQUITO.Antiguedad rounded to whole years.
    ''' c_EXENTOS_INDEMNIZACION_ runs after this step in the driver.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim topeUma As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario,
                                        gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' The cap uses a strict greater-than, so a wage exactly at twice topeUma is
                    ' paid at the wage, which is the same value.
                    If mTRABAJADOR.SueldoDiario > topeUma * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (topeUma * 2)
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
                    Dim Antiguedad As Double = mFINIQUITO.Antiguedad
                    ' This is the same 0.49 rule as in p_32A, but the lower case truncates: 7.6
                    ' years give 8, and 7.3 give 7.
                    If Antiguedad - Convert.ToDouble(Decimal.Truncate(New Decimal(Antiguedad))) >= 49 / 100 Then
                        Antiguedad = Decimal.Add(Decimal.Truncate(New Decimal(Antiguedad)), 1)
                    Else
                        Antiguedad = Convert.ToDouble(Decimal.Truncate(New Decimal(Antiguedad)))
                    End If


                    ' Example: a topeUma of 250 caps the rate at 500, so a wage of 600 uses 500.
                    ' PrimaAntiguedad 12 and 8 years then give 500 * 12 * 8 = 48000. Cap1 stores
                    ' PrimaAntiguedad, not days.
                    If mTRABAJADOR.SueldoDiario > topeUma * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((topeUma * 2) * mFINIQUITO.PrimaAntiguedad) * Antiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * Antiguedad
                    End If
                End If

                ' Uses the same formula as the F03 block; when both conditions hold, the result is
                ' written twice.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    Dim Antiguedad As Double = mFINIQUITO.Antiguedad
                    If Antiguedad - Convert.ToDouble(Decimal.Truncate(New Decimal(Antiguedad))) >= 49 / 100 Then
                        Antiguedad = Decimal.Add(Decimal.Truncate(New Decimal(Antiguedad)), 1)
                    Else
                        Antiguedad = Convert.ToDouble(Decimal.Truncate(New Decimal(Antiguedad)))
                    End If
                    If mTRABAJADOR.SueldoDiario > topeUma * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((topeUma * 2) * mFINIQUITO.PrimaAntiguedad) * Antiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * Antiguedad
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 40B: a captured Cap1 replaces Total. Either way the current Total is added to PGR1
    ''' and treated as fully taxable, so whatever earlier steps left in 40B is counted here.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOSLocal As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If mCONCEPTOSLocal.Item("40B").Capturado Then
                mCONCEPTOSLocal.Item("40B").Total = mCONCEPTOSLocal.Item("40B").Cap1
            End If

            mCONCEPTOSLocal.Item("PGR1").Total += mCONCEPTOSLocal.Item("40B").Total

            mCONCEPTOSLocal.Item("40B").Exento = 0
            mCONCEPTOSLocal.Item("40B").Gravado = mCONCEPTOSLocal.Item("40B").Total - mCONCEPTOSLocal.Item("40B").Exento

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 41A: a captured Cap2 wins over Cap1 as the amount and is copied into 53E. The
    ''' current Total is then added to PGR1 and made fully taxable, whether captured or not.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOSLocal As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOSLocal.Item("41A").Capturado Then
                If mCONCEPTOSLocal.Item("41A").Cap2 <> 0 Then
                    mCONCEPTOSLocal.Item("41A").Total = mCONCEPTOSLocal.Item("41A").Cap2
                Else
                    mCONCEPTOSLocal.Item("41A").Total = mCONCEPTOSLocal.Item("41A").Cap1
                End If

                mCONCEPTOSLocal.Item("53E").Total = mCONCEPTOSLocal.Item("41A").Total
            End If


            mCONCEPTOSLocal.Item("PGR1").Total += mCONCEPTOSLocal.Item("41A").Total

            mCONCEPTOSLocal.Item("41A").Exento = 0
            mCONCEPTOSLocal.Item("41A").Gravado = mCONCEPTOSLocal.Item("41A").Total - mCONCEPTOSLocal.Item("41A").Exento
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 41C: captured Cap1 days at the daily wage, such as 2 days at 400 giving 800, are
    ''' added both to 41C and to 40B, whose split is rebuilt as fully taxable. Uncaptured, 41C keeps
    ''' its Total and 40B is untouched. The 41C Total then joins PGR1.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOSLocal As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORLocal As CLS_TRABAJADOR = mTRABAJADOR
            If mCONCEPTOSLocal.Item("41C").Capturado Then
                ' Cap1 is days at the daily wage. The result is also added to 40B. In
                ' ProcesarCalculoFiniquito p_40B has already run, so the amount added here is
                ' not added to PGR1 by that method.
                mCONCEPTOSLocal.Item("41C").Total = mCONCEPTOSLocal.Item("41C").Cap1 * mTRABAJADORLocal.SueldoDiario
                mCONCEPTOSLocal.Item("40B").Total = mCONCEPTOSLocal.Item("40B").Total + mCONCEPTOSLocal.Item("41C").Total
                mCONCEPTOSLocal.Item("40B").Exento = 0
                mCONCEPTOSLocal.Item("40B").Gravado = mCONCEPTOSLocal.Item("40B").Total - mCONCEPTOSLocal.Item("40B").Exento
            End If


            mCONCEPTOSLocal.Item("PGR1").Total += mCONCEPTOSLocal.Item("41C").Total

            mCONCEPTOSLocal.Item("41C").Exento = 0
            mCONCEPTOSLocal.Item("41C").Gravado = mCONCEPTOSLocal.Item("41C").Total - mCONCEPTOSLocal.Item("41C").Exento
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 44 returns the savings balance: captured amounts in Cap1, Cap2, Cap3 precedence, or
    ''' the balance under saldo 54 plus this run's concept 42. The whole amount is exempt. EX44 is
    ''' assigned rather than added to, so this must run before p_44A, which adds its part.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mCONCEPTOSLocal As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With mCONCEPTOSLocal.Item("44")
                If .Capturado Then
                    If .Cap1 <> 0 Then 'DIAS
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                    .Exento = .Total
                    mCONCEPTOSLocal.Item("EX44").Total = .Exento
                Else
                    ' When saldo 54 is missing, Total and Exento keep their previous values and 42
                    ' is still added on top.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If

                    .Total += mCONCEPTOSLocal.Item("42").Total
                    .Exento += mCONCEPTOSLocal.Item("42").Total

                    mCONCEPTOSLocal.Item("EX44").Total = .Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This is the company side of the same pattern, using saldo 54A and the same concept 42. EX44
    ''' accumulates here, so after both methods run it holds the sum of the two exempt amounts.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mCONCEPTOSLocal As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With mCONCEPTOSLocal.Item("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then 'DIAS
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                    .Exento = .Total
                    mCONCEPTOSLocal.Item("EX44").Total += .Exento
                Else

                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If

                    .Total += mCONCEPTOSLocal.Item("42").Total
                    .Exento += mCONCEPTOSLocal.Item("42").Total

                    mCONCEPTOSLocal.Item("EX44").Total += .Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 45 food vouchers: days from DVIG or DNOM plus SEPD and DPEND, priced at the daily
    ''' wage times a rate chosen by worker type, with an exempt limit of one UMA or minimum wage per
    ''' day. The exempt and taxable split is written to concept 49, which mirrors the total; 45
    ''' itself gets only Total.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                                                  mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mPERIODOLocal As CLS_PERIODO = mPERIODO
            Dim mTRABAJADORLocal As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSLocal As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim mCLS_TRABAJADOR_SIGUIENTE As Double
            mCLS_TRABAJADOR_SIGUIENTE = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADORLocal.Clave.Trim, mPERIODOLocal.Ejercicio, mPERIODOLocal.MesAcumula)

            Dim mCLS_TRABAJADOR_SIGUIENTEACTUAL As Double
            mCLS_TRABAJADOR_SIGUIENTEACTUAL = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADORLocal.Clave.Trim, mPERIODOLocal.Ejercicio, mPERIODOLocal.MesAcumula)

            Dim DiasVales As Integer

            ' DNOM wins whenever it is nonzero. DVIG is used only when DNOM is 0, and with both at
            ' 0 the base is 0.
            If mCONCEPTOSLocal.Item("DVIG").Total <> 0 And mCONCEPTOSLocal.Item("DNOM").Total = 0 Then
                DiasVales = mCONCEPTOSLocal.Item("DVIG").Total
            ElseIf mCONCEPTOSLocal.Item("DVIG").Total = 0 And mCONCEPTOSLocal.Item("DNOM").Total <> 0 Then
                DiasVales = mCONCEPTOSLocal.Item("DNOM").Total
            ElseIf mCONCEPTOSLocal.Item("DVIG").Total <> 0 And mCONCEPTOSLocal.Item("DNOM").Total <> 0 Then
                DiasVales = mCONCEPTOSLocal.Item("DNOM").Total
            End If

            ' DiasVales is an Integer, so fractional day totals are rounded when the sum is
            ' stored.
            DiasVales = DiasVales + mCONCEPTOSLocal.Item("SEPD").Total + mCONCEPTOSLocal.Item("DPEND").Total


            Dim ExentoVales As Double
            ' Multiplying by 30 and then dividing by 30 cancels, leaving one limit unit per day:
            ' 250 and 15 days give 3750.
            ExentoVales = IIf(mCONCEPTOSLocal.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
            ExentoVales = (ExentoVales / 30) * DiasVales

            Dim ValesTotal As Double = 0
            mCONCEPTOSLocal.Item("45").Total = ValesTotal
            ' Captured: Cap1 is the amount and is wholly exempt, without the day limit.
            If mCONCEPTOSLocal.Item("45").Capturado Then
                ValesTotal = mCONCEPTOSLocal.Item("45").Cap1
                mCONCEPTOSLocal.Item("45").Total = ValesTotal

                mCONCEPTOSLocal.Item("49").Total = mCONCEPTOSLocal.Item("45").Total
                mCONCEPTOSLocal.Item("EX49").Total = ValesTotal


                mCONCEPTOSLocal.Item("49").Exento = ValesTotal
                mCONCEPTOSLocal.Item("49").Gravado = mCONCEPTOSLocal.Item("49").Total - mCONCEPTOSLocal.Item("49").Exento
            Else
                Dim importevale As Double
                ' Worker types starting with S use ValesDespensaSp, and all others use
                ' ValesDespensaCp.
                If Mid(mTRABAJADORLocal.TipoTrabajador.Trim, 1, 1) = "S" Then
                    importevale = gPARAMS02.ValesDespensaSp
                Else
                    importevale = gPARAMS02.ValesDespensaCp
                End If
                ' Example: a wage of 400, 15 days and a rate of 0.1 give 600. At a limit of 3750
                ' all 600 is exempt, while 5000 would split into 3750 exempt and 1250 taxable.
                ValesTotal = (mTRABAJADORLocal.SueldoDiario * DiasVales) * importevale
                mCONCEPTOSLocal.Item("45").Total = ValesTotal
                Dim ValeEx As Double
                ValeEx = IIf(mCONCEPTOSLocal.Item("45").Total <= ExentoVales, mCONCEPTOSLocal.Item("45").Total, ExentoVales)


                mCONCEPTOSLocal.Item("49").Total = mCONCEPTOSLocal.Item("45").Total
                mCONCEPTOSLocal.Item("EX49").Total = ValeEx

                mCONCEPTOSLocal.Item("49").Exento = ValeEx
                mCONCEPTOSLocal.Item("49").Gravado = mCONCEPTOSLocal.Item("49").Total - mCONCEPTOSLocal.Item("49").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 45A resets to 0. Only when captured does it take Cap2 as a ready amount, or prorate
    ''' Cap1 over 30 days by the run's net voucher days, capped at 30 days of UMA or minimum wage.
    ''' The result joins PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOSLocal As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORLocal As CLS_TRABAJADORc = mTRABAJADOR
            Dim mANUALESLocal As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPERIODOLocal As CLS_PERIODO = mPERIODO
            Dim DiasMes As Double
            Dim valesDias As Double
            Dim limiteExento As Double

            Dim ValesNomina As Double

            mCONCEPTOSLocal.Item("45A").Total = 0
            mTRABAJADORLocal.LoadKardexBasico()
            DiasMes = DateTime.DaysInMonth(Year(mPERIODOLocal.FechaInicial), Month(mPERIODOLocal.FechaInicial))

            ' Net days are DVIG + DVAC + SEPD + DPEND − DAUS + DIASO, where DVAC is the vacation
            ' day count that p_20A wrote.
            valesDias = mCONCEPTOSLocal.Item("DVIG").Total + mCONCEPTOSLocal.Item("DVAC").Total +
                        mCONCEPTOSLocal.Item("SEPD").Total + mCONCEPTOSLocal.Item("DPEND").Total

            valesDias = valesDias - mCONCEPTOSLocal.Item("DAUS").Total

            valesDias = valesDias + mCONCEPTOSLocal.Item("DIASO").Total

            limiteExento = mANUALESLocal.Item("DVIG").AcumuladoMensual + mANUALESLocal.Item("DVAC").AcumuladoMensual +
                           mANUALESLocal.Item("SEPD").AcumuladoMensual + mANUALESLocal.Item("DPEND").AcumuladoMensual


            limiteExento = limiteExento - mANUALESLocal.Item("DAUS").AcumuladoMensual

            limiteExento = limiteExento + mANUALESLocal.Item("DIASO").AcumuladoMensual

            Dim limiteTotal As Double


            limiteTotal = IIf(mCONCEPTOSLocal.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario,
                              gPARAMS02.SalarioMinimoDf) * 30
            ' Math.Round with no mode rounds half to even, so a cap of 7500.5 becomes 7500.
            limiteTotal = Math.Round(limiteTotal, 0)

            If mCONCEPTOSLocal.Item("45A").Capturado Then
                If mCONCEPTOSLocal.Item("45A").Cap2 <> 0 Then
                    mCONCEPTOSLocal.Item("45A").Total = mCONCEPTOSLocal.Item("45A").Cap2
                Else
                    ' Example: a Cap1 of 1200 and 20 days give 1200 / 30 * 20 = 800, under a cap
                    ' of 7500. Cap2 bypasses the cap.
                    ValesNomina = (mCONCEPTOSLocal.Item("45A").Cap1 / 30) * valesDias
                    mCONCEPTOSLocal.Item("45A").Total = ValesNomina
                    If mCONCEPTOSLocal.Item("45A").Total > limiteTotal Then
                        mCONCEPTOSLocal.Item("45A").Total = limiteTotal
                    End If
                End If
            End If

            mCONCEPTOSLocal.Item("PGR1").Total += mCONCEPTOSLocal.Item("45A").Total

            mCONCEPTOSLocal.Item("45A").Exento = 0
            mCONCEPTOSLocal.Item("45A").Gravado = mCONCEPTOSLocal.Item("45A").Total - mCONCEPTOSLocal.Item("45A").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 49Y takes a captured amount with Cap1, Cap2, Cap3 precedence, or a value read from
    ''' the saldos collection. No exempt split or PGR1 entry is made here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Y")
                If .Capturado Then
                    If .Cap1 <> 0 Then 'DIAS
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mSALDOS.Item("49Y") IsNot Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 49Z only takes a captured amount with Cap1, Cap2, Cap3 precedence; uncaptured, Total
    ''' is left as it was.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Z")
                If .Capturado Then
                    If .Cap1 <> 0 Then 'DIAS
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
    ''' This overridable step hands the work to CalculaISRFiniquitoIncisoC; the driver passes
    ''' mFINIQUITO.AplicaPagoSubs as the last argument.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       mANUALES As CLS_COLLECTION_CONCEPTOS, AplicaPagoSubs As Boolean)
        Try
            Call CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction 53 takes a captured Cap1, or the voucher Total of 45 floored at 0. The driver runs
    ''' it after p_45_ValesDespensa_FIN, so it sees this run's value.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Deduction 54B takes a captured amount, or both savings balances 54 and 54A plus twice this
    ''' run's concept 42, less what 54B already accumulated this year. Example: 5000 + 5000 + 2 *
    ''' 200 − 1000 = 9400. Without saldo 54, Total is left as it was.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                   mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim Acumulado_54B As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")
                If .Capturado Then
                    If .Cap1 <> 0 Then 'DIAS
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
                        .Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + mCONCEPTOS.Item("42").Total * 2 _
                                 - Acumulado_54B
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Union dues 58 are reset to 0 first, then take a captured Cap1 or, for workers with a nonzero
    ''' DVIG, a rule chosen by category and company. The fixed CuotaSindicalMonto applies to
    ''' category S outside companies 001, 002, 003, 004, 006, 009 and 012 when the amount is
    ''' nonzero. It also applies to company 005 outside branch 005, regardless of category.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim topeuma As Double = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                mCONCEPTOS.Item("58").Total = 0
                If mCONCEPTOS.Item("58").Capturado Then
                    mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                ElseIf mCONCEPTOS.Item("DVIG").Total <> 0 Then
                    If (.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (.ClaveCompania.Trim <> "001" And .ClaveCompania.Trim <> "002" _
                                                                                          And .ClaveCompania.Trim <> "003" And .ClaveCompania.Trim <> "004" And .ClaveCompania.Trim <> "006" And .ClaveCompania.Trim <> "012" And .ClaveCompania.Trim <> "009")) _
                        Or (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim <> "005") Then
                        mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ' Remaining category S cases: company 003 pays 3% of the daily wage per DNOM
                    ' day, so 400 * 0.03 * 7 = 84. Company 009 with DNOM above 0 pays twice the
                    ' fixed amount less this month's 58A accumulation. All others stay at 0.
                    ElseIf .CategoriaFactor.Trim = "S" Then

                        If (.ClaveCompania.Trim = "003") Then
                            mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.03 * mCONCEPTOS.Item("DNOM").Total
                        End If
                        If (.ClaveCompania.Trim = "009") Then
                            If mCONCEPTOS.Item("DNOM").Total > 0 Then
                                mCONCEPTOS.Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - mANUALES.Item("58A").AcumuladoMensual
                            End If
                        End If


                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 58A applies to companies 009 and 012, category S, with at least one DNOM day. It
    ''' takes a captured Cap1, or tops the monthly accumulation up to 69, so 40 already taken gives
    ''' 29. At 69 or more, or outside these conditions, Total is left as it was.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                    If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then 'Otros Sindicalizados 

                        If mCONCEPTOS.Item("58A").Capturado Then
                            mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                        Else
                            If mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                            End If

                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same top-up rule as 58A with a monthly target of 5, so 2 already taken gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                    If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then 'Otros Sindicalizados 

                        If mCONCEPTOS.Item("58B").Capturado Then
                            mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                        Else
                            If mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction 66 applies only when concept 56 has a Total. It takes a captured Cap1, Cap2, Cap3
    ''' in that precedence, or tops the bimonthly accumulation up to PolizaSeguroInfonavit; a policy
    ''' of 15 with 10 taken gives 5. Without 56 it is 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 <> 0 Then 'DIAS
                            .Item("66").Total = .Item("66").Cap1

                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            ' When all captures are 0 the code lands here, so Total becomes 0.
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
    ''' <summary>
    ''' Deduction 99 takes a captured Cap1 as its amount; otherwise it is untouched.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim DiaIni As Date
                Dim DiaFin As Date
                Dim gdtAUSENTISMOS_LOCAL As DataTable
                Dim mEspEjercicio As String
                Dim iDiasAusentismos As Integer = 0

                If mCONCEPTOS.Item("DINCAP").Capturado Then
                    mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                Else

                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        DiaIni = mPERIODO.FechaCorteInicial
                        DiaFin = mPERIODO.FechaCorteFinal
                    Else
                        DiaIni = mPERIODO.FechaInicial
                        DiaFin = mPERIODO.FechaFinal
                    End If

                    ' A movement dated inside the window moves the window's start to that date, so
                    ' absences before it are not counted.
                    If .FechaUltimoMov >= DiaIni And .FechaUltimoMov <= DiaFin Then
                        DiaIni = .FechaUltimoMov
                    End If

                    gdtAUSENTISMOS_LOCAL = .GetAusentismos
                    If gdtAUSENTISMOS_LOCAL IsNot Nothing Then
                        mEspEjercicio = "(fecha_ausentismo>=#" & Format(DiaIni, "MM/dd/yyyy") &
                                        "#) AND (fecha_ausentismo<=#" & Format(DiaFin, "MM/dd/yyyy") &
                                        "#) AND (tipo_ausentismo IN ('I'))"
                        iDiasAusentismos = gdtAUSENTISMOS_LOCAL.Select(mEspEjercicio).Length
                    End If

                    mCONCEPTOS.Item("DINCAP").Total = iDiasAusentismos

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absences for DIASF from a captured Cap1 or, only when PagoVigencia is NO,
    ''' from the rows of MOD_TABLAS.gdtFALTAS whose cve146 equals the worker key. Otherwise DIASF is
    ''' left as it was.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim DiaIni As Date
                Dim DiaFin As Date

                Dim iDiasAusentismos As Integer = 0
                If mCONCEPTOS.Item("DIASF").Capturado Then
                    mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        DiaIni = mPERIODO.FechaCorteInicial
                        DiaFin = mPERIODO.FechaCorteFinal
                    Else
                        DiaIni = mPERIODO.FechaInicial
                        DiaFin = mPERIODO.FechaFinal
                    End If

                    If .FechaUltimoMov >= DiaIni And .FechaUltimoMov <= DiaFin Then
                        DiaIni = .FechaUltimoMov
                    End If

                    Dim mESP_DiasFaltas As String = "(cve146='" & .Clave.Trim.Replace("'", "''") & "')"
                    iDiasAusentismos = MOD_TABLAS.gdtFALTAS.Select(mESP_DiasFaltas).Length

                    ' Payroll type 1 is capped at 6 days, so 8 matching rows give 6.
                    If .ClaveTipoNomina.Trim = "1" And iDiasAusentismos > 6 Then
                        iDiasAusentismos = 6
                    End If
                    mCONCEPTOS.Item("DIASF").Cap1 = iDiasAusentismos
                    mCONCEPTOS.Item("DIASF").Total = iDiasAusentismos
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out DVIG from a captured Cap1, or from DiasTrabajados less the vacation days already
    ''' in DVAC, floored at 0. With PagoConfianza on, a worker type other than SA in a month-end
    ''' period is limited to 15 worked days. That limit applies when the period has at least 15 days
    ''' and DiasTrabajados exceeds 15.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTRABAJADORLocal As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODOLocal As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOSLocal As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With mCONCEPTOSLocal

                ' A nonzero Cap1 counts as captured even when Capturado is False.
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                ElseIf gPARAMS02.PagoConfianza Then
                    If Not mTRABAJADORLocal.TipoTrabajador.Trim = "SA" And mPERIODOLocal.IsMesFin Then
                        If mPERIODOLocal.Dias >= 15 And mTRABAJADORLocal.DiasTrabajados > 15 Then
                            ' Example: 16 worked days in a 16-day period with 3 in DVAC give 15 −
                            ' 3 = 12.
                            .Item("DVIG").Total = 15 - .Item("DVAC").Total
                        Else
                            .Item("DVIG").Total = mTRABAJADORLocal.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = mTRABAJADORLocal.DiasTrabajados - .Item("DVAC").Total
                    End If
                Else
                    .Item("DVIG").Total = mTRABAJADORLocal.DiasTrabajados - .Item("DVAC").Total
                End If

                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE between FechaCorteInicial and
    ''' FechaCorteFinal, stores the count in DAUS and subtracts it from DVIG, floored at 0. Running
    ''' it twice would subtract twice, and it must follow the step that sets DVIG.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                Dim Mes As Integer = CInt(.FechaCorteFinal.Month.ToString) - 1
                Dim Ano As Integer = CInt(.FechaCorteFinal.Year.ToString)
                ' January gives month 0, which rolls to December of the previous year.
                If Mes <= 0 Then
                    Mes = 12
                    Ano = Ano - 1
                End If
                Dim DiaIni As Date = CDate("23/" & Mes & "/" & Ano)
                Dim DiaFin As Date = CDate("22/" & .FechaCorteFinal.Month.ToString & "/" & .FechaCorteFinal.Year.ToString)

                Dim gdtAUSENTISMOS_LOCAL As DataTable
                Dim mEspEjercicio As String
                Dim iDiasAusentismos As Integer
                gdtAUSENTISMOS_LOCAL = mTRABAJADOR.GetAusentismos
                If gdtAUSENTISMOS_LOCAL IsNot Nothing Then
                    mEspEjercicio = "(fecha_ausentismo>=#" & Format(.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                    iDiasAusentismos = gdtAUSENTISMOS_LOCAL.Select(mEspEjercicio).Length
                End If
                mCONCEPTOS.Item("DAUS").Total = 0
                mCONCEPTOS.Item("DAUS").Total = iDiasAusentismos
                mCONCEPTOS.Item("DVIG").Total -= mCONCEPTOS.Item("DAUS").Total
                If mCONCEPTOS.Item("DVIG").Total < 0 Then mCONCEPTOS.Item("DVIG").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets TOTA to PERC minus DEDU rounded to whole units, and moves the difference into REDO and
    ''' onto DEDU, so PERC − DEDU then equals TOTA. Example: 800.40 gives a TOTA of 800 and a REDO
    ''' of 0.40; 800.60 gives 801 and a REDO of −0.40; 800.50 rounds half to even to 800.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                Dim TotaLocal1 As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim RedondeoLocal1 As Double = .Item("TOTA").Total - TotaLocal1
                RedondeoLocal1 = Math.Round(RedondeoLocal1, 2)

                .Item("REDO").Total = RedondeoLocal1
                .Item("TOTA").Total = TotaLocal1
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_ with the same three arguments.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs a full settlement for one worker in a fixed order over the shared collections. Steps
    ''' communicate only through the items they write, so moving a call changes what later calls
    ''' read. LiqPrestamos reaches only fnAplicaSaldoSyDeducciones, and mFINIQUITO reaches only the
    ''' steps that read settlement data.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, LiqPrestamos As Boolean)

        ' Every step but p_01_Sueldo catches its own errors, so a failing step does not stop the
        ' chain; later steps use whatever values it left. A failing salary stops the run.
        Try
            'Cálculos de Días 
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

            ' The seventh-day count runs only for SEMANAL periods whose TipoNomina is not 6.
            If mPERIODO.Categoria.Trim = "SEMANAL" And Not mPERIODO.TipoNomina.ToString.Trim = "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
            'Ordinarias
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
            ' p_20A runs before p_21 so that concept 21 can be seeded with the vacation days, and
            ' so that DVAC is set before p_45A reads it.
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
            ' Runs after 32, 32A and 33 have written their Totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS,
                                           mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS,
                                            mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_45 reads DVIG, DNOM, SEPD and DPEND, so it follows the day counts; d_53 below
            ' mirrors its result.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)




            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The summary steps run after every earning step, and c_PERC_PERCEPCIONES_ is called
            ' again near the end, after the deductions and provisions.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS,
                                       LiqPrestamos, "F")

            ' The tax step runs after the earning totals and before the other deductions.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Like deduction 66 below, this step runs only while DVIG is above 0; with no worked
            ' days it is skipped.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS.Item("DVIG").Total > 0 Then d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Provisions follow all deductions; PERC and DEDU are then called again ahead of
            ' c_CHEQ_NOMINA_ELECTRONICA_ and c_DOS_POR_CIENTO_SN_.
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' Shown and passed on to CLS_FINIQUITO, which then saves nothing of the run.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            ' A bare Throw passes the same exception on with its original stack trace.
            Throw
        End Try

    End Sub

End Class
