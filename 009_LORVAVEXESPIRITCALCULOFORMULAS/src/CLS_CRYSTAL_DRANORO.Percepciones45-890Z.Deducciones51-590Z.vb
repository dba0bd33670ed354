' Computes one worker's payroll concepts for a period: food vouchers and their exempt part, a
' voucher complement, incapacity subsidy, captured adjustments, tax on profit-sharing amounts, and
' the income tax withholding with its credit. Each method reads and writes entries of the shared
' concept collection mCONCEPTOS, keyed by code strings, and takes month-to-date values from
' mANUALES and settings from gPARAMS02. p_45, p_50 and p_56B add to the taxable aggregates PSGR
' and PGR1, which d_51_ISPT_ reads to project taxable income, so they must run before it for their
' amounts to count. Errors are shown in a message box and swallowed, except in d_51_ISPT_, which
' rethrows.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_DRANORO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets the voucher amount (45) and its exempt part. The exempt part is mirrored into 49 and
    ''' EX49, and the taxable remainder is added to PSGR. The amount is either captured or computed
    ''' by company and category rules, then capped.
    ''' </summary>
    Public Function p_45_ValesDespensa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Trabajador As CLS_TRABAJADORc

            With mCONCEPTOS
                Trabajador = mTRABAJADOR

                ' Days worked in the period: valid, vacation, SEPD and pending days minus absences
                ' net of DIASO. For example, 15 + 0 + 0 + 0 − (2 − 1) = 14.
                Dim DiasTrab As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                DiasTrab = DiasTrab - (.Item("DAUS").Total - .Item("DIASO").Total)

                ' A worker hired inside the period instead gets calendar days from the hire date
                ' to the period end, inclusive, which discards the absence adjustment. For
                ' example, hired on the 10th with the period ending on the 15th gives DateDiff 5 +
                ' 1 = 6.
                If (Trabajador.FechaIngreso >= mPERIODO.FechaInicial) And (Trabajador.FechaIngreso <= mPERIODO.FechaFinal) Then
                    DiasTrab = DateDiff(DateInterval.Day, Trabajador.FechaIngreso, mPERIODO.FechaFinal) + 1
                End If

                Dim DiasTrabAcumulados As Double
                ' Month-to-date days from earlier periods use the same formula. Added to the
                ' current days, they give x_DiasTrabAcum, which only the month-end company rules
                ' use.
                With mANUALES
                    DiasTrabAcumulados = .Item("DVIG").AcumuladoMensual + .Item("DVAC").AcumuladoMensual + .Item("SEPD").AcumuladoMensual + .Item("DPEND").AcumuladoMensual
                    DiasTrabAcumulados = DiasTrabAcumulados - (.Item("DAUS").AcumuladoMensual - .Item("DIASO").AcumuladoMensual)
                End With
                Dim x_DiasTrabAcum As Double = DiasTrab + DiasTrabAcumulados

                Dim UMA As Double
                Dim Limite As Double
                Dim Factor As Double
                Dim LimMax As Double

                ' DiasRang is the number of calendar days in the month of the period start, from
                ' 28 to 31, and is used to prorate fixed monthly amounts.
                Dim DiasRang As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                UMA = IIf(.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Limite caps only computed amounts: the daily base times (15 + pending days). For
                ' example, a base of 100 with DPEND 0 gives 1500.
                Limite = UMA * (15 + .Item("DPEND").Total)
                ' LimMax is the exempt ceiling left this month: 30 daily bases minus exempt
                ' amounts already accumulated in EX49, floored at zero. For example, 100 × 30 =
                ' 3000, and with 1200 accumulated the ceiling is 1800. The base here is chosen by
                ' Exento_UMA, not by AplicaUma.
                LimMax = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                LimMax = LimMax - mANUALES.Item("EX49").AcumuladoMensual
                LimMax = IIf(LimMax <= 0, 0, LimMax)

                Dim VP As Double = 0
                Dim VE As Double

                ' A captured amount is taken as is and is not limited by Limite; only its exempt
                ' part is held to LimMax.
                If .Item("45").Capturado Then
                    If .Item("45").Cap1 <> 0 Then VP = .Item("45").Cap1 Else VP = 0
                    If VP > LimMax Then VE = LimMax Else VE = VP
                Else
                    ' For category S, companies outside the five listed codes use daily salary ×
                    ' days × factor. The later single-line Ifs overwrite VP, so when several
                    ' match, the last one wins. For 002, 003 and 006 outside month end, VP stays 0
                    ' and nothing is written.
                    If Trabajador.CategoriaFactor.Trim = "S" Then
                        If Trabajador.ClaveCompania.Trim <> "009" And
                           Trabajador.ClaveCompania.Trim <> "012" And
                           Trabajador.ClaveCompania.Trim <> "002" And
                           Trabajador.ClaveCompania.Trim <> "003" And
                           Trabajador.ClaveCompania.Trim <> "006" Then

                            Factor = gPARAMS02.ValesDespensaSp
                            VP = Trabajador.SueldoDiario * DiasTrab * Factor
                        End If

                        ' Company 009 prorates a fixed monthly amount by type. For example, SPB in
                        ' a 30-day month with 15 days worked gives 135 / 30 × 15 = 67.5.
                        If Trabajador.ClaveCompania.Trim = "009" And Trabajador.TipoFactor.Trim = "SPB" Then VP = 135 / DiasRang * DiasTrab
                        If Trabajador.ClaveCompania.Trim = "009" And Trabajador.TipoFactor.Trim = "SNB" Then VP = 350 / DiasRang * DiasTrab
                        ' Company 012 prorates the parameter by the period's days and counts DIASO
                        ' days as worked.
                        If Trabajador.ClaveCompania.Trim = "012" Then VP = gPARAMS02.ValesDespensaSc / mPERIODO.Dias * (DiasTrab + .Item("DIASO").Total)

                        ' At month end, company 006 pays the monthly 250 less what concept 45
                        ' already paid this month, prorated over the month's days worked including
                        ' DIASO. For example, (250 − 100) / 30 × 30 = 150.
                        If Trabajador.ClaveCompania.Trim = "006" And mPERIODO.IsMesFin Then VP = (250 - mANUALES.Item("45").AcumuladoMensual) / DiasRang * (x_DiasTrabAcum + .Item("DIASO").Total + mANUALES.Item("DIASO").AcumuladoMensual)
                        ' Company 002 pays a flat amount at month end: SPA needs at least 21
                        ' month-to-date days, while SNA needs more than 21.
                        If Trabajador.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And Trabajador.TipoFactor.Trim = "SPA" And x_DiasTrabAcum >= 21 Then VP = 440
                        If Trabajador.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And Trabajador.TipoFactor.Trim = "SNA" And x_DiasTrabAcum > 21 Then VP = 470

                        If Trabajador.ClaveCompania.Trim = "003" And mPERIODO.IsMesFin Then
                            VP = 530 / DiasRang * x_DiasTrabAcum
                        End If
                    Else
                        ' For categories other than S, most companies pay daily salary × factor
                        ' over days plus DIASO. Company 009 instead uses 8% of daily salary over
                        ' days without DIASO; for example, 500 × 0.08 × 15 = 600.
                        If Trabajador.ClaveCompania.Trim <> "009" Then
                            Factor = gPARAMS02.ValesDespensaCp
                            VP = Trabajador.SueldoDiario * (DiasTrab + .Item("DIASO").Total) * Factor
                        Else
                            If Trabajador.ClaveCompania.Trim = "009" Then
                                VP = Trabajador.SueldoDiario * 0.08 * DiasTrab
                            End If
                        End If
                    End If

                    ' Only computed amounts are held to Limite, and the ceiling is applied before
                    ' the exempt split.
                    If VP > Limite Then
                        VP = Limite
                    End If

                    ' The exempt part is the amount up to the remaining monthly ceiling. For
                    ' example, VP 2000 with LimMax 1800 gives VE 1800.
                    If VP > LimMax Then VE = LimMax Else VE = VP
                End If

                ' Entries are written only for a positive amount, so at zero they keep their prior
                ' values. Continuing the example, PSGR grows by 2000 − 1800 = 200.
                If VP > 0 Then
                    .Item("45").Total = VP
                    .Item("45").Exento = VE
                    .Item("49").Total = VE
                    .Item("EX49").Total = VE
                    .Item("PSGR").Total += (.Item("45").Total - .Item("45").Exento)
                End If
            End With

        Catch ex As Exception
            ' The message includes the worker's key. No value is returned, and any entries already
            ' written stay as they are.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the voucher complement 45A, fully taxable. It is reset to 0 first, so any company,
    ''' branch or category not matched below leaves it at zero.
    ''' </summary>
    Public Function p_45A_ComplementoVales(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("45A").Total = 0
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Call TRABAJADOR.LoadKardexBasico()

                Dim DiasRang As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Days worked here add DIASO and subtract DAUS, which is the same net as in p_45
                ' but does not include the hire-date override.
                Dim DiasTrab As Double = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total) - .Item("DAUS").Total + .Item("DIASO").Total
                Dim SumaDiasTrab As Double
                With mANUALES
                    SumaDiasTrab = .Item("DVIG").AcumuladoMensual + .Item("DVAC").AcumuladoMensual + .Item("SEPD").AcumuladoMensual + .Item("DPEND").AcumuladoMensual
                    SumaDiasTrab = SumaDiasTrab - .Item("DAUS").AcumuladoMensual + .Item("DIASO").AcumuladoMensual
                End With
                ' Uma is the cap for the computed case: the daily base times days worked, for
                ' example 100 × 15 = 1500.
                Dim Uma As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * DiasTrab
                ' A captured Cap1 is treated as a monthly amount and prorated. Category C divides
                ' by 30 and others by the calendar month. For example, Cap1 600 with 15 days gives
                ' 300 for C, and about 290.32 in a 31-day month otherwise.
                If .Item("45A").Capturado Then
                    If TRABAJADOR.ClaveCompania.Trim = "001" Or TRABAJADOR.ClaveCompania.Trim = "004" Then
                        If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = .Item("45A").Cap1 / 30 * DiasTrab
                        Else
                            .Item("45A").Total = .Item("45A").Cap1 / DiasRang * DiasTrab
                        End If
                    End If

                    ' Company 005 is prorated only for branches 005 and 012.
                    If TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim = "005" Then
                        If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = .Item("45A").Cap1 / 30 * DiasTrab
                        Else
                            .Item("45A").Total = .Item("45A").Cap1 / DiasRang * DiasTrab
                        End If
                    End If

                    If TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim = "012" Then
                        If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = .Item("45A").Cap1 / 30 * DiasTrab
                        Else
                            .Item("45A").Total = .Item("45A").Cap1 / DiasRang * DiasTrab
                        End If
                    End If

                    If TRABAJADOR.ClaveCompania.Trim = "002" Or TRABAJADOR.ClaveCompania.Trim = "003" Then
                        If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = .Item("45A").Cap1 / 30 * DiasTrab
                        Else
                            .Item("45A").Total = .Item("45A").Cap1 / DiasRang * DiasTrab
                        End If
                    End If

                    ' For company 006, only category S gets a prorated captured amount; category C
                    ' stays at 0 when captured.
                    If TRABAJADOR.ClaveCompania.Trim = "006" Then
                        If TRABAJADOR.CategoriaFactor.Trim = "S" Then
                            .Item("45A").Total = .Item("45A").Cap1 / DiasRang * DiasTrab
                        End If
                    End If

                Else
                    ' Without a capture, only company 006 category C gets a computed amount: 10%
                    ' of daily salary per day worked, capped at the rounded base times days. For
                    ' example, 500 × 0.1 × 15 = 750, below a cap of 1500.
                    If TRABAJADOR.ClaveCompania.Trim = "006" Then
                        If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                            Uma = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * DiasTrab
                            Uma = Math.Round(Uma, 0)
                            .Item("45A").Total = TRABAJADOR.SueldoDiario * 0.1 * DiasTrab
                            If .Item("45A").Total > Uma Then
                                .Item("45A").Total = Uma
                            End If
                        End If
                    End If
                End If

                ' The complement has no exempt part, so the taxable amount equals the total.
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Incapacity subsidy 46 applies only when the Subsidio_Incap setting is nonzero. The first
    ''' nonzero capture wins: Cap1 days at 40% of daily salary, Cap2 days at full salary, or Cap3 as
    ''' a fixed amount. For example, 300 × 0.4 × 3 = 360.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
                If gPARAMS02.Subsidio_Incap <> 0 Then
                    If .Item("46").Cap1 <> 0 Then
                        .Item("46").Total = Trabajador.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = Trabajador.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If
                    ' Setting 1 makes the subsidy fully taxable and setting 2 fully exempt. Any
                    ' other nonzero setting leaves Exento and Gravado untouched.
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        .Item("46").Exento = 0
                        .Item("46").Gravado = .Item("46").Total
                    End If

                    If gPARAMS02.Subsidio_Incap = 2 Then
                        .Item("46").Exento = .Item("46").Total
                        .Item("46").Gravado = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net salary adjustment 50 takes the first nonzero of Cap1, Cap2 and Cap3, keeping its prior
    ''' total if all are zero. It is added in full to the taxable aggregate PGR1 that d_51_ISPT_
    ''' projects.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 56B follows the same first-nonzero capture rule as concept 50, is fully taxable, and
    ''' adds to PGR1.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If
                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The income adjustment 890Z copies Cap1 only when captured; otherwise its total is left
    ''' unchanged.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado = True Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The deduction adjustment 590Z copies Cap1 only when captured; otherwise its total is left
    ''' unchanged.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes tax 51B on concepts 08A, 31 and 31A when their Reglamento is 86. Each amount is
    ''' turned into a monthly equivalent, amount / 365 × 30.4. The extra tax that equivalent adds
    ''' over the monthly salary gives a rate, and that rate is applied to the whole amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' IsptSinPTU holds the tax on salary alone. IsptProporcionalPTU is reused for each
        ' concept, so its ISPT is read right after each calculation.
        Dim IsptSinPTU As New CLS_IMPUESTOS
        Dim IsptProporcionalPTU As New CLS_IMPUESTOS
        Dim IsptConPTU As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' The monthly salary is daily salary × 30, regardless of the actual month length.
                Dim Mes As Double = mTRABAJADOR.SueldoDiario * 30

                Dim MontoPtu As Double
                Dim DiasPtu As Double
                Dim SDTrab As Double
                Dim IsrPtu30 As Double
                Dim TasaPtu As Double
                Dim ImpPtu As Double = 0
                Dim ImpPtuA As Double = 0

                IsptSinPTU.CalculoReglamento113SinSubsEmp_(Mes)

                ' A captured 51B replaces the whole calculation.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    If .Item("08A").Reglamento = 86 Then
                        MontoPtu = .Item("08A").Total
                        ' Worked example: an amount of 3650 gives 3650 / 365 × 30.4 = 304. If the
                        ' tax on salary + 304 exceeds the salary-only tax by 30.4, the rate is 0.1
                        ' and the tax is 3650 × 0.1 = 365.
                        DiasPtu = MontoPtu / 365 * 30.4
                        SDTrab = Mes + DiasPtu
                        IsptProporcionalPTU.CalculoReglamento113SinSubsEmp_(SDTrab)
                        IsrPtu30 = IsptProporcionalPTU.ISPT - IsptSinPTU.ISPT
                        ' The rate is skipped for a zero amount to avoid dividing by zero.
                        If DiasPtu <> 0 Then
                            TasaPtu = IsrPtu30 / DiasPtu
                            ImpPtuA = MontoPtu * TasaPtu
                        Else
                            ImpPtuA = 0
                        End If
                    Else
                        ImpPtuA = 0
                    End If

                    If .Item("31").Reglamento = 86 Then
                        ' For concept 31, only the taxable part counts: the total minus its exempt
                        ' part EX31.
                        MontoPtu = .Item("31").Total - .Item("EX31").Total
                        DiasPtu = MontoPtu / 365 * 30.4
                        SDTrab = Mes + DiasPtu
                        IsptProporcionalPTU.CalculoReglamento113SinSubsEmp_(SDTrab)
                        IsrPtu30 = IsptProporcionalPTU.ISPT - IsptSinPTU.ISPT
                        If DiasPtu <> 0 Then
                            TasaPtu = IsrPtu30 / DiasPtu
                            ImpPtu += MontoPtu * TasaPtu
                        Else
                            ImpPtu += 0
                        End If
                    Else
                        ImpPtu += 0
                    End If

                    If .Item("31A").Reglamento = 86 Then
                        MontoPtu = .Item("31A").Total
                        DiasPtu = MontoPtu / 365 * 30.4
                        SDTrab = Mes + DiasPtu
                        IsptProporcionalPTU.CalculoReglamento113SinSubsEmp_(SDTrab)
                        IsrPtu30 = IsptProporcionalPTU.ISPT - IsptSinPTU.ISPT
                        If DiasPtu <> 0 Then
                            TasaPtu = IsrPtu30 / DiasPtu
                            ImpPtu += MontoPtu * TasaPtu
                        Else
                            ImpPtu += 0
                        End If
                    Else
                        ImpPtu += 0
                    End If

                    ' Concept 08A's tax (assigned) and the taxes of 31 and 31A (accumulated) are
                    ' summed, and a negative result is clamped to zero.
                    .Item("51B").Total = ImpPtu + ImpPtuA
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                        Exit Function
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    Public Overridable Function d_51_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Errors are shown and swallowed here, unlike in d_51_ISPT_, which rethrows.
            Call CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function


