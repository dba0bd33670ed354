' Settlement pay rules on top of CLS_DRATEREL. Each p_ method works out an earning, each d_ method
' a deduction, and each c_ method a day count or total. They all read and write Total, Cap1..Cap3,
' Exento and Gravado on items of one shared concept collection, keyed by codes such as "10" or
' "EX10". ProcesarCalculoFiniquito calls them in a fixed sequence, and later steps read what
' earlier ones left: DVAC before DVIG, 42 before 44 and 44A, 45 before 53, and the PERC, EXEN and
' PGR1 totals before the tax step. Several earnings add their taxable part to PGR1's Total with
' +=, so that figure grows with every call. When an item is marked Capturado, its captured Cap
' values usually replace the computed rule.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

Partial Public Class CLS_DRATEREL_fin
    Inherits CLS_DRATEREL

    Dim OPERACION As String

    Public Sub New()
    End Sub

#Region "Horas Extras"

    ''' <summary>
    ''' Computes overtime items 10 and 11 and day-based items 17 and 18, then splits 10, 17 and 18
    ''' into exempt and taxable parts. Those three items share one exemption cap, uma5, used up in
    ''' that order. EX10 and EX17 carry how much of the cap is already taken, so item 17 must be
    ''' computed before 18. Taxable parts go onto PGR1. Item 11 is wholly taxable.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' These three are zeroed first, so an uncaptured item, or one where neither Cap1
                ' nor Cap2 applies, ends with a zero Total rather than a value left from an
                ' earlier run.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' The cap multiplier depends only on item 10's Cap1. Cap1 of 8 gives 1 and Cap1 of
                ' 9 gives 2. The same multiplier is reused for items 17 and 18.
                Dim CONSTANTE As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                Dim uma5 As Double
                If .Item("10").Capturado Then
                    ' Cap1 (hours) is used only when Cap2 is zero, and Cap2 (an amount) only when
                    ' Cap1 is zero. If both are set or both are zero, Total stays at the zero just
                    ' assigned.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        ' The hourly rate is the daily wage over 8 hours, paid double. With a wage
                        ' of 400 and Cap1 = 4 hours, 400 / 8 * 2 * 4 = 400.
                        .Item("10").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' The cap is five reference days (UMA or minimum wage, chosen by Exento_UMA)
                    ' times the multiplier. A reference of 100 with multiplier 1 gives 500.
                    uma5 = CDbl(IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * CONSTANTE
                    ' A worker earning the minimum wage or less gets the whole amount exempt, so
                    ' Gravado is zero and nothing is added to PGR1.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Half of the amount is exempt, up to the cap. With uma5 = 500, a Total of
                        ' 800 gives 400 exempt and 400 to PGR1. A Total of 1200 gives 500 exempt
                        ' and 700 to PGR1.
                        If .Item("10").Total / 2 <= uma5 Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = uma5
                            .Item("PGR1").Total += (.Item("10").Total - uma5)
                            .Item("10").Exento = uma5
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If
                If .Item("11").Capturado Then
                    ' Triple rate: wage / 8 * 3 per hour. With a wage of 400 and 2 hours this is
                    ' 300, all taxable and all added to PGR1.
                    .Item("11").Total = mTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If
                If .Item("17").Capturado Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' For item 17, Cap1 counts days, not hours, so each day pays two full
                        ' daily wages.
                        .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    ' The cap is rebuilt from item 17's own Exento_UMA, but the multiplier still
                    ' comes from item 10.
                    uma5 = CDbl(IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * CONSTANTE
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Only the cap left after item 10's exemption is available. With uma5 =
                        ' 500, EX10 = 400 and a 17 Total of 400: 200 + 400 > 500, so EX17 = 100
                        ' and 300 goes to PGR1.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= uma5 Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = uma5 - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = uma5 - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    ' Same cap rule as item 17, this time using item 18's Exento_UMA flag.
                    uma5 = CDbl(IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * CONSTANTE
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Item 18 may use only what remains after both EX10 and EX17 have been
                        ' taken from the cap.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= uma5 Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = uma5 - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = uma5 - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            ' The error is shown and the function returns. Items already updated before the
            ' failure keep their new values.
            MessageBox.Show("HORAS_EXTRAS_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sunday premium: days × daily wage × the PrimaDominical rate. Each Sunday exempts one
    ''' reference day, and any excess goes to PGR1. Cap2 takes priority over Cap1 and skips the
    ''' exclusion checks. The Cap1 path first drops workers whose type, department or position is
    ''' listed in the parameters, or whose rest day is Sunday.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The item is processed if it was captured or if either count is nonzero, so a
                    ' Cap value left from an earlier step is enough to trigger it.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        If .Item("19").Cap2 <> 0 Then
                            ' With Cap2 = 2 Sundays, a wage of 400 and a rate of 0.25, Total is
                            ' 200. With a reference of 100 the cap is 200, and 200 is not above
                            ' it, so everything is exempt.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim UMA As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > UMA * .Item("19").Cap2 Then
                                .Item("EX19").Total = UMA * .Item("19").Cap2
                                .Item("PGR1").Total += (.Item("19").Total - UMA * .Item("19").Cap2)
                                .Item("19").Exento = UMA * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                            ' Leaving here means the Cap1 branch never runs when Cap2 is set.
                            Exit Function
                        End If
                        If .Item("19").Cap1 <> 0 Then
                            ' InStr tests whether the trimmed value appears anywhere inside the
                            ' parameter string, so a short code also matches when it is part of a
                            ' longer listed code.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) <> 0 Then
                                ' Clearing Capturado marks the item as not captured for later
                                ' steps. Total is not reset on these exits.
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
                            ' The match is exact on the trimmed text "DOMINGO", so it is
                            ' case-sensitive.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim UMA As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > UMA * .Item("19").Cap1 Then
                                .Item("EX19").Total = UMA * .Item("19").Cap1
                                .Item("PGR1").Total += (.Item("19").Total - UMA * .Item("19").Cap1)
                                .Item("19").Exento = UMA * .Item("19").Cap1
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
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + ex.Message)
        End Try

        Exit Function
    End Function