#Region "alta"

    ''' <summary>
    ''' Computes income tax IMP1 and credit CRED from projected taxable income, then stores their
    ''' difference as tax withheld 51 or a negative balance 51A. Month end uses real month-to-date
    ''' totals; other periods project a daily average over DiasProyecta days. Captures override the
    ''' computed values at each stage.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS

                Dim dias As Double = gPARAMS02.DiasProyecta

                ' Unlike the voucher methods, this day count includes DIASC and does not add
                ' DIASO.
                Dim DiasTrab_Numero As Double = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                DiasTrab_Numero = DiasTrab_Numero - .Item("DAUS").Total

                Dim DiasTrabAcumulados As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual
                DiasTrabAcumulados = DiasTrabAcumulados - mANUALES.Item("DAUS").AcumuladoMensual

                Dim SD_Gravado_Numero_Proyectado As Double
                ' Tax is computed only when the current period has taxable income in PGR1 or PSGR;
                ' otherwise IMP1, SUBS and CRED are zeroed.
                If .Item("PGR1").Total + .Item("PSGR").Total > 0 Then
                    If mPERIODO.IsMesFin Then
                        ' At month end the base is the month's actual taxable total: accumulated
                        ' plus current PGR1 and PSGR.
                        SD_Gravado_Numero_Proyectado = IIf(DiasTrab_Numero > 0, (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total), 0)
                    Else
                        ' In other periods the month-to-date taxable income is averaged per day
                        ' and projected over dias. For example, 5000 over 15 days with dias = 30
                        ' gives 10000.
                        SD_Gravado_Numero_Proyectado = IIf(DiasTrab_Numero > 0, (((mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / (DiasTrab_Numero + DiasTrabAcumulados)) * dias), 0)
                    End If

                    ' A captured PGR1 replaces both the aggregate and the projected base.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        SD_Gravado_Numero_Proyectado = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        SD_Gravado_Numero_Proyectado = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        SD_Gravado_Numero_Proyectado = .Item("PGR1").Total
                    End If

                    Dim objTablaISR_113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(SD_Gravado_Numero_Proyectado)
                    Dim objTablaISR_114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(SD_Gravado_Numero_Proyectado)
                    Dim objTablaISR_115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(SD_Gravado_Numero_Proyectado)

                    Dim Lim_Inferior As Double
                    Dim Cuota_Fija As Double
                    Dim Porc_Excedente As Double
                    Dim ISR_Numero_Proyectado As Double

                    Lim_Inferior = objTablaISR_113.LimiteInferior
                    Cuota_Fija = objTablaISR_113.CuotaFija
                    Porc_Excedente = objTablaISR_113.Excedente / 100
                    ' Tax is (base − lower limit) × rate + fixed fee from the 113 table row. For
                    ' example, (10000 − 8000) × 0.20 + 700 = 1100.
                    ISR_Numero_Proyectado = ((SD_Gravado_Numero_Proyectado - Lim_Inferior) * (Porc_Excedente)) + Cuota_Fija
                    ' At month end, tax already withheld this month is subtracted; otherwise the
                    ' projected tax is scaled back to this period's days, for example 1100 / 30 ×
                    ' 15 = 550.
                    If mPERIODO.IsMesFin Then
                        ISR_Numero_Proyectado = ISR_Numero_Proyectado - mANUALES.Item("IMP1").AcumuladoMensual
                    Else
                        ISR_Numero_Proyectado = ISR_Numero_Proyectado / dias * DiasTrab_Numero
                    End If
                    .Item("IMP1").Total = ISR_Numero_Proyectado
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    End If

                    .Item("SUBS").Total = 0

                    Dim Credito_Numero_Proyectado As Double
                    ' The credit is the fixed amount from the 115 table row. At month end the
                    ' credit already applied is subtracted and the rest is prorated by period
                    ' days; otherwise it is prorated from dias. For example, 400 / 30 × 15 = 200.
                    Credito_Numero_Proyectado = objTablaISR_115.CuotaFija
                    If mPERIODO.IsMesFin Then
                        Credito_Numero_Proyectado = Credito_Numero_Proyectado - mANUALES.Item("CRED").AcumuladoMensual
                        Credito_Numero_Proyectado = Credito_Numero_Proyectado / mPERIODO.Dias * DiasTrab_Numero
                    Else
                        Credito_Numero_Proyectado = Credito_Numero_Proyectado / dias * DiasTrab_Numero
                    End If
                    .Item("CRED").Total = Credito_Numero_Proyectado
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    End If
                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If

                ' A positive net goes to 51 and a negative net to 51A as a negative value. A net
                ' of exactly zero leaves both as they were.
                Dim Resta As Double = .Item("IMP1").Total - .Item("CRED").Total

                If Resta > 0 Then
                    .Item("51").Total = Resta
                    .Item("51A").Total = 0
                ElseIf Resta < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = Resta
                End If

                'Si el trabajador recibe percepciones o ingresos en el mes y solo ingresos por incapacidades, recalcula el Impuesto, data:26Ago2010

                If mPERIODO.IsMesFin And .Item("PERC").Total > 0 Then
                    ' Days worked month-to-date exclude absences and incapacity days; the credit
                    ' refund below is prorated by them.
                    Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim DiasTrabajados As Double = 0
                    DiasTrabajados = DiasTrabajados + .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                    ' Incapacity days are subtracted by absolute value, so −3 and 3 both remove 3
                    ' days.
                    DiasTrabajados = DiasTrabajados - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))
                    DiasTrabajados = DiasTrabajados + mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                    DiasTrabajados = DiasTrabajados - (mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual))

                    ' When refunds apply and the tax is negative, the refund goes to 800 as a
                    ' positive amount. 51A becomes the credit prorated over the month's days
                    ' worked, as a negative value.
                    If Trabajador.Aplica_Dev_ISR = True Then
                        If .Item("IMP1").Total < 0 Then
                            .Item("800").Total = (.Item("IMP1").Total * -1) 'ISPT Devuelto
                            .Item("51").Total = 0
                            .Item("51A").Total = (.Item("CRED").Total / DiasMes * DiasTrabajados) * -1 'Impuesto al Favor
                            If .Item("PERC").Total <= 0 Then
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("800").Total = 0
                            End If

                        End If
                    Else
                        ' Without refunds, a negative month-end tax clears the tax, the credit and
                        ' both result concepts.
                        If .Item("IMP1").Total < 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("51").Total = 0
                            .Item("51A").Total = 0
                        End If
                    End If
                End If

                ' Captured results are applied last. If both 51 and 51A are captured, 51A wins,
                ' because it runs second and zeroes 51.
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If
                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    .Item("51A").Total = .Item("51A").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
            ' The error is rethrown after the message, so the caller sees the failure.
            Throw
        End Try
    End Function

#End Region

End Class