#End Region

#Region "Vacaciones"

    ''' <summary>
    ''' Vacation pay for the leave. A captured item uses Cap1 days × wage, or the Cap2 amount.
    ''' Otherwise the days come from a proportion since the last anniversary, or, when the leave key
    ''' is "F09", from a factor table looked up by years of service. The resulting days end up in
    ''' DVAC and, when item 21 is empty, become item 21's Cap1. That is how item 21 reaches the
    ''' captured route in p_21_PRIMA_VACACIONAL_FIN_.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    If .Item("20A").Capturado Then
                        If .Item("20A").Cap1 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("20A").Total = .Item("20A").Cap2
                        End If
                        ' The captured amount is fully taxable and is added to PGR1.
                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    Else
                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                            ' Item 21 is cleared so the block after the branches can refill it
                            ' with the days computed here.
                            mCONCEPTOS("21").Cap1 = 0
                            mCONCEPTOS("21").Capturado = False
                            Dim Dias As Double = 0
                            ' The span starts at the most recent anniversary of the hire date. If
                            ' the leave date falls before that anniversary, the start is moved
                            ' back one year.
                            Dim dFechaInicio As Date = Me.fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                            If mFINIQUITO.FechaBaja < dFechaInicio Then
                                dFechaInicio = DateAdd(DateInterval.Year, -1, dFechaInicio)
                            End If
                            ' Adding 1 counts both the start day and the leave day.
                            Dim mDias As Integer = DateDiff(DateInterval.Day, dFechaInicio, mFINIQUITO.FechaBaja) + 1
                            Dim dFactor As Double = (mTRABAJADOR.PrestacionVacaciones / 365)
                            Dim dDIAS As Double = Dias
                            ' Days accrue at the yearly entitlement over 365 per day of the span.
                            ' With an entitlement of 12 and 100 days, 12 / 365 * 100 ≈ 3.29 days;
                            ' at a wage of 400 that is about 1315.07.
                            dDIAS += (dFactor * mDias)
                            Dim dImporte As Double = dDIAS * mTRABAJADOR.SueldoDiario
                            Dim dPrima As Double = .Item("20A").Total * (mTRABAJADOR.PrestacionPrimaVacacional / 100)
                            .Item("20A").Cap1 = dDIAS
                            .Item("20A").Total = dImporte
                            .Item("PGR1").Total += dImporte
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                        ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                            mCONCEPTOS("21").Cap1 = 0
                            mCONCEPTOS("21").Capturado = False
                            ' This counts days of service including both ends, then turns them
                            ' into whole years by integer division. A result of zero becomes
                            ' one, so the factor lookup always asks for year 1 or more.
                            Dim iAntiguedadAños As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                            iAntiguedadAños = iAntiguedadAños \ 365
                            iAntiguedadAños = Convert.ToInt32(Decimal.Truncate(iAntiguedadAños))
                            iAntiguedadAños = IIf(iAntiguedadAños <= 0, 1, iAntiguedadAños)
                            Dim dDiasVacaciones As Double = 0
                            ' The lookup uses the company key, the fixed codes "SAE" and "SA", and
                            ' whole years of service. The days come straight from the table and
                            ' are not prorated by the span.
                            Dim dt_DiferentesFactores As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", iAntiguedadAños)
                            If Not dt_DiferentesFactores Is Nothing AndAlso dt_DiferentesFactores.Rows.Count > 0 Then
                                ' Only the first row is read, and a DBNull factor or a table
                                ' with no rows counts as zero days.
                                Dim dr_DiferentesFactores As DataRow = dt_DiferentesFactores.Rows(0)
                                dDiasVacaciones = IIf(Not IsDBNull(dr_DiferentesFactores("VACACIONES_DIF")), dr_DiferentesFactores("VACACIONES_DIF"), 0)
                            End If
                            ' In this branch the amount is not added to PGR1, unlike the other two
                            ' paths above.
                            .Item("20A").Cap1 = dDiasVacaciones
                            .Item("20A").Total = dDiasVacaciones * mTRABAJADOR.SueldoDiario
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                        End If
                    End If
                    ' DVAC receives Cap1 on every path. On the captured path where only Cap2 was
                    ' given, that value is whatever Cap1 held.
                    mCONCEPTOS("DVAC").Total = .Item("20A").Cap1
                    ' Item 21 takes the vacation days and becomes captured only if it has no Cap3
                    ' or Cap1 and is not captured already. A nonzero Cap3 keeps whatever item 21
                    ' already holds.
                    If (mCONCEPTOS("21").Cap3 = 0 And Not mCONCEPTOS("21").Capturado) AndAlso (mCONCEPTOS("21").Cap1 = 0 And Not mCONCEPTOS("21").Capturado) Then
                        mCONCEPTOS("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS("21").Capturado = True
                    End If
                Catch ex As Exception
                    MessageBox.Show("p_20A_VacacionesProporcion : " + ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Pays the worker's stored vacation balance. A captured item uses Cap1 as the day count.
    ''' Otherwise, only when PagaVac is "SI", the balance, entitlement and duration are read from
    ''' the first matching row of gdtVACACIONESSALDOS. Total is days × wage, fully taxable, and is
    ''' not added to PGR1.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim dr() As DataRow
                Dim Dsld As Integer = 0
                Dim Dprest As Integer = 0
                Dim Ddur As Integer = 0
                If .Item("20B").Capturado Then
                    ' Dsld is an Integer, so a fractional captured Cap1 is rounded to a whole
                    ' number of days here.
                    Dsld = .Item("20B").Cap1
                Else
                    If mFINIQUITO.PagaVac = "SI" Then
                        ' Single quotes in the worker key are doubled so the key stays a valid
                        ' literal in the Select filter.
                        dr = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                        If dr.Length > 0 Then
                            Dsld = dr(0).Item("SALDO")
                            Dprest = dr(0).Item("PRESTACION")
                            Ddur = dr(0).Item("DURACION")
                            .Item("20B").Cap1 = Dsld
                            .Item("20B").Cap2 = Dprest
                            .Item("20B").Cap3 = Ddur
                        End If
                    End If
                End If
                ' Cap1..Cap3 are rewritten from the locals on every path. On the captured path,
                ' Cap2 and Cap3 therefore become zero.
                .Item("20B").Cap1 = Dsld
                .Item("20B").Cap2 = Dprest
                .Item("20B").Cap3 = Ddur
                .Item("20B").Total = Dsld * mTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " + ex.Message)
        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' Vacation premium dispatcher. An item marked captured, or carrying a nonzero Cap3, goes to
    ''' the captured routine; anything else goes to the proportional routine.
    ''' p_20A_VacacionesProporcion runs first and usually marks item 21 as captured with the
    ''' vacation days, which sends it down the captured route.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " + ex.Message)
        End Try
    End Function

#End Region

#Region "Aguinaldo"

    ''' <summary>
    ''' Year-end bonus for the leave. A captured item takes Cap1, then Cap2, as an amount. Otherwise
    ''' the bonus days are prorated over the days worked this year, or, when the leave key is "F09",
    ''' read from the factor table by years of service. The exemption is then 30 reference days
    ''' minus what EX30 already exempted this year. Nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        With mCONCEPTOS
            Try
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        Dim dAguinaldoDiasTasa As Double
                        Dim dAguinaldoDias As Integer
                        Dim dAguinaldoImporte As Double
                        ' The span starts on the first of January of the leave date's year,
                        ' or on the hire date if that is later.
                        Dim dFechaInicialCalculo As Date = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                        ' The span starts on the first of January of the leave year, unless the
                        ' hire date is later, in which case it starts on the hire date.
                        If mFINIQUITO.FechaIngreso >= dFechaInicialCalculo Then dFechaInicialCalculo = mFINIQUITO.FechaIngreso
                        Dim dt_Ausentismos As DataTable = mTRABAJADOR.GetAusentismos()
                        Dim sSQL As String
                        Dim dr_Ausentismos() As DataRow
                        Dim iTotalDiasAusentismo As Integer = 0
                        If Not dt_Ausentismos Is Nothing Then
                            ' Dates are written as MM/dd/yyyy between # marks, the form
                            ' DataTable.Select expects for date literals. Each matching row counts
                            ' as one day of absence.
                            sSQL = "(fecha_ausentismo>=#" & Format(dFechaInicialCalculo, "MM/dd/yyyy") & "#) " & _
                                "AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) " & _
                                "AND (tipo_ausentismo IN ('F','P','X','S'))"
                            dr_Ausentismos = dt_Ausentismos.Select(sSQL)
                            iTotalDiasAusentismo = dr_Ausentismos.Length
                        End If
                        ' With a span of 100 days and 4 absences, 96 days count. A bonus of 15
                        ' days gives 15 / 365 * 96 ≈ 3.945 days, and at a wage of 400 about
                        ' 1578.08.
                        Dim iDiasLaborados As Integer = DateDiff(DateInterval.Day, dFechaInicialCalculo, mFINIQUITO.FechaBaja) + 1 - iTotalDiasAusentismo
                        dAguinaldoDiasTasa = (mTRABAJADOR.PrestacionAguinaldo / 365)
                        dAguinaldoDias = iDiasLaborados
                        dAguinaldoImporte = dAguinaldoDiasTasa * dAguinaldoDias * mTRABAJADOR.SueldoDiario
                        .Item("30").Cap1 = dAguinaldoDiasTasa * dAguinaldoDias
                        .Item("30").Total = dAguinaldoImporte
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        ' Years of service are found as in p_20A_VacacionesProporcion: days
                        ' including both ends, integer-divided by 365, with a minimum of 1.
                        Dim iAntiguedadAños As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        iAntiguedadAños = iAntiguedadAños \ 365
                        iAntiguedadAños = Convert.ToInt32(Decimal.Truncate(iAntiguedadAños))
                        iAntiguedadAños = IIf(iAntiguedadAños <= 0, 1, iAntiguedadAños)
                        Dim iAguinaldoDias As Integer = 0
                        Dim dt_DiferentesFactores As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", iAntiguedadAños)
                        If Not dt_DiferentesFactores Is Nothing AndAlso dt_DiferentesFactores.Rows.Count > 0 Then
                            Dim dr_DiferentesFactores As DataRow = dt_DiferentesFactores.Rows(0)
                            ' iAguinaldoDias is an Integer, so a fractional table value is
                            ' rounded.
                            iAguinaldoDias = IIf(Not IsDBNull(dr_DiferentesFactores("AGUINALDO_DIF")), dr_DiferentesFactores("AGUINALDO_DIF"), 0)
                        End If
                        .Item("30").Cap1 = iAguinaldoDias
                        .Item("30").Total = iAguinaldoDias * mTRABAJADOR.SueldoDiario
                    End If
                End If
                ' The cap is 30 reference days. With a reference of 100 and 1000 already exempted
                ' in the year, the cap is 2000. A Total of 2500 then gives 2000 exempt and 500
                ' taxable.
                Dim UMA As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                UMA -= mANUALES("EX30").AcumuladoAnual
                UMA = IIf(UMA < 0, 0, UMA)
                If .Item("30").Total > UMA And UMA > 0 Then
                    .Item("EX30").Total = UMA
                    .Item("30").Exento = UMA
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    If .Item("30").Total <= UMA And UMA > 0 Then
                        .Item("EX30").Total = .Item("30").Total
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf UMA = 0 Then
                        .Item("EX30").Total = 0.01
                        .Item("30").Exento = 0.01
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("p_30_AguinaldoProporcion : " + ex.Message)
            End Try
        End With
        Exit Function
    End Function

#End Region

#Region "Indemnizaciones"

    ''' <summary>
    ''' Severance pay. A captured item, unless the leave key is "F05", uses Cap1 days × wage, then
    ''' Cap2, then Cap3. Otherwise the first nonzero leave field wins: a fixed amount, months × 30
    ''' days, days, or seniority days. For "F05", captured values are ignored and Cap3 serves as the
    ''' daily rate in place of the wage. If every field is zero, Total keeps its prior value.
    ''' </summary>
    Public Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("32")
            With mCONCEPTO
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
                Else
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' Cap1 is the amount turned back into days: 12000 / 400 = 30 days.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months count as 30 days each: 3 months give 90 days, and at a wage
                            ' of 400 that is 36000.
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
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' Cap3 must already hold the daily rate for "F05", because every
                            ' formula in this branch divides or multiplies by it.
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
            MessageBox.Show("p_32_Indemnizacion : " + ex.Message)
        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' Twenty-days-per-year severance. Years of service come from AntiguedadDias / 365, rounded up
    ''' to the next whole year when the fraction is 0.49 or more and otherwise kept fractional. The
    ''' amount is computed only for leave key "F03" or a worker seniority of 15 or more, and then it
    ''' replaces even captured values. The item is fully taxable and is not added to PGR1.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             mFINIQUITO As CLS_FINIQUITO)
        Try
            ' 20 DIAS POR AÑO INDEMNIZACION PROPORCIONAL
            Dim dfactor As Double
            Dim UMA As Double = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' A captured item supplies the years in Cap1 and the amount in Cap2. Those stand only
            ' if neither condition below applies.
            If mCONCEPTOS("32A").Capturado Then
                dfactor = mCONCEPTOS("32A").Cap1
                mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
            Else
                dfactor = mFINIQUITO.AntiguedadDias
                dfactor = dfactor / 365
                ' 2010 days give 5.507 years, whose fraction is 0.507, so the value becomes 6.
                ' 1990 days give 5.452, whose fraction is below 0.49, so it stays 5.452.
                If ((dfactor - Convert.ToDouble(Decimal.Truncate(dfactor))) >= 0.49) Then   'Si proviene de decimal
                    dfactor = Convert.ToDouble(Decimal.Truncate(dfactor) + 1)
                Else
                    dfactor = mFINIQUITO.AntiguedadDias / 365
                End If
            End If
            If dfactor > 0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS("32A").Cap1 = dfactor * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If
                ' Both checks run. For "F03" with seniority of 15 or more, the second simply
                ' recomputes the same values.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS("32A").Cap1 = dfactor * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If
            End If
            mCONCEPTOS("32A").Exento = 0
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " + ex.Message)
        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' Retirement bonus, taken only from a captured Cap1. When not captured, Total is left as it
    ''' was.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " + ex.Message)
        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' Seniority premium. The daily base is the wage, capped at twice the reference (UMA when
    ''' AplicaUma is "SI", else minimum wage). A captured item uses Cap1 days × base, or the Cap2
    ''' amount. Otherwise it is computed only for leave key "F03" or a worker seniority of 15 or
    ''' more: base × PrimaAntiguedad days per year × years. If neither applies, Total keeps its
    ''' prior value.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim UMA As Double = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS("33").Capturado Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    ' With a reference of 100, a wage of 500 is above 200, so 200 is used as the
                    ' daily base.
                    If mTRABAJADOR.SueldoDiario > UMA * 2 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (UMA * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    Dim Antiguedad As Double = mFINIQUITO.Antiguedad
                    ' Years are rounded with a 0.49 threshold: 7.49 becomes 8, and 7.48 becomes 7.
                    If ((Antiguedad - Convert.ToDouble(Decimal.Truncate(Antiguedad))) >= 0.49) Then   'Si proviene de decimal
                        Antiguedad = Convert.ToDouble(Decimal.Truncate(Antiguedad) + 1)
                    Else
                        Antiguedad = Convert.ToDouble(Decimal.Truncate(Antiguedad))
                    End If
                    If mTRABAJADOR.SueldoDiario > UMA * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Base 200, 12 days per year and 8 years give 200 * 12 * 8 = 19200. Cap1
                        ' records the days-per-year figure, not the total days.
                        mCONCEPTOS("33").Total = (UMA * 2) * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    End If
                End If
                ' The condition reads the worker's seniority, but the years used in the formula
                ' come from the leave record.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    Dim Antiguedad As Double = mFINIQUITO.Antiguedad
                    If ((Antiguedad - Convert.ToDouble(Decimal.Truncate(Antiguedad))) >= 0.49) Then   'Si proviene de decimal
                        Antiguedad = Convert.ToDouble(Decimal.Truncate(Antiguedad) + 1)
                    Else
                        Antiguedad = Convert.ToDouble(Decimal.Truncate(Antiguedad))
                    End If
                    If mTRABAJADOR.SueldoDiario > UMA * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (UMA * 2) * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " + ex.Message)
        End Try
        Exit Function
    End Function

#End Region

#Region "Premio Puntualidad"

    ''' <summary>
    ''' A captured Cap1 replaces Total. PGR1 then receives whatever Total holds at this point,
    ''' captured or not, and the item is fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, _
                                            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " + ex.Message)
        End Try
    End Function

#End Region

#Region "Premio Asistencia"

    ''' <summary>
    ''' Cap2 takes priority over Cap1. The amount is copied to 53E and added to PGR1 as fully
    ''' taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                                            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Cap1 is a number of days at the daily wage. Its result overwrites 40B's Total, but this runs
    ''' after p_40B_PREMIO_PUNTUALIDAD_A_FIN_ has already added 40B to PGR1.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                                            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41C").Capturado Then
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
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " + ex.Message)
        End Try
    End Function

#End Region

#Region "Fondo de Ahorro"

    ''' <summary>
    ''' Savings fund paid back to the worker, fully exempt. A captured item uses the first nonzero
    ''' Cap. Otherwise it pays balance 54 plus item 42 of this run. EX44 is assigned here and then
    ''' added to by p_44A_LiquidacionFondoAhorroEmpresa, so this method must run first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("44")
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
                    mCONCEPTOS("EX44").Total = .Exento
                Else
                    ' Without a 54 balance, Total and Exento keep their prior values, and item 42
                    ' is added on top of them.
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Company side of the savings fund. It mirrors p_44_LiquidacionFondoAhorroTrabajador with
    ''' balance 54A, but adds to EX44 instead of replacing it.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("44A")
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
                    mCONCEPTOS("EX44").Total += .Exento
                Else
                    If Not mSALDOS("54A") Is Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If
                    ' Item 42's Total is added to both 44 and 44A, which is why
                    ' d_54B_DevFondoAhorroTrabajador counts it twice.
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

#End Region

#Region "Vales de Despensa"

    ''' <summary>
    ''' Grocery vouchers. The days are DVIG or DNOM (DNOM when both are set), plus SEPD and DPEND.
    ''' The gross goes to 45 and the exempt split to 49 and EX49. A captured Cap1 amount is fully
    ''' exempt. A computed amount is exempt only up to one reference day per day worked.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                Dim iDiasLaborados As Integer
                With mCONCEPTOS
                    ' If both DVIG and DNOM are zero, no branch applies and the day count stays 0.
                    If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                        iDiasLaborados = .Item("DVIG").Total
                    ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                        iDiasLaborados = .Item("DNOM").Total
                    ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                        iDiasLaborados = .Item("DNOM").Total
                    End If
                    iDiasLaborados = iDiasLaborados + .Item("SEPD").Total + .Item("DPEND").Total
                    Dim dTopePago As Double = CDbl(IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                    ' Thirty reference days divided by 30 and multiplied by the days is one
                    ' reference day per day: a reference of 100 over 15 days gives 1500.
                    dTopePago = dTopePago / 30 * iDiasLaborados
                    Dim dPago As Double = 0
                    With mCONCEPTOS
                        .Item("45").Total = dPago
                        If .Item("45").Capturado Then
                            dPago = .Item("45").Cap1
                            .Item("45").Total = dPago
                            .Item("49").Total = .Item("45").Total
                            .Item("EX49").Total = dPago
                            .Item("49").Exento = dPago
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                        Else
                            Dim dImporteDiario As Double
                            ' The rate is chosen by the first character of the trimmed worker
                            ' type.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                dImporteDiario = gPARAMS02.ValesDespensaSp
                            Else
                                dImporteDiario = gPARAMS02.ValesDespensaCp
                            End If
                            ' Wage × days × a rate: with a wage of 400, 15 days and a rate of 0.1
                            ' the result is 600. That is under a cap of 1500, so all of it is
                            ' exempt.
                            dPago = mTRABAJADOR.SueldoDiario * iDiasLaborados * dImporteDiario
                            .Item("45").Total = dPago
                            Dim dPagoExento As Double = IIf(.Item("45").Total <= dTopePago, .Item("45").Total, dTopePago)
                            .Item("49").Total = .Item("45").Total
                            .Item("EX49").Total = dPagoExento
                            .Item("49").Exento = dPagoExento
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Voucher top-up. A captured item pays Cap2, or else Cap1 as a monthly amount prorated over
    ''' the period's days and capped at 30 reference days rounded to a whole number. When not
    ''' captured, Total stays at the zero set at the start. The result is fully taxable and added to
    ''' PGR1.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                                            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("45A").Total = 0
                mTRABAJADOR.LoadKardexBasico()
                Dim iDiasMesLaborado As Double = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Period days are DVIG + DVAC + SEPD + DPEND, minus absences (DAUS), plus DIASO.
                ' These items must already be filled by the day-count steps.
                Dim iDiasTrabajadosMes As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                iDiasTrabajadosMes -= .Item("DAUS").Total
                iDiasTrabajadosMes += .Item("DIASO").Total
                Dim iDiasTrabajadosMesAcum As Double = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + _
                                                        mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual
                iDiasTrabajadosMesAcum -= mANUALES("DAUS").AcumuladoMensual
                iDiasTrabajadosMesAcum += mANUALES("DIASO").AcumuladoMensual
                Dim UMA As Double = CDbl(IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                UMA = Math.Round(UMA, 0)
                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Cap1 of 3000 over 12 days gives 1200. With a reference of 100 the cap is
                        ' 3000, so the full 1200 stands.
                        .Item("45A").Total = (.Item("45A").Cap1 / 30) * iDiasTrabajadosMes
                        If .Item("45A").Total > UMA Then .Item("45A").Total = UMA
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

#End Region

#Region "Liquidación de Caja de Ahorro y CIA"

    ''' <summary>
    ''' Savings-box payout. A captured item uses the first nonzero Cap. Otherwise it uses balance
    ''' 64, and without that balance Total keeps its prior value. Exempt and taxable parts are not
    ''' set here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("49Y")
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
                    If Not mSALDOS("64") Is Nothing Then
                        .Total = mSALDOS("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings-box interest, taken only from captured Cap values. When not captured, Total keeps
    ''' its prior value.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("49Z")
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
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " + ex.Message)
        End Try
    End Function

#End Region

#Region "Subsidio y Pago al SAT"

    ''' <summary>
    ''' Income tax and subsidy for the leave, handed entirely to
    ''' MOD_FUNCIONES.CalculaISRFiniquitoIncisoC. The sequence calls it after the PERC, EXEN and
    ''' PGR1 totals have been built. It is Overridable, so a derived class can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal AplicaPagoSubs As Boolean)
        Try
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " + ex.Message)
        End Try
    End Function

#End Region

#Region "Vales de despensa"

    ''' <summary>
    ''' Voucher deduction. A captured Cap1 is used as given. Otherwise it equals the 45 earning,
    ''' with a negative value turned into zero, so p_45_ValesDespensa_FIN must run first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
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
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function

#End Region

#Region "Devolucion de Deducciones Fondo Ahorro"

    ''' <summary>
    ''' Savings-fund refund deduction: balance 54, plus 54A or 0, plus twice item 42, minus this
    ''' year's accumulated 54B. For example 5000 + 5000 + 2 * 300 - 1000 = 9600. A captured item
    ''' uses the first nonzero Cap. Without a 54 balance, Total keeps its prior value even when 54A
    ''' exists.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim dTemporal As Double
            dTemporal = mANUALES("54B").AcumuladoAnual
            With mCONCEPTOS("54B")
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
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo + If(mSALDOS("54A") Is Nothing, 0, mSALDOS("54A").Saldo) + (mCONCEPTOS("42").Total * 2) - dTemporal
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

#End Region

#Region "CROC"

    ''' <summary>
    ''' Union dues. Total starts at zero. A captured Cap1 is used as given. Otherwise dues are
    ''' computed only when DVIG is nonzero: a flat parameter amount for category "S" workers outside
    ''' the listed company keys, or for company "005" outside branch "005". Company "003" pays 3% of
    ''' the wage per DNOM day, and company "009" pays twice the flat amount minus this month's
    ''' accumulated 58A.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim UMA As Double = IIf(mCONCEPTOS("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS
                .Item("58").Total = 0
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                ElseIf .Item("DVIG").Total <> 0 Then
                    ' And binds tighter than Or, and the parentheses group the list, so the "005"
                    ' branch test stands on its own, without the category or amount checks.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And (gPARAMS02.CuotaSindicalMonto <> 0 _
                                                And (mTRABAJADOR.ClaveCompania.Trim <> "001" And _
                                                mTRABAJADOR.ClaveCompania.Trim <> "002" And _
                                                mTRABAJADOR.ClaveCompania.Trim <> "003" And _
                                                mTRABAJADOR.ClaveCompania.Trim <> "004" And _
                                                mTRABAJADOR.ClaveCompania.Trim <> "006" And _
                                                mTRABAJADOR.ClaveCompania.Trim <> "012" And _
                                                mTRABAJADOR.ClaveCompania.Trim <> "009")) Or _
                                                (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                            ' A wage of 400 and 7 DNOM days give 400 * 0.03 * 7 = 84.
                            .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total
                        End If
                        If mTRABAJADOR.ClaveCompania.Trim = "009" And .Item("DNOM").Total > 0 Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - mANUALES("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Life-insurance deduction for companies "009" and "012", category "S", with at least one DNOM
    ''' day. It tops this month's accumulation up to 69: with 40 already taken it charges 29. At 69
    ''' or more, Total keeps its prior value.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (mTRABAJADOR.ClaveCompania.Trim = "009" Or _
                    mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso (mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1) Then
                    If .Item("58A").Capturado Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        If mANUALES("58A").AcumuladoMensual < 69 Then
                            .Item("58A").Total = 69 - mANUALES("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as d_58A_SEGURO_VIDA_CROC_FIN_, with a monthly ceiling of 5. With 2 already taken
    ''' it charges 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (mTRABAJADOR.ClaveCompania.Trim = "009" Or _
                    mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso (mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1) Then
                    If .Item("58B").Capturado Then
                        .Item("58B").Total = .Item("58B").Cap1
                    Else
                        If mANUALES("58B").AcumuladoMensual < 5 Then
                            .Item("58B").Total = 5 - mANUALES("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function

#End Region

#Region "Seguro de Vivienda"

    ''' <summary>
    ''' Housing-insurance deduction, only when item 56 is nonzero; the sequence also requires DVIG
    ''' above zero. A captured item uses the first nonzero Cap, and otherwise Cap1, which is then
    ''' zero. Otherwise it charges the policy amount minus this bimester's accumulation, or zero
    ''' once that is reached.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       mANUALES As CLS_COLLECTION_CONCEPTOS)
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
                        If mANUALES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES("66").AcumuladoBimestral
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

#End Region

#Region "SobreGiro"

    ''' <summary>
    ''' Overdraft deduction, taken only from a captured Cap1. When not captured, Total keeps its
    ''' prior value.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " + ex.Message)
        End Try
        Exit Function
    End Function

#End Region

#Region "Incapacidades"

    ''' <summary>
    ''' Counts sick-leave days as absence rows of type "I" in a window. The window is the cut-off
    ''' dates when TipoCorteIncapacidades is "A", and the period dates otherwise. A captured Cap1
    ''' replaces the count and returns at once.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim FecIni As Date
                Dim FecFin As Date
                Dim dt_Ausentismos As DataTable
                Dim sSQL As String
                Dim dr_Ausentismos() As DataRow
                Dim iTotalDiasAusentismo As Integer = 0
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    Exit Function
                End If
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FecIni = mPERIODO.FechaCorteInicial
                    FecFin = mPERIODO.FechaCorteFinal
                Else
                    FecIni = mPERIODO.FechaInicial
                    FecFin = mPERIODO.FechaFinal
                End If
                ' If the worker's last movement falls inside the window, counting starts from that
                ' movement date.
                If mTRABAJADOR.FechaUltimoMov >= FecIni And mTRABAJADOR.FechaUltimoMov <= FecFin Then FecIni = mTRABAJADOR.FechaUltimoMov
                dt_Ausentismos = mTRABAJADOR.GetAusentismos()
                If Not dt_Ausentismos Is Nothing Then
                    sSQL = "(fecha_ausentismo>=#" & Format(FecIni, "MM/dd/yyyy") & "#) " & _
                        "AND (fecha_ausentismo<=#" & Format(FecFin, "MM/dd/yyyy") & "#) " & _
                        "AND (tipo_ausentismo IN ('I'))"
                    dr_Ausentismos = dt_Ausentismos.Select(sSQL)
                    iTotalDiasAusentismo = dr_Ausentismos.Length
                End If
                .Item("DINCAP").Total = iTotalDiasAusentismo
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " + ex.Message)
        End Try
    End Function

#End Region

#Region "Dias Faltas"

    ''' <summary>
    ''' Unjustified absence days, computed only when PagoVigencia is "NO". The count is every row in
    ''' gdtFALTAS whose cve146 equals the trimmed worker key. A captured Cap1 replaces it and
    ''' returns, and under any other PagoVigencia value DIASF is left as it was.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim FecIni As Date
                Dim FecFin As Date
                Dim dr_Ausentismos() As DataRow
                Dim iTotalDiasAusentismo As Integer = 0
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                    Exit Function
                End If
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FecIni = mPERIODO.FechaCorteInicial
                        FecFin = mPERIODO.FechaCorteFinal
                    Else
                        FecIni = mPERIODO.FechaInicial
                        FecFin = mPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= FecIni And mTRABAJADOR.FechaUltimoMov <= FecFin Then FecIni = mTRABAJADOR.FechaUltimoMov
                    Dim sSQL As String = "(cve146='" + mTRABAJADOR.Clave.Trim.Replace("'", "''") + "')"
                    dr_Ausentismos = MOD_TABLAS.gdtFALTAS.Select(sSQL)
                    iTotalDiasAusentismo = dr_Ausentismos.Length

                    ' For payroll type "1" the count stops at 6. The value is stored in both Cap1
                    ' and Total.
                    If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And iTotalDiasAusentismo > 6 Then iTotalDiasAusentismo = 6
                    mCONCEPTOS("DIASF").Cap1 = iTotalDiasAusentismo
                    mCONCEPTOS("DIASF").Total = iTotalDiasAusentismo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " + ex.Message)
        End Try
    End Function

#End Region

#Region "Dias Trabajados"

    ''' <summary>
    ''' Days worked for the leave: the worker's worked days minus DVAC, so DVAC must already be set.
    ''' A captured item, or a nonzero Cap1, replaces this. With PagoConfianza, a worker not of type
    ''' "SA" in a month-end period of 15 or more days who worked over 15 days is limited to 15 minus
    ''' DVAC. Negative results become 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    If gPARAMS02.PagoConfianza Then
                        ' VB applies = before Not, so this reads as "type is not SA" and "the
                        ' period ends the month".
                        If Not mTRABAJADOR.TipoTrabajador.Trim = "SA" And mPERIODO.IsMesFin() Then
                            If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                ' With 16 days worked and DVAC = 3 in a 16-day month-end period,
                                ' DVIG becomes 15 - 3 = 12 instead of 13.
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
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

#End Region

#Region "Ausentismos"

    ''' <summary>
    ''' Counts absence rows of the listed types within the cut-off dates, stores the count in DAUS
    ''' and subtracts it from DVIG, with a floor of 0. Because the subtraction is applied to DVIG
    ''' directly, each extra call lowers DVIG again.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim sSQL As String
            Dim FinMesAnterior As Date
            Dim FinMesActual As Date
            With mCONCEPTOS
                ' The previous month wraps around: a cut-off in month 1 gives month 12 of the year
                ' before.
                Dim mesA As Integer = CInt(mPERIODO.FechaCorteFinal.Month.ToString) - 1
                Dim aniosA As Integer = mPERIODO.FechaCorteFinal.Year.ToString
                If mesA <= 0 Then
                    mesA = 12
                    aniosA -= 1
                End If
                FinMesAnterior = CDate("23" + "/" + CStr(mesA) + "/" + CStr(aniosA))
                FinMesActual = CDate("22" + "/" + mPERIODO.FechaCorteFinal.Month.ToString + "/" + mPERIODO.FechaCorteFinal.Year.ToString)
                Dim dt_Ausentismos As DataTable
                dt_Ausentismos = mTRABAJADOR.GetAusentismos
                Dim iTotalDiasAusentismo As Integer
                If Not dt_Ausentismos Is Nothing Then
                    sSQL = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) " & _
                         "AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) " & _
                          "AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                    Dim dr() As DataRow
                    dr = dt_Ausentismos.Select(sSQL)
                    iTotalDiasAusentismo = dr.Length
                End If

                .Item("DAUS").Total = 0
                .Item("DAUS").Total = iTotalDiasAusentismo
                .Item("DVIG").Total -= .Item("DAUS").Total
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " + ex.Message)
        End Try
    End Function

#End Region

#Region "Calculos Fijos"
    ''' <summary>
    ''' Net pay: PERC minus DEDU, rounded to whole units. The cents removed go to REDO and are added
    ''' to DEDU, so PERC minus DEDU still equals TOTA. 800.40 gives TOTA 800, REDO 0.40 and DEDU
    ''' +0.40. 800.60 gives 801 and REDO -0.40. Math.Round rounds halves to even, so 800.50 gives
    ''' 800.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                Dim dEntero As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim dCentavos As Double = .Item("TOTA").Total - dEntero
                dCentavos = Math.Round(dCentavos, 2)
                .Item("REDO").Total = dCentavos
                .Item("TOTA").Total = dEntero
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Severance exemptions, handed to MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_. The sequence calls
    ''' it right after items 32, 32A, 32B and 33 are set.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + ex.Message)
        End Try
    End Function

#End Region


#Region "DEPURAR"

    ''' <summary>
    ''' Runs the whole settlement for one worker in dependency order: day counts first (absences,
    ''' vacation days, DVIG, DNOM), then earnings, then the PERC, EXEN and PGR1 totals, then
    ''' deductions including tax, then provisions, and last the final PERC and DEDU totals and
    ''' output steps. Moving a call can leave a later step reading a zero or an unfinished value.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mFINIQUITO As CLS_FINIQUITO, _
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
            ' The seventh-day count runs only for weekly periods whose payroll type is not "6".
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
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
            ' The overtime collection is passed in, but the overtime rules read only the concept
            ' items.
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
            ' This must run before the vacation premium, because it may hand its days to item 21
            ' and mark it captured.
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
            ' The four severance items must all be set before their exemptions are worked out on
            ' the next call.
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_41C_PREMIO_ASISTENCIA_CC_FIN_ later overwrites 40B's Total. The PGR1 addition for
            ' 40B happens here, before that overwrite.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Item 42 must exist before both savings-fund payouts, and 44 before 44A, because 44
            ' assigns EX44 and 44A adds to it.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC, EXEN and PGR1 are built here so the tax step below sees every earning. PERC is
            ' built again near the end, after the provisions.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The housing credit, and further down the housing insurance, run only when DVIG is
            ' positive.
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Final totals after every deduction and provision, ahead of the output and percentage
            ' steps.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " + ex.Message)
        End Try
    End Sub

#End Region

End Class
