' Computes one worker's severance settlement: worked and absent days, earnings with their exempt
' and taxable split, deductions, provisions and the rounded net pay. The methods share one concept
' collection keyed by code. Each concept's Capturado flag and Cap1 to Cap3 fields hold captured
' input, which usually replaces the computed value. Running totals such as PGR1, PGR3, EXEN and
' the EX-prefixed exemption concepts are added to by several methods, so ProcesarCalculoFiniquito
' fixes the order in which they run. Wage ceilings come from gPARAMS02, and each concept chooses
' between UMA_Diario and SalarioMinimoDf as its base. Each step catches its own errors and shows
' them in a message box.
Imports System.Windows.Forms

Partial Class CLS_CBMAESTROS_fin
    Inherits CLS_CBMAESTROS

    Dim OPERACION As String
    ''' <summary>
    ''' Overtime for concepts 10, 11, 17 and 18. Concepts 10, 17 and 18 split their amount into an
    ''' exempt part and a taxable part under one shared cap, in that order. Concept 11 is fully
    ''' taxable. Each exempt amount is written both to the concept's Exento and to its EX concept,
    ''' and every taxable remainder is added to PGR1.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADOR = mTRABAJADOR
            ' Zeroing these first means an uncaptured 10 or 11 contributes nothing. It also means
            ' EX10 is zero when the tests for 17 and 18 add it into the shared cap.
            Conceptos.Item("10").Total = 0
            Conceptos.Item("11").Total = 0
            Conceptos.Item("EX10").Total = 0
            ' Dato0 doubles the cap when concept 10's Cap1 is 9 or more. The cap is the chosen
            ' daily base times 5 times Dato0, so a base of 100 gives 500 for fewer than 9 hours
            ' and 1000 otherwise. Concepts 17 and 18 reuse this multiplier from concept 10's
            ' hours.
            Dim Dato0 As Integer = IIf(Conceptos.Item("10").Cap1 < 9, 1, 2)
            Dim UMAS As Double

            If Conceptos.Item("10").Capturado Then
                ' Cap1 is a count of hours paid at double the hourly rate. Cap2 is a fixed amount.
                ' When both or neither are set, Total stays at the zero set above. Example:
                ' SueldoDiario 400 and Cap1 4 give 400 / 8 * 2 * 4 = 400.
                If Conceptos.Item("10").Cap1 <> 0 And Conceptos.Item("10").Cap2 = 0 Then
                    Conceptos.Item("10").Total = (Trabajador.SueldoDiario / 8 * 2) * Conceptos.Item("10").Cap1
                End If
                If Conceptos.Item("10").Cap1 = 0 And Conceptos.Item("10").Cap2 <> 0 Then
                    Conceptos.Item("10").Total = Conceptos.Item("10").Cap2
                End If
                '-------------------------------
                UMAS = IIf(Conceptos.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * Dato0
                '-------------------------------

                If Trabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    ' A worker whose daily wage is at most SalarioMinimoDf has the whole amount
                    ' exempt, and nothing is added to PGR1.
                    Conceptos.Item("EX10").Total = Conceptos.Item("10").Total
                    Conceptos.Item("10").Exento = Conceptos.Item("10").Total
                    Conceptos.Item("10").Gravado = Conceptos.Item("10").Total - Conceptos.Item("10").Exento
                Else
                    ' Half the amount is exempt while that half fits the cap. Example: Total 400
                    ' gives a half of 200, which is within a cap of 500, so 200 is exempt and 200
                    ' goes to PGR1 and Gravado.
                    If (Conceptos.Item("10").Total / 2) <= UMAS Then
                        Conceptos.Item("EX10").Total = Conceptos.Item("10").Total / 2
                        Conceptos.Item("PGR1").Total = Conceptos.Item("PGR1").Total + (Conceptos.Item("10").Total / 2)
                        Conceptos.Item("10").Exento = Conceptos.Item("10").Total / 2
                        Conceptos.Item("10").Gravado = Conceptos.Item("10").Total - Conceptos.Item("10").Exento
                    Else
                        ' When half the amount exceeds the cap, exactly the cap is exempt and the
                        ' rest is taxable. Example: Total 1400 with cap 500 gives 500 exempt and
                        ' 900 taxable.
                        Conceptos.Item("EX10").Total = UMAS
                        Conceptos.Item("PGR1").Total = Conceptos.Item("PGR1").Total + (Conceptos.Item("10").Total - UMAS)
                        Conceptos.Item("10").Exento = UMAS
                        Conceptos.Item("10").Gravado = Conceptos.Item("10").Total - Conceptos.Item("10").Exento
                    End If
                End If
            End If
            If Conceptos.Item("11").Capturado Then
                ' Concept 11 pays triple the hourly rate per hour in Cap1. It has no exempt part,
                ' so its whole total goes to PGR1. Example: SueldoDiario 400 and 2 hours give 400
                ' / 8 * 3 * 2 = 300.
                Conceptos.Item("11").Total = (Trabajador.SueldoDiario / 8 * 3) * Conceptos.Item("11").Cap1
                Conceptos.Item("PGR1").Total = Conceptos.Item("PGR1").Total + Conceptos.Item("11").Total
                Conceptos.Item("11").Exento = 0
                Conceptos.Item("11").Gravado = Conceptos.Item("11").Total - Conceptos.Item("11").Exento
            End If
            '------------------ hrs extras 3x
            If Conceptos.Item("17").Capturado Then
                ' Concept 17 multiplies Cap1 by twice the daily wage, not the hourly rate. Cap2 is
                ' a fixed amount, with the same both-or-neither rule as concept 10.
                If Conceptos.Item("17").Cap1 <> 0 And Conceptos.Item("17").Cap2 = 0 Then
                    Conceptos.Item("17").Total = (Trabajador.SueldoDiario * 2) * Conceptos.Item("17").Cap1
                End If
                If Conceptos.Item("17").Cap1 = 0 And Conceptos.Item("17").Cap2 <> 0 Then
                    Conceptos.Item("17").Total = Conceptos.Item("17").Cap2
                End If
                '-------------------------------
                UMAS = IIf(Conceptos.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * Dato0
                '-------------------------------
                If Trabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    ' Concept 17 uses the same full exemption for workers at or below
                    ' SalarioMinimoDf.
                    Conceptos.Item("EX17").Total = Conceptos.Item("17").Total
                    Conceptos.Item("17").Exento = Conceptos.Item("17").Total
                    Conceptos.Item("17").Gravado = Conceptos.Item("17").Total - Conceptos.Item("17").Exento
                Else
                    ' The cap is shared, so the exemption already given to concept 10 counts
                    ' against it. Example: cap 500, EX10 200 and a 17 total of 800 give 400 + 200
                    ' = 600, which is over 500, so the else branch applies.
                    If ((Conceptos.Item("17").Total / 2) + Conceptos.Item("EX10").Total) <= UMAS Then
                        Conceptos.Item("EX17").Total = Conceptos.Item("17").Total / 2
                        Conceptos.Item("PGR1").Total = Conceptos.Item("PGR1").Total + (Conceptos.Item("17").Total / 2)
                        Conceptos.Item("17").Exento = Conceptos.Item("17").Total / 2
                        Conceptos.Item("17").Gravado = Conceptos.Item("17").Total - Conceptos.Item("17").Exento
                    Else
                        ' Only what remains of the cap after EX10 is exempt. In the example above,
                        ' 500 - 200 = 300 is exempt and 500 goes to PGR1.
                        Conceptos.Item("EX17").Total = UMAS - Conceptos.Item("EX10").Total
                        Conceptos.Item("PGR1").Total = Conceptos.Item("PGR1").Total + (Conceptos.Item("17").Total - Conceptos.Item("EX17").Total)
                        Conceptos.Item("17").Exento = UMAS - Conceptos.Item("EX10").Total
                        Conceptos.Item("17").Gravado = Conceptos.Item("17").Total - Conceptos.Item("17").Exento
                    End If
                End If
            End If

            If Conceptos.Item("18").Capturado Then
                ' Concept 18 mirrors concept 17: Cap1 times twice the daily wage, or a fixed
                ' amount from Cap2.
                If Conceptos.Item("18").Cap1 <> 0 And Conceptos.Item("18").Cap2 = 0 Then
                    Conceptos.Item("18").Total = (Trabajador.SueldoDiario * 2) * Conceptos.Item("18").Cap1
                End If
                If Conceptos.Item("18").Cap1 = 0 And Conceptos.Item("18").Cap2 <> 0 Then
                    Conceptos.Item("18").Total = Conceptos.Item("18").Cap2
                End If
                '-------------------------------
                UMAS = IIf(Conceptos.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * Dato0
                '-------------------------------
                If Trabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    ' Concept 18 uses the same full exemption for workers at or below
                    ' SalarioMinimoDf.
                    Conceptos.Item("EX18").Total = Conceptos.Item("18").Total
                    Conceptos.Item("18").Exento = Conceptos.Item("18").Total
                    Conceptos.Item("18").Gravado = Conceptos.Item("18").Total - Conceptos.Item("18").Exento
                Else
                    ' Both earlier exemptions, EX10 and EX17, are charged against the same cap
                    ' before half of concept 18 is tested.
                    If ((Conceptos.Item("18").Total / 2) + Conceptos.Item("EX10").Total + Conceptos.Item("EX17").Total) <= UMAS Then
                        Conceptos.Item("EX18").Total = Conceptos.Item("18").Total / 2
                        Conceptos.Item("PGR1").Total = Conceptos.Item("PGR1").Total + (Conceptos.Item("18").Total / 2)
                        Conceptos.Item("18").Exento = Conceptos.Item("18").Total / 2
                        Conceptos.Item("18").Gravado = Conceptos.Item("18").Total - Conceptos.Item("18").Exento
                    Else
                        ' The remainder can be negative when EX10 and EX17 already exceed the cap.
                        ' Example: cap 500 with EX10 300 and EX17 300 gives -100.
                        Conceptos.Item("EX18").Total = UMAS - Conceptos.Item("EX10").Total - Conceptos.Item("EX17").Total
                        Conceptos.Item("PGR1").Total = Conceptos.Item("PGR1").Total + (Conceptos.Item("18").Total - Conceptos.Item("EX18").Total)
                        Conceptos.Item("18").Exento = UMAS - Conceptos.Item("EX10").Total - Conceptos.Item("EX17").Total
                        Conceptos.Item("18").Gravado = Conceptos.Item("18").Total - Conceptos.Item("18").Exento
                    End If
                    ' EX18 is floored at zero. Concept 18's Exento and PGR1 keep the values
                    ' computed above.
                    If Conceptos.Item("EX18").Total <= 0 Then
                        Conceptos.Item("EX18").Total = 0
                    End If
                End If
            End If
        Catch ex As Exception
            ' The error is only shown, so any concepts already written in this call keep their new
            ' values.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    '------------------------------------------- 19 PRIMA DOMINICAL
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Sunday premium, concept 19. Cap2 or Cap1 holds the number of Sundays, and each one pays
        ' SueldoDiario times gPARAMS02.PrimaDominical. Up to one daily base per Sunday is exempt;
        ' the excess goes to PGR1.
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Nothing runs unless a count is given or the concept is flagged as captured, so an
            ' empty, uncaptured concept 19 keeps its previous values.
            If Conceptos.Item("19").Cap1 <> 0 Or Conceptos.Item("19").Cap2 <> 0 Or Conceptos.Item("19").Capturado Then
                ' A Cap2 count is paid without the exclusion checks that apply to Cap1.
                If Conceptos.Item("19").Cap2 <> 0 Then
                    Conceptos.Item("19").Total = Conceptos.Item("19").Cap2 * Trabajador.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim vSlindicato As Double = IIf(Conceptos.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The exempt ceiling is the chosen base times the Sundays. Example: 2 Sundays
                    ' at SueldoDiario 400 with a premium factor of 0.25 give 200. A base of 80
                    ' gives a ceiling of 160, so 160 is exempt and 40 is taxable.
                    If Conceptos.Item("19").Total > (vSlindicato * Conceptos.Item("19").Cap2) Then
                        Conceptos.Item("EX19").Total = vSlindicato * Conceptos.Item("19").Cap2
                        Conceptos.Item("PGR1").Total = Conceptos.Item("PGR1").Total + (Conceptos.Item("19").Total - (vSlindicato * Conceptos.Item("19").Cap2))
                        Conceptos.Item("19").Exento = vSlindicato * Conceptos.Item("19").Cap2
                        Conceptos.Item("19").Gravado = Conceptos.Item("19").Total - Conceptos.Item("19").Exento
                    Else
                        Conceptos.Item("EX19").Total = Conceptos.Item("19").Total
                        Conceptos.Item("19").Exento = Conceptos.Item("19").Total
                        Conceptos.Item("19").Gravado = Conceptos.Item("19").Total - Conceptos.Item("19").Exento
                    End If
                ElseIf Conceptos.Item("19").Cap1 <> 0 Then
                    ' Each exclusion tests whether the trimmed code occurs anywhere inside the
                    ' parameter string, so a code also matches when it sits inside a longer entry.
                    ' A match clears Capturado and leaves the function with Total, Exento and EX19
                    ' untouched.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, Trabajador.TipoTrabajador.Trim) <> 0 Then
                        Conceptos.Item("19").Capturado = False
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, Trabajador.ClaveDepartamento.Trim) <> 0 Then
                        Conceptos.Item("19").Capturado = False
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, Trabajador.ClavePuesto.Trim) <> 0 Then
                        Conceptos.Item("19").Capturado = False
                        Exit Function
                    End If
                    ' A worker with Sunday as either rest day gets no premium.
                    If Trabajador.Descanso1.Trim = "DOMINGO" Or Trabajador.Descanso2.Trim = "DOMINGO" Then
                        Conceptos.Item("19").Capturado = False
                        Exit Function
                    End If
                    ' The Cap1 path uses the same amount and exemption rules as Cap2, with Cap1 as
                    ' the number of Sundays.
                    Conceptos.Item("19").Total = Conceptos.Item("19").Cap1 * Trabajador.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim vSlindicato As Double = IIf(Conceptos.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If Conceptos.Item("19").Total > (vSlindicato * Conceptos.Item("19").Cap1) Then
                        Conceptos.Item("EX19").Total = vSlindicato * Conceptos.Item("19").Cap1
                        Conceptos.Item("PGR1").Total = Conceptos.Item("PGR1").Total + (Conceptos.Item("19").Total - (vSlindicato * Conceptos.Item("19").Cap1))
                        Conceptos.Item("19").Exento = vSlindicato * Conceptos.Item("19").Cap1
                        Conceptos.Item("19").Gravado = Conceptos.Item("19").Total - Conceptos.Item("19").Exento
                    Else
                        Conceptos.Item("EX19").Total = Conceptos.Item("19").Total
                        Conceptos.Item("19").Exento = Conceptos.Item("19").Total
                        Conceptos.Item("19").Gravado = Conceptos.Item("19").Total - Conceptos.Item("19").Exento
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional vacation, concept 20A. A captured value gives days or an amount. Otherwise it
    ''' accrues from the last work anniversary, or it is looked up by whole years of service for
    ''' settlement type F09. The resulting day count is then passed to DVAC and to concept 21.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            If Conceptos.Item("20A").Capturado Then
                If Conceptos.Item("20A").Cap1 <> 0 Then
                    ' Captured Cap1 is a number of days paid at the daily wage. Otherwise Cap2 is
                    ' taken as the amount. The whole amount is taxable and is added to PGR1.
                    Conceptos.Item("20A").Total = Conceptos.Item("20A").Cap1 * Trabajador.SueldoDiario
                Else
                    Conceptos.Item("20A").Total = Conceptos.Item("20A").Cap2
                End If
                Conceptos.Item("PGR1").Total = Conceptos.Item("PGR1").Total + Conceptos.Item("20A").Total
                Conceptos.Item("20A").Exento = 0
                Conceptos.Item("20A").Gravado = Conceptos.Item("20A").Total - Conceptos.Item("20A").Exento
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    Dim DiasCapturados As Double = 0
                    ' If the separation date falls before the computed anniversary, the
                    ' anniversary is moved back one year so the accrual window never starts after
                    ' the separation date.
                    Dim mFechaUltimoAniversario As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If mFINIQUITO.FechaBaja < mFechaUltimoAniversario Then
                        mFechaUltimoAniversario = DateAdd(DateInterval.Year, -1, mFechaUltimoAniversario)
                    End If
                    ' The day count includes both ends. Example: an anniversary and a separation
                    ' date 72 days apart give 73 days.
                    Dim DiasFaltantes As Integer = DateDiff(DateInterval.Day, mFechaUltimoAniversario, mFINIQUITO.FechaBaja) + 1
                    Dim CalculoVacacionesDiarias As Double = Trabajador.PrestacionVacaciones / 365
                    Dim DiasVacacionesCapturados As Double = DiasCapturados
                    ' The yearly vacation entitlement is spread evenly over 365 days. Example: an
                    ' entitlement of 12 days and 73 days worked give 12 / 365 * 73 = 2.4 days,
                    ' which is 960 at SueldoDiario 400.
                    Dim VacacionesDiasProporcionales As Double = DiasVacacionesCapturados + (CalculoVacacionesDiarias * DiasFaltantes)
                    Dim VacacionesMontoProporcional As Double = VacacionesDiasProporcionales * Trabajador.SueldoDiario
                    Dim PrimaVacacionalCalculada As Double = Conceptos.Item("20A").Total
                    Dim PrimaVacacionalPorciento As Double = Trabajador.PrestacionPrimaVacacional / 100
                    ' Cap1 now holds the proportional days rather than captured input. The code
                    ' further down copies this value to DVAC and to concept 21.
                    Conceptos.Item("20A").Cap1 = VacacionesDiasProporcionales
                    Conceptos.Item("20A").Total = VacacionesMontoProporcional
                    Conceptos.Item("PGR1").Total = Conceptos.Item("PGR1").Total + VacacionesMontoProporcional
                    Conceptos.Item("20A").Exento = 0
                    Conceptos.Item("20A").Gravado = Conceptos.Item("20A").Total - Conceptos.Item("20A").Exento
                    ' Clearing concept 21 here lets the block at the end of this method refill its
                    ' Cap1 with the proportional days, as long as Cap3 is zero.
                    mCONCEPTOS.Item("21").Cap1 = 0 ''VACACIONES DIAS CAPTURADOS
                    mCONCEPTOS.Item("21").Capturado = False
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' For F09, service is counted in whole years using integer division, with a
                    ' minimum of 1. Example: 800 days gives 801 \ 365 = 2.
                    Dim DiasFaltantes As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    DiasFaltantes = DiasFaltantes \ 365
                    DiasFaltantes = Convert.ToInt32(Decimal.Truncate(DiasFaltantes))
                    DiasFaltantes = IIf(DiasFaltantes <= 0, 1, DiasFaltantes)

                    Dim DiasProporcionales As Double = 0
                    Dim DT As DataTable
                    ' The day count for that number of years comes from the VACACIONES_DIF column
                    ' of the first returned row, and a null cell counts as 0. If the table has no
                    ' rows, Rows(0) throws and the Catch below reports it.
                    DT = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DiasFaltantes)
                    If IsNothing(DT) = False Then
                        Dim DR As DataRow = DT.Rows(0)
                        DiasProporcionales = IIf(IsDBNull(DR("VACACIONES_DIF")) = False, DR("VACACIONES_DIF"), 0)
                    End If

                    Conceptos.Item("20A").Cap1 = DiasProporcionales
                    ' In this branch the amount is not added to PGR1, unlike the other two paths.
                    Conceptos.Item("20A").Total = DiasProporcionales * Trabajador.SueldoDiario

                    Conceptos.Item("20A").Exento = 0
                    Conceptos.Item("20A").Gravado = Conceptos.Item("20A").Total - Conceptos.Item("20A").Exento
                End If
            End If

            ' DVAC receives the vacation days. p_45A_ComplementoVales_FIN_ later adds DVAC into
            ' its day count.
            mCONCEPTOS.Item("DVAC").Total = Conceptos.Item("20A").Cap1

            ' Concept 21 is filled from 20A only when it has no Cap3, no Cap1 and no captured
            ' flag. It is then marked captured, so p_21_PRIMA_VACACIONAL_FIN_ takes its captured
            ' path.
            If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    mCONCEPTOS.Item("21").Cap1 = Conceptos.Item("20A").Cap1 ''CONCEPTO PROPORCIONAL
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays out the worker's outstanding vacation balance as concept 20B. The whole amount is
    ''' taxable and is not added to PGR1 in this method.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim nFiniquito As FINIQUITOS.CLS_FINIQUITO = mFINIQUITO

            Dim mSaldo As Integer = 0
            Dim mPrestacion As Integer = 0
            Dim mDuracion As Integer = 0
            ' A captured Cap1 is the balance in days. Storing it in an Integer rounds a fractional
            ' value to a whole number of days.
            If Conceptos.Item("20B").Capturado = True Then
                mSaldo = Conceptos.Item("20B").Cap1
            Else
                ' Without captured input, the balance is read only when the settlement says to pay
                ' vacations ("SI"). The first row in gdtVACACIONESSALDOS for the worker's key
                ' supplies the balance, entitlement and duration.
                If nFiniquito.PagaVac = "SI" Then
                    Dim rows() As DataRow
                    rows = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & nFiniquito.ClaveTrabajador & "'")
                    If rows.Length > 0 Then
                        mSaldo = rows(0).Item("SALDO")
                        mPrestacion = rows(0).Item("PRESTACION")
                        mDuracion = rows(0).Item("DURACION")
                        Conceptos.Item("20B").Cap1 = mSaldo
                        Conceptos.Item("20B").Cap2 = mPrestacion
                        Conceptos.Item("20B").Cap3 = mDuracion
                    End If
                End If
            End If
            ' These three fields are always rewritten. On the captured path this sets Cap2 and
            ' Cap3 to 0, and with no matching row all three become 0.
            Conceptos.Item("20B").Cap1 = mSaldo
            Conceptos.Item("20B").Cap2 = mPrestacion
            Conceptos.Item("20B").Cap3 = mDuracion
            ' Example: a balance of 6 days at SueldoDiario 400 gives 2400, all of it taxable.
            Conceptos.Item("20B").Total = mSaldo * Trabajador.SueldoDiario
            Conceptos.Item("20B").Exento = 0
            Conceptos.Item("20B").Gravado = Conceptos.Item("20B").Total

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium, concept 21. Sets Cap2 from Trabajador.f_pvaca, then hands off to the
    ''' captured routine or the proportional routine.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim ConceptosAnuales As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            ' A nonzero Cap3 selects the captured path even when the flag is off. So does the flag
            ' that p_20A_VacacionesProporcion sets after copying proportional days into Cap1.
            If Conceptos.Item("21").Capturado Or Conceptos.Item("21").Cap3 <> 0 Then
                Conceptos.Item("21").Cap2 = Trabajador.f_pvaca
                p_21_PRIMA_VACACIONAL_CAPTURADA_(Trabajador, Periodo, Conceptos, ConceptosAnuales)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(Trabajador, Periodo, Conceptos, ConceptosAnuales)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional year-end bonus, concept 30. The amount comes from captured input, from days
    ''' accrued since the start of the year minus absences, or from a lookup by years of service for
    ''' F09. A cap of 30 daily bases, less what was already exempted this year, decides the exempt
    ''' part.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADOR = mTRABAJADOR
            If Conceptos.Item("30").Capturado Then
                ' Unlike 20A, Cap1 and Cap2 here are both amounts. Cap1 takes precedence, and
                ' Total is 0 when both are zero.
                If Conceptos.Item("30").Cap1 <> 0 Then
                    Conceptos.Item("30").Total = Conceptos.Item("30").Cap1
                ElseIf Conceptos.Item("30").Cap2 <> 0 Then
                    Conceptos.Item("30").Total = Conceptos.Item("30").Cap2

                Else
                    Conceptos.Item("30").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    Dim mFechaInicial As Date
                    ' The year comes from FechaBaja; 01/01 reads the
                    ' same in day-first and month-first cultures.
                    mFechaInicial = "01/01/" + mFINIQUITO.FechaBaja.Year.ToString
                    ' The accrual starts at the later of the first day of the separation year and
                    ' the hire date.
                    If mFINIQUITO.FechaIngreso >= mFechaInicial Then mFechaInicial = mFINIQUITO.FechaIngreso

                    Dim TableAusentismos As DataTable = Trabajador.GetAusentismos
                    Dim CadenaFiltro As String
                    Dim Faltantes As Integer
                    If TableAusentismos IsNot Nothing = True Then
                        ' Absences of types F, P, X and S between the start date and the
                        ' separation date reduce the days. A DataTable filter needs #...# date
                        ' literals written month first. Without an absence table the count stays
                        ' 0.
                        CadenaFiltro = "(fecha_ausentismo>=#" & Format(mFechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        Faltantes = TableAusentismos.Select(CadenaFiltro).Length
                    End If

                    Dim DiasCapturados As Double = 0
                    ' Example: 1 Jan to 31 Jan with 2 counted absences gives 30 - 2, then +1
                    ' below, so 29 days.
                    Dim DiasFaltantes As Integer = DateDiff(DateInterval.Day, mFechaInicial, mFINIQUITO.FechaBaja)
                    DiasFaltantes = DiasFaltantes - Faltantes
                    ' A separation date before the start date yields 0 days, so no bonus accrues.
                    If mFINIQUITO.FechaBaja >= mFechaInicial Then
                        DiasFaltantes = DiasFaltantes + 1
                    Else
                        DiasFaltantes = 0
                    End If
                    ' The yearly bonus entitlement is spread over 365 days. Example: 15 days of
                    ' entitlement and 29 days accrued give about 1.19 days, which is about 477 at
                    ' SueldoDiario 400.
                    Dim CalculoAguinaldo As Double = Trabajador.PrestacionAguinaldo / 365
                    Dim DiasAguinaldoCapturados As Double = DiasCapturados
                    Dim AguinaldoDiasProporcionales As Double = DiasAguinaldoCapturados + (CalculoAguinaldo * DiasFaltantes)
                    Dim AguinaldoMontoProporcional As Double = AguinaldoDiasProporcionales * Trabajador.SueldoDiario
                    Conceptos.Item("30").Cap1 = CalculoAguinaldo * DiasFaltantes
                    Conceptos.Item("30").Total = AguinaldoMontoProporcional
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' F09 uses the same count of whole years, with a minimum of 1, as in
                    ' p_20A_VacacionesProporcion.
                    Dim DiasFaltantes As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    DiasFaltantes = DiasFaltantes \ 365
                    DiasFaltantes = Convert.ToInt32(Decimal.Truncate(DiasFaltantes))
                    DiasFaltantes = IIf(DiasFaltantes <= 0, 1, DiasFaltantes)

                    ' The days from the AGUINALDO_DIF column go into an Integer, so a fractional
                    ' value from the table is rounded to a whole day.
                    Dim DiasProporcionales As Integer = 0
                    Dim DT As DataTable
                    DT = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DiasFaltantes)
                    If IsNothing(DT) = False Then
                        Dim DR As DataRow = DT.Rows(0)
                        DiasProporcionales = IIf(IsDBNull(DR("AGUINALDO_DIF")) = False, DR("AGUINALDO_DIF"), 0)
                    End If

                    Conceptos.Item("30").Cap1 = DiasProporcionales
                    Conceptos.Item("30").Total = DiasProporcionales * Trabajador.SueldoDiario

                End If
            End If

            Dim Minimo30 As Double
            ' The yearly exempt ceiling is 30 times the chosen daily base. Example: a base of 100
            ' gives 3000.
            Minimo30 = IIf(Conceptos.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
            '---------------------------------------------------------------------------
            ' Hacer que calcule ya considerado lo que previamente se exento por aguinaldo (en el salario minimo multiplicado * 30 restarle lo que ya has exentado)
            Minimo30 = Minimo30 - mANUALES.Item("EX30").AcumuladoAnual
            ' The ceiling is reduced by what EX30 has already accumulated this year and is never
            ' negative. Example: 3000 minus 1000 already exempted leaves 2000.
            If Minimo30 < 0 Then Minimo30 = 0
            '---------------------------------------------------------------------------
            If Conceptos.Item("30").Total > Minimo30 And Minimo30 > 0 Then
                ' An amount above the remaining ceiling has exactly the ceiling exempt. Example:
                ' 2500 against 2000 gives 2000 exempt and 500 taxable. An amount exactly equal to
                ' the ceiling matches none of the three branches, so EX30 and the split keep their
                ' previous values.
                Conceptos.Item("EX30").Total = Minimo30
                Conceptos.Item("30").Exento = Minimo30
                Conceptos.Item("30").Gravado = Conceptos.Item("30").Total - Conceptos.Item("30").Exento
            ElseIf Conceptos.Item("30").Total < Minimo30 And Minimo30 > 0 Then
                Conceptos.Item("EX30").Total = Conceptos.Item("30").Total
                Conceptos.Item("30").Exento = Conceptos.Item("30").Total
                Conceptos.Item("30").Gravado = Conceptos.Item("30").Total - Conceptos.Item("30").Exento
            ElseIf Minimo30 = 0 Then
                ' With no ceiling left, the whole bonus is taxable. This method does not add
                ' concept 30 to PGR1.
                Conceptos.Item("EX30").Total = 0
                Conceptos.Item("30").Exento = 0
                Conceptos.Item("30").Gravado = Conceptos.Item("30").Total - Conceptos.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Severance pay, concept 32. Captured input is used unless the settlement type is F05.
    ''' Otherwise the settlement record supplies the first nonzero value of amount, months, days or
    ''' seniority days. The exempt split is not set here; c_EXENTOS_INDEMNIZACION_ handles it later.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim Concepto32 As CLS_CONCEPTO = mCONCEPTOS.Item("32")
            ' For F05, the captured flag is ignored and the settlement record is used, with Cap3
            ' as the daily rate.
            If Concepto32.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                If Concepto32.Cap1 <> 0 Then
                    ' Cap1 is in days at the daily wage. Cap2 and Cap3 are amounts, and only the
                    ' first nonzero of the three counts.
                    Concepto32.Total = Concepto32.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf Concepto32.Cap2 <> 0 Then
                    Concepto32.Total = Concepto32.Cap2
                ElseIf Concepto32.Cap3 <> 0 Then
                    Concepto32.Total = Concepto32.Cap3
                Else
                    Concepto32.Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' With a fixed amount, Cap1 is back-calculated as the equivalent number of
                        ' days. Example: 12000 at SueldoDiario 400 gives 30 days.
                        Concepto32.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        Concepto32.Total = mFINIQUITO.AntiguedadMonto
                    Else
                        If mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months are converted at 30 days each. Example: 3 months give 90
                            ' days, which is 36000 at SueldoDiario 400.
                            Concepto32.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            Concepto32.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                        Else
                            If mFINIQUITO.IndeminizacionDias <> 0 Then
                                Concepto32.Cap1 = mFINIQUITO.IndeminizacionDias
                                Concepto32.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                            Else
                                ' When all four sources are zero, Cap1 and Total keep whatever
                                ' they held before.
                                If mFINIQUITO.AntiguedadDias <> 0 Then
                                    Concepto32.Cap1 = mFINIQUITO.AntiguedadDias
                                    Concepto32.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                                End If
                            End If
                        End If
                    End If
                ElseIf mFINIQUITO.ClaveFiniquito = "F05" Then
                    ' The F05 branch follows the same priority order, but uses concept 32's Cap3
                    ' as the daily rate instead of SueldoDiario.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        Concepto32.Cap1 = mFINIQUITO.AntiguedadMonto / Concepto32.Cap3
                        Concepto32.Total = mFINIQUITO.AntiguedadMonto
                    Else
                        If mFINIQUITO.IndemnizacionMeses <> 0 Then
                            Concepto32.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            Concepto32.Total = (mFINIQUITO.IndemnizacionMeses * 30) * Concepto32.Cap3
                        Else
                            If mFINIQUITO.IndeminizacionDias <> 0 Then
                                Concepto32.Cap1 = mFINIQUITO.IndeminizacionDias
                                Concepto32.Total = mFINIQUITO.IndeminizacionDias * Concepto32.Cap3
                            Else
                                If mFINIQUITO.AntiguedadDias <> 0 Then
                                    Concepto32.Cap1 = mFINIQUITO.AntiguedadDias
                                    Concepto32.Total = mFINIQUITO.AntiguedadDias * Concepto32.Cap3
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    '------------------------------- Funcion para calculo de indemnizacion de +20 dias por año
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        ' Compensation of 20 days per year, concept 32A. The amount is captured, or computed for
        ' settlement type F03 or for a worker with at least 15 of Antiguedad. It is fully taxable
        ' and is added to PGR3.
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mVADO As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Captured Cap1 and Cap2 are both amounts, taken in that order, and the total is 0
            ' when both are zero.
            If mCONCEPTOS.Item("32A").Capturado Then
                If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                Else
                    mCONCEPTOS.Item("32A").Total = 0
                End If
            Else
                Dim DiasIndemnizados As Double
                ' The F03 branch and the seniority branch below compute the same formula, so when
                ' both apply the second result simply replaces the first.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    DiasIndemnizados = mFINIQUITO.AntiguedadDias
                    DiasIndemnizados = DiasIndemnizados / 365
                    ' Years are AntiguedadDias / 365. A fraction of 0.49 or more rounds up to the
                    ' next whole year, and a smaller fraction is kept as it is. Example: 2005 days
                    ' is about 5.49 years, which becomes 6. 1900 days stays at about 5.21.
                    If (DiasIndemnizados - Convert.ToDouble(Decimal.Truncate(DiasIndemnizados))) >= 0.49 Then
                        DiasIndemnizados = Decimal.Truncate(DiasIndemnizados) + 1
                    Else
                        DiasIndemnizados = mFINIQUITO.AntiguedadDias / 365
                    End If
                    ' Cap1 is the year figure times Antiguedad times 365, and Total is that value
                    ' times the daily wage. Example: 6 years with Antiguedad 6 and SueldoDiario
                    ' 400 give a Cap1 of 13140 and a Total of 5256000.
                    mCONCEPTOS.Item("32A").Cap1 = DiasIndemnizados * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    DiasIndemnizados = mFINIQUITO.AntiguedadDias
                    DiasIndemnizados = DiasIndemnizados / 365
                    If (DiasIndemnizados - Convert.ToDouble(Decimal.Truncate(DiasIndemnizados))) >= 0.49 Then
                        DiasIndemnizados = Decimal.Truncate(DiasIndemnizados) + 1
                    Else
                        DiasIndemnizados = mFINIQUITO.AntiguedadDias / 365
                    End If
                    mCONCEPTOS.Item("32A").Cap1 = DiasIndemnizados * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If
            ' PGR3 receives concept 32A's total on every path, including a captured total and one
            ' left unchanged when no branch applied.
            Conceptos.Item("PGR3").Total = Conceptos.Item("PGR3").Total + Conceptos.Item("32A").Total

            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Gratuity on retirement, concept 32B. Only a captured Cap1 sets its total. Otherwise the
    ''' total is left unchanged.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Conceptos.Item("32B").Capturado Then
                Conceptos.Item("32B").Total = Conceptos.Item("32B").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seniority premium, concept 33. The daily rate is capped at twice the chosen base. The amount
    ''' is either captured days or amount, or computed from PrimaAntiguedad and rounded years for
    ''' F03 or for at least 15 of Antiguedad.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim Minimo12 As Double
            Minimo12 = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' Captured Cap1 is a number of days. Example: base 100, SueldoDiario 400 and
                    ' 12 days give a rate capped at 200, so 2400.
                    If mTRABAJADOR.SueldoDiario > (Minimo12 * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (Minimo12 * 2)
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
                    Dim AnosAntiguedad As Double
                    AnosAntiguedad = mFINIQUITO.Antiguedad
                    ' Years come from mFINIQUITO.Antiguedad. A fraction of 0.49 or more rounds up,
                    ' and a smaller fraction is truncated, so 7.6 becomes 8 and 7.3 becomes 7.
                    If (AnosAntiguedad - Convert.ToDouble(Decimal.Truncate(AnosAntiguedad))) >= 0.49 Then
                        AnosAntiguedad = Decimal.Truncate(AnosAntiguedad) + 1
                    Else
                        AnosAntiguedad = Decimal.Truncate(AnosAntiguedad)
                    End If
                    If mTRABAJADOR.SueldoDiario > (Minimo12 * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Total is the capped rate times PrimaAntiguedad times the years. Example:
                        ' rate 200, factor 12 and 8 years give 19200. Cap1 records the factor, not
                        ' the number of days.
                        mCONCEPTOS.Item("33").Total = ((Minimo12 * 2) * mFINIQUITO.PrimaAntiguedad) * AnosAntiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * AnosAntiguedad
                    End If
                End If
                ' Like p_32A_INDEMNIZACION_20_DIAS_AÑO_, this repeats the F03 calculation, so when
                ' both conditions hold the result is the same.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    Dim AnosAntiguedad As Double
                    AnosAntiguedad = mFINIQUITO.Antiguedad
                    If (AnosAntiguedad - Convert.ToDouble(Decimal.Truncate(AnosAntiguedad))) >= 0.49 Then
                        AnosAntiguedad = Decimal.Truncate(AnosAntiguedad) + 1
                    Else
                        AnosAntiguedad = Decimal.Truncate(AnosAntiguedad)
                    End If
                    If mTRABAJADOR.SueldoDiario > (Minimo12 * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((Minimo12 * 2) * mFINIQUITO.PrimaAntiguedad) * AnosAntiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * AnosAntiguedad
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Punctuality bonus, concept 40B. A captured Cap1 is the amount. Otherwise the current total
    ''' is kept, for example a value written by p_41C_PREMIO_ASISTENCIA_CC_FIN_.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            If Conceptos.Item("40B").Capturado Then
                Conceptos.Item("40B").Total = Conceptos.Item("40B").Cap1
            End If
            ' The bonus is added to PGR1 on every call, whether or not it was captured, and it has
            ' no exempt part.
            Conceptos.Item("PGR1").Total = Conceptos.Item("PGR1").Total + Conceptos.Item("40B").Total
            Conceptos.Item("40B").Exento = 0
            Conceptos.Item("40B").Gravado = Conceptos.Item("40B").Total - Conceptos.Item("40B").Exento
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Attendance bonus, concept 41A. Cap2 takes priority as the amount, then Cap1, and the result
    ''' is mirrored into 53E.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If Conceptos.Item("41A").Capturado Then
                If Conceptos.Item("41A").Cap2 <> 0 Then
                    Conceptos.Item("41A").Total = Conceptos.Item("41A").Cap2
                Else
                    Conceptos.Item("41A").Total = Conceptos.Item("41A").Cap1
                End If
                Conceptos.Item("53E").Total = Conceptos.Item("41A").Total
            End If
            ' As with 40B, the current 41A total is added to PGR1 even when nothing was captured.
            Conceptos.Item("PGR1").Total = Conceptos.Item("PGR1").Total + Conceptos.Item("41A").Total
            Conceptos.Item("41A").Exento = 0
            Conceptos.Item("41A").Gravado = Conceptos.Item("41A").Total - Conceptos.Item("41A").Exento
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Attendance bonus, concept 41C, paid as Cap1 days at the daily wage. When captured, it also
    ''' sets concept 40B to the same amount, fully taxable.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            If Conceptos.Item("41C").Capturado Then
                Conceptos.Item("41C").Total = Conceptos.Item("41C").Cap1 * Trabajador.SueldoDiario
                ' This overwrites 40B's total and split. If p_40B_PREMIO_PUNTUALIDAD_A_FIN_ runs
                ' afterwards without captured input, it adds this same amount to PGR1 again.
                Conceptos.Item("40B").Total = Conceptos.Item("41C").Total
                Conceptos.Item("40B").Exento = 0
                Conceptos.Item("40B").Gravado = Conceptos.Item("40B").Total - Conceptos.Item("40B").Exento
            End If
            Conceptos.Item("PGR1").Total = Conceptos.Item("PGR1").Total + Conceptos.Item("41C").Total
            Conceptos.Item("41C").Exento = 0
            Conceptos.Item("41C").Gravado = Conceptos.Item("41C").Total - Conceptos.Item("41C").Exento
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Payout of the worker's savings fund, concept 44. The whole payout is exempt, and EX44 is set
    ''' to that exemption.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim Concepto44 As CLS_CONCEPTO = mCONCEPTOS.Item("44")
            If Concepto44.Capturado Then
                If Concepto44.Cap1 <> 0 Then
                    Concepto44.Total = Concepto44.Cap1
                ElseIf Concepto44.Cap2 <> 0 Then
                    Concepto44.Total = Concepto44.Cap2
                ElseIf Concepto44.Cap3 <> 0 Then
                    Concepto44.Total = Concepto44.Cap3
                Else
                    Concepto44.Total = 0
                End If
                ' The captured amount is the first nonzero of Cap1, Cap2 and Cap3, and it is fully
                ' exempt.
                Concepto44.Exento = Concepto44.Total
                mCONCEPTOS.Item("EX44").Total = Concepto44.Exento

            Else
                ' The uncaptured payout is the "54" balance when one exists, plus concept 42's
                ' total for this run. Without a "54" balance, concept 42 is added to whatever
                ' Total already held.
                If mSALDOS.Item("54") IsNot Nothing Then
                    Concepto44.Total = mSALDOS.Item("54").Saldo
                    Concepto44.Exento = mSALDOS.Item("54").Saldo
                End If

                Concepto44.Total = Concepto44.Total + mCONCEPTOS.Item("42").Total
                Concepto44.Exento = Concepto44.Exento + mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total = Concepto44.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Company side of the savings fund, concept 44A. Works the same way as concept 44, using the
    ''' "54A" balance.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim Concepto44A As CLS_CONCEPTO = mCONCEPTOS.Item("44A")
            If Concepto44A.Capturado Then
                If Concepto44A.Cap1 <> 0 Then
                    Concepto44A.Total = Concepto44A.Cap1
                ElseIf Concepto44A.Cap2 <> 0 Then
                    Concepto44A.Total = Concepto44A.Cap2
                ElseIf Concepto44A.Cap3 <> 0 Then
                    Concepto44A.Total = Concepto44A.Cap3
                Else
                    Concepto44A.Total = 0
                End If
                Concepto44A.Exento = Concepto44A.Total
                ' The captured path replaces EX44.
                mCONCEPTOS.Item("EX44").Total = Concepto44A.Exento
            Else
                If mSALDOS.Item("54A") IsNot Nothing Then
                    Concepto44A.Total = mSALDOS.Item("54A").Saldo
                    Concepto44A.Exento = mSALDOS.Item("54A").Saldo
                End If

                Concepto44A.Total = Concepto44A.Total + mCONCEPTOS.Item("42").Total
                Concepto44A.Exento = Concepto44A.Exento + mCONCEPTOS.Item("42").Total
                ' The uncaptured path adds to EX44, so EX44 ends up as the sum of both sides only
                ' when p_44_LiquidacionFondoAhorroTrabajador ran first.
                mCONCEPTOS.Item("EX44").Total = mCONCEPTOS.Item("EX44").Total + Concepto44A.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Grocery vouchers, concept 45. The amount is captured, or a percentage of the daily wage
    ''' times the paid days. The exempt part is capped at one daily base per paid day, counting what
    ''' has already been paid this month. The exempt part is reported through EX49 and concept 49.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Periodo As CLS_PERIODO = mPERIODO
        Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
        Dim Anuales As CLS_COLLECTION_CONCEPTOS
        Try
            Anuales = mANUALES
            Conceptos = mCONCEPTOS
            Dim DtInicioQuincena As Date
            Dim DtFinQuincena As Date
            CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(Trabajador.Clave.Trim, Periodo.Ejercicio, Periodo.MesAcumula)
            CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(Trabajador.Clave.Trim, Periodo.Ejercicio, Periodo.MesAcumula)

            Dim DiasPago As Integer = 0
            ' Paid days are DNOM when it is nonzero, and DVIG only when DNOM is zero. Seventh-day
            ' and pending days are then added.
            If Conceptos.Item("DVIG").Total <> 0 And Conceptos.Item("DNOM").Total = 0 Then
                DiasPago = Conceptos.Item("DVIG").Total
            ElseIf Conceptos.Item("DVIG").Total = 0 And Conceptos.Item("DNOM").Total <> 0 Then
                DiasPago = Conceptos.Item("DNOM").Total
            ElseIf Conceptos.Item("DVIG").Total <> 0 And Conceptos.Item("DNOM").Total <> 0 Then
                DiasPago = Conceptos.Item("DNOM").Total
            End If
            DiasPago = DiasPago + Conceptos.Item("SEPD").Total + Conceptos.Item("DPEND").Total

            Dim MontoMensual As Double = IIf(Conceptos.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
            ' The monthly cap works out to the base times the paid days. Example: base 100 and 15
            ' days give 1500.
            MontoMensual = (MontoMensual / 30) * DiasPago
            Dim Variable As Double = 0
            Conceptos.Item("45").Total = Variable
            If Conceptos.Item("45").Capturado Then
                Variable = Conceptos.Item("45").Cap1
            Else
                Dim ValesPorc As Double
                If Mid(Trabajador.TipoTrabajador.Trim, 1, 1) = "S" Then
                    ValesPorc = gPARAMS02.ValesDespensaSp
                Else
                    ValesPorc = gPARAMS02.ValesDespensaCp
                End If
                ' Worker types starting with "S" use ValesDespensaSp, all others ValesDespensaCp.
                ' Example: SueldoDiario 400, 15 days and 0.10 give 600.
                Variable = (Trabajador.SueldoDiario * DiasPago) * ValesPorc
            End If

            Conceptos.Item("45").Total = Variable
            ' The exempt split is computed only when there is an amount and no Cap2.
            If Variable <> 0 And Conceptos.Item("45").Cap2 = 0 Then
                If MontoMensual > 0 AndAlso Variable + Anuales.Item("45").AcumuladoMensual > MontoMensual Then Variable = MontoMensual
                If Variable - Convert.ToDouble(Decimal.Truncate(Variable)) > 0.5 Then
                    Variable = Decimal.Truncate(Variable) + 1
                Else
                    Variable = Decimal.Truncate(Variable)
                End If
                ' Exempt is the whole total while it and the month's accumulated vouchers fit the
                ' cap, else what remains of the cap. Example: 600 with 500 accumulated and cap
                ' 1500 is fully exempt.
                Dim Exento49 As Double = IIf(Conceptos.Item("45").Total + Anuales.Item("45").AcumuladoMensual <= MontoMensual, Conceptos.Item("45").Total, Math.Max(0, MontoMensual - Anuales.Item("45").AcumuladoMensual))
                ' The exemption is also added into EXEN, and the non-exempt rest of concept 45
                ' into PGR1.
                Conceptos.Item("EX49").Total = Exento49
                Conceptos.Item("EXEN").Total = Conceptos.Item("EXEN").Total + Conceptos.Item("EX49").Total
                Conceptos.Item("PGR1").Total = Conceptos.Item("PGR1").Total + (Conceptos.Item("45").Total - Conceptos.Item("EX49").Total)
                ' Concept 49's Gravado is computed from whatever 49.Total holds at this point.
                Conceptos.Item("49").Exento = Exento49
                Conceptos.Item("49").Gravado = Conceptos.Item("49").Total - Conceptos.Item("49").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN " & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Voucher complement, concept 45A. Only captured input produces an amount: Cap2 as a fixed
    ''' amount, or Cap1 as a monthly rate prorated over the days. The amount is fully taxable and is
    ''' added to PGR1.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Anuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim Periodo As CLS_PERIODO = mPERIODO
            Conceptos.Item("45A").Total = 0
            Trabajador.LoadKardexBasico()

            Dim DiasMes As Double = DateTime.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))
            Dim DiasQuincena As Integer
            ' These totals are day counts, not money: working, vacation, seventh-day and pending
            ' days, minus absences, plus DIASO days.
            Dim MontoDespensaTotal As Double = Conceptos.Item("DVIG").Total + Conceptos.Item("DVAC").Total + Conceptos.Item("SEPD").Total + Conceptos.Item("DPEND").Total
            MontoDespensaTotal = MontoDespensaTotal - Conceptos.Item("DAUS").Total
            MontoDespensaTotal = MontoDespensaTotal + Conceptos.Item("DIASO").Total

            Dim AcumuladoDespensaTotal As Double = Anuales.Item("DVIG").AcumuladoMensual + Anuales.Item("DVAC").AcumuladoMensual + Anuales.Item("SEPD").AcumuladoMensual + Anuales.Item("DPEND").AcumuladoMensual
            AcumuladoDespensaTotal = AcumuladoDespensaTotal - Anuales.Item("DAUS").AcumuladoMensual
            AcumuladoDespensaTotal = AcumuladoDespensaTotal + Anuales.Item("DIASO").AcumuladoMensual

            ' The ceiling is 30 times the chosen base, rounded to a whole amount.
            Dim MontoMensual As Double = IIf(Conceptos.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
            MontoMensual = Math.Round(MontoMensual, 0)

            If Conceptos.Item("45A").Capturado Then
                If Conceptos.Item("45A").Cap2 <> 0 Then
                    Conceptos.Item("45A").Total = Conceptos.Item("45A").Cap2
                Else
                    ' Cap1 is prorated by the day count and limited to the ceiling. Example: Cap1
                    ' 900 with 15 days gives 450.
                    Conceptos.Item("45A").Total = (Conceptos.Item("45A").Cap1 / 30) * MontoDespensaTotal
                    If Conceptos.Item("45A").Total > MontoMensual Then
                        Conceptos.Item("45A").Total = MontoMensual
                    End If
                End If
            End If
            ' Concept 45A's current total goes to PGR1 even when it was not captured and so stays
            ' at the zero set above.
            Conceptos.Item("PGR1").Total = Conceptos.Item("PGR1").Total + Conceptos.Item("45A").Total
            Conceptos.Item("45A").Exento = 0
            Conceptos.Item("45A").Gravado = Conceptos.Item("45A").Total - Conceptos.Item("45A").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Payout of the savings box, concept 49Y: captured input first, otherwise the "64" balance
    ''' when one exists.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim Concepto49Y As CLS_CONCEPTO = mCONCEPTOS.Item("49Y")

            If Concepto49Y.Capturado Then
                ' The captured amount is the first nonzero of Cap1, Cap2 and Cap3, or 0 when all
                ' three are zero.
                If Concepto49Y.Cap1 <> 0 Then
                    Concepto49Y.Total = Concepto49Y.Cap1
                ElseIf Concepto49Y.Cap2 <> 0 Then
                    Concepto49Y.Total = Concepto49Y.Cap2
                ElseIf Concepto49Y.Cap3 <> 0 Then
                    Concepto49Y.Total = Concepto49Y.Cap3
                Else
                    Concepto49Y.Total = 0
                End If

            Else
                If mSALDOS.Item("64") IsNot Nothing Then
                    Concepto49Y.Total = mSALDOS.Item("64").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Interest on the savings box, concept 49Z. Only captured input sets it, using the first
    ''' nonzero of Cap1, Cap2 and Cap3.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim Concepto49Z As CLS_CONCEPTO = mCONCEPTOS.Item("49Z")

            If Concepto49Z.Capturado Then
                If Concepto49Z.Cap1 <> 0 Then
                    Concepto49Z.Total = Concepto49Z.Cap1
                ElseIf Concepto49Z.Cap2 <> 0 Then
                    Concepto49Z.Total = Concepto49Z.Cap2
                ElseIf Concepto49Z.Cap3 <> 0 Then
                    Concepto49Z.Total = Concepto49Z.Cap3
                Else
                    Concepto49Z.Total = 0
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The settlement tax is delegated to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC, which receives
    ''' the settlement's AplicaPagoSubs flag. The method is Overridable, so a derived class can
    ''' replace the calculation.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, AplicaPagoSubs As Boolean)
        Try
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Voucher deduction, concept 53: a captured Cap1, or the voucher earning from concept 45
    ''' floored at zero.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Conceptos.Item("53").Capturado Then
                Conceptos.Item("53").Total = Conceptos.Item("53").Cap1
            ElseIf Conceptos.Item("45").Total < 0 Then
                Conceptos.Item("53").Total = 0
            Else
                Conceptos.Item("53").Total = Conceptos.Item("45").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Refund of the savings fund, concept 54B. The uncaptured value combines both fund balances
    ''' and this run's contribution, minus what was already paid this year.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim exenTOpagADO As Double = mANUALES.Item("54B").AcumuladoAnual
            Dim Concepto54B As CLS_CONCEPTO = mCONCEPTOS.Item("54B")
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The captured amount is the first nonzero of Cap1, Cap2 and Cap3, or 0 when all three
            ' are zero.
            If Concepto54B.Capturado Then
                If Concepto54B.Cap1 <> 0 Then
                    Concepto54B.Total = Concepto54B.Cap1
                ElseIf Concepto54B.Cap2 <> 0 Then
                    Concepto54B.Total = Concepto54B.Cap2
                ElseIf Concepto54B.Cap3 <> 0 Then
                    Concepto54B.Total = Concepto54B.Cap3
                Else
                    Concepto54B.Total = 0
                End If
            Else
                If mSALDOS.Item("54") IsNot Nothing Then
                    Dim Saldo54A As Double = 0
                    If mSALDOS.Item("54A") IsNot Nothing Then Saldo54A = mSALDOS.Item("54A").Saldo
                    ' Concept 42 is counted twice, once for each side. Example: balances 5000 and
                    ' 5000, contribution 200 and 1000 already paid give 5000 + 5000 + 400 - 1000 =
                    ' 9400. Without a "54" balance, Total is left unchanged.
                    Concepto54B.Total = mSALDOS.Item("54").Saldo + Saldo54A + (Conceptos.Item("42").Total * 2) - exenTOpagADO
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    '------------------------------------ CUOTA SINDICAL
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Union dues, concept 58. The amount is captured, a fixed parameter amount, or 3% of the
        ' daily wage over the days worked, and only when DVIG is nonzero.
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim vSindicato As Double = IIf(Conceptos.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Resetting first means a worker who matches no branch owes no dues this run.
            Conceptos.Item("58").Total = 0
            If Conceptos.Item("58").Capturado Then
                Conceptos.Item("58").Total = Conceptos.Item("58").Cap1
            Else
                If Conceptos.Item("DVIG").Total <> 0 Then
                    ' And binds tighter than Or. A fixed amount therefore applies to category "S"
                    ' at a company outside the listed codes when CuotaSindicalMonto is nonzero. It
                    ' also applies to anyone at company "005" outside branch "005", whatever their
                    ' category or the configured amount.
                    If Trabajador.CategoriaFactor.Trim = "S" And
                       gPARAMS02.CuotaSindicalMonto <> 0 And
                       (Trabajador.ClaveCompania.Trim <> "001" And
                        Trabajador.ClaveCompania.Trim <> "002" And
                        Trabajador.ClaveCompania.Trim <> "003" And
                        Trabajador.ClaveCompania.Trim <> "004" And
                        Trabajador.ClaveCompania.Trim <> "006" And
                        Trabajador.ClaveCompania.Trim <> "012" And
                        Trabajador.ClaveCompania.Trim <> "009") Or
                       (Trabajador.ClaveCompania.Trim = "005" And
                        Trabajador.ClaveSucursal.Trim <> "005") Then
                        Conceptos.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf Trabajador.CategoriaFactor.Trim = "S" Then
                        Dim VariableTemp As Double
                        VariableTemp = Conceptos.Item("DVIG").Total + Conceptos.Item("DPEND").Total - Conceptos.Item("DAUS").Total
                        ' Other category "S" workers pay 3% of the daily wage per day of DVIG plus
                        ' DPEND minus DAUS. Example: 400 * 0.03 * 15 = 180.
                        Conceptos.Item("58").Total = Trabajador.SueldoDiario * (3 / 100) * VariableTemp
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    '------------------------------------ SEGURO VIDA FINIQUITOS
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Anuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            If Trabajador.ClaveCompania.Trim = "009" Or Trabajador.ClaveCompania.Trim = "012" Then
                ' Applies only to category "S" workers at companies "009" or "012" with at least
                ' one payroll day.
                If Trabajador.CategoriaFactor.Trim = "S" And Conceptos.Item("DNOM").Total >= 1 Then
                    If Conceptos.Item("58A").Capturado Then
                        Conceptos.Item("58A").Total = Conceptos.Item("58A").Cap1
                    ElseIf Anuales.Item("58A").AcumuladoMensual < 69 Then
                        Conceptos.Item("58A").Total = (69 - Anuales.Item("58A").AcumuladoMensual)
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    '------------------------------------ OTROS DESCUENTOS SINDICALES FINIQUITOS
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Anuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            If Trabajador.ClaveCompania.Trim = "009" Or Trabajador.ClaveCompania.Trim = "012" Then
                ' Same gate as d_58A_SEGURO_VIDA_CROC_FIN_: category "S", companies "009" or
                ' "012", at least one payroll day.
                If Trabajador.CategoriaFactor.Trim = "S" And Conceptos.Item("DNOM").Total >= 1 Then
                    If Conceptos.Item("58B").Capturado Then
                        Conceptos.Item("58B").Total = Conceptos.Item("58B").Cap1
                    ElseIf Anuales.Item("58B").AcumuladoMensual < 5 Then
                        Conceptos.Item("58B").Total = (5 - Anuales.Item("58B").AcumuladoMensual)
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Housing insurance, concept 66, charged only while concept 56 has a nonzero total. A captured
    ''' amount wins. Otherwise the two-month total is topped up to the PolizaSeguroInfonavit
    ''' parameter.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Anuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            If Conceptos.Item("56").Total <> 0 Then
                If Conceptos.Item("66").Capturado Then
                    If Conceptos.Item("66").Cap1 <> 0 Then
                        Conceptos.Item("66").Total = Conceptos.Item("66").Cap1
                    ElseIf Conceptos.Item("66").Cap2 <> 0 Then
                        Conceptos.Item("66").Total = Conceptos.Item("66").Cap2
                    ElseIf Conceptos.Item("66").Cap3 <> 0 Then
                        Conceptos.Item("66").Total = Conceptos.Item("66").Cap3
                    Else
                        ' When all captured fields are zero, this falls back to Cap1, so the total
                        ' is 0.
                        Conceptos.Item("66").Total = Conceptos.Item("66").Cap1
                    End If
                Else
                    ' Example: a policy amount of 15 with 10 already charged in the two months
                    ' gives 5. Once the policy amount is reached, the total is 0.
                    If Anuales.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        Conceptos.Item("66").Total = (gPARAMS02.PolizaSeguroInfonavit - Anuales.Item("66").AcumuladoBimestral)
                    Else
                        Conceptos.Item("66").Total = 0
                    End If
                End If
            Else
                Conceptos.Item("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overdraft deduction, concept 99. Only a captured Cap1 sets it.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If Conceptos.Item("99").Capturado Then
                Conceptos.Item("99").Total = Conceptos.Item("99").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts sick-leave days, concept DINCAP, as absences of type "I" in the period or cut-off
    ''' window.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mFechaInicio As Date
            Dim mFechaFinal As Date
            Dim mContador As Integer = 0
            If Conceptos.Item("DINCAP").Capturado Then
                Conceptos.Item("DINCAP").Total = Conceptos.Item("DINCAP").Cap1
            Else
                ' A TipoCorteIncapacidades of "A" uses the cut-off dates, and any other value uses
                ' the period dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    mFechaInicio = Periodo.FechaCorteInicial
                    mFechaFinal = Periodo.FechaCorteFinal
                Else
                    mFechaInicio = Periodo.FechaInicial
                    mFechaFinal = Periodo.FechaFinal
                End If
                ' A last movement inside the window moves its start to that date, so absences
                ' before the movement are not counted.
                If Trabajador.FechaUltimoMov >= mFechaInicio And Trabajador.FechaUltimoMov <= mFechaFinal Then
                    mFechaInicio = Trabajador.FechaUltimoMov
                End If
                Dim TableAusentismos As DataTable = Trabajador.GetAusentismos
                Dim CadenaFiltro As String
                If TableAusentismos IsNot Nothing = True Then
                    CadenaFiltro = "(fecha_ausentismo>=#" & Format(mFechaInicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                    mContador = TableAusentismos.Select(CadenaFiltro).Length
                End If
                ' Without an absence table, the count stays 0.
                Conceptos.Item("DINCAP").Total = mContador
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absences, concept DIASF, from captured input or from gdtFALTAS. Cap1 and
    ''' Total both receive the count.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mContador As Integer = 0
            If Conceptos.Item("DIASF").Capturado Then
                Conceptos.Item("DIASF").Total = Conceptos.Item("DIASF").Cap1
            Else
                ' The count is computed only when PagoVigencia is "NO". Otherwise an uncaptured
                ' DIASF keeps its previous value.
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFechaInicio As Date
                    Dim mFechaFinal As Date
                    Dim CadenaFiltro As String
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicio = Periodo.FechaCorteInicial
                        mFechaFinal = Periodo.FechaCorteFinal
                    Else
                        mFechaInicio = Periodo.FechaInicial
                        mFechaFinal = Periodo.FechaFinal
                    End If
                    If Trabajador.FechaUltimoMov >= mFechaInicio And Trabajador.FechaUltimoMov <= mFechaFinal Then
                        mFechaInicio = Trabajador.FechaUltimoMov
                    End If
                    ' Counts every row in gdtFALTAS whose cve146 equals the worker key.
                    CadenaFiltro = "(cve146='" & Trabajador.Clave.Trim & "')"
                    mContador = gdtFALTAS.Select(CadenaFiltro).Length
                    ' Payroll type "1" is limited to 6 absences. Example: 8 rows give 6.
                    If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mContador > 6 Then mContador = 6
                    Conceptos.Item("DIASF").Cap1 = mContador
                    Conceptos.Item("DIASF").Total = mContador
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Days worked, concept DVIG, for a settlement: captured Cap1, or DiasTrabajados minus vacation
    ''' days, floored at zero.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Trabajador As CLS_TRABAJADORc
        Try
            Trabajador = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' A nonzero Cap1 is used even when the captured flag is off.
            If Conceptos.Item("DVIG").Cap1 <> 0 Or Conceptos.Item("DVIG").Capturado Then
                Conceptos.Item("DVIG").Total = Conceptos.Item("DVIG").Cap1
            ElseIf gPARAMS02.PagoConfianza = True Then
                If Trabajador.TipoTrabajador.Trim <> "SA" And Periodo.IsMesFin = True Then
                    ' With PagoConfianza on, workers who are not type "SA" are limited to 15 days
                    ' in a month-end period of at least 15 days. Example: 16 days worked and 3
                    ' vacation days give 15 - 3 = 12.
                    If Periodo.Dias >= 15 And Trabajador.DiasTrabajados > 15 Then
                        Conceptos.Item("DVIG").Total = (15 - Conceptos.Item("DVAC").Total)
                    Else
                        Conceptos.Item("DVIG").Total = (Trabajador.DiasTrabajados - Conceptos.Item("DVAC").Total)
                    End If
                Else
                    Conceptos.Item("DVIG").Total = (Trabajador.DiasTrabajados - Conceptos.Item("DVAC").Total)
                End If
            Else
                Conceptos.Item("DVIG").Total = (Trabajador.DiasTrabajados - Conceptos.Item("DVAC").Total)
            End If
            ' Vacation days larger than the days worked would make the count negative, so it is
            ' floored at zero.
            If Conceptos.Item("DVIG").Total < 0 Then Conceptos.Item("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE between the cut-off dates into DAUS and
    ''' subtracts them from DVIG.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Periodo As CLS_PERIODO
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO
            Dim MES As Integer = CInt(Periodo.FechaCorteFinal.Month.ToString) - 1
            Dim ANO As Integer = CInt(Periodo.FechaCorteFinal.Year.ToString)
            If MES <= 0 Then
                MES = 12
                ANO = ANO - 1
            End If
            Dim DtInicioQuincena As Date = CDate("23" & "/" & MES & "/" & ANO)
            Dim DiasFaltantes As Integer = 0
            Dim DtFinQuincena As Date = CDate("22" & "/" & Periodo.FechaCorteFinal.Month.ToString & "/" & Periodo.FechaCorteFinal.Year.ToString)
            Dim TableAusentismos As DataTable = Trabajador.GetAusentismos
            Dim CadenaFiltro As String
            If TableAusentismos IsNot Nothing = True Then
                ' DataTable filters need month-first #...# date literals. Without an absence
                ' table, DAUS is 0 and DVIG is unchanged.
                CadenaFiltro = "(fecha_ausentismo>=#" & Format(Periodo.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(Periodo.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                DiasFaltantes = TableAusentismos.Select(CadenaFiltro).Length
            End If
            Conceptos.Item("DAUS").Total = 0
            Conceptos.Item("DAUS").Total = DiasFaltantes
            ' DVIG must already be set when this runs, and each call subtracts again, so calling
            ' it twice removes the absences twice.
            Conceptos.Item("DVIG").Total = Conceptos.Item("DVIG").Total - Conceptos.Item("DAUS").Total
            If Conceptos.Item("DVIG").Total < 0 Then
                Conceptos.Item("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds net pay, TOTA, to a whole amount and puts the rounding difference into REDO, which is
    ''' added to deductions so that PERC minus DEDU still equals TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            mConcepto.Item("TOTA").Total = mConcepto.Item("PERC").Total - mConcepto.Item("DEDU").Total
            ' Example: PERC 1000.40 and DEDU 200 give 800.40, so TOTA is 800, REDO 0.40 and DEDU
            ' 200.40. With 800.60, TOTA is 801 and REDO is -0.40. Math.Round sends an exact .5 to
            ' the even neighbour.
            Dim TOTA As Double = Math.Round(mConcepto.Item("TOTA").Total, 0)
            Dim REDO As Double = mConcepto.Item("TOTA").Total - TOTA
            REDO = Math.Round(REDO, 2)
            mConcepto.Item("REDO").Total = REDO
            mConcepto.Item("TOTA").Total = TOTA
            mConcepto.Item("DEDU").Total = mConcepto.Item("DEDU").Total + mConcepto.Item("REDO").Total
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The exempt split of the severance concepts is delegated to
    ''' MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_. It runs after concepts 32 to 33 are computed.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs one whole settlement calculation over the shared concept collection. Day counters run
    ''' first, then earnings, then the totals PERC, EXEN and PGR1. Tax and deductions follow, then
    ''' provisions, and finally the last totals and the net pay.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        ' The day counters come first because the earnings below read DVIG, DNOM, DVAC, DAUS and
        ' the other day concepts.
        Try
            '--- FINIQUITOS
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

            ' The seventh-day counter runs only for periods whose category is "SEMANAL". Otherwise
            ' SEPD keeps its earlier value for p_45_ValesDespensa_FIN and
            ' p_45A_ComplementoVales_FIN_.
            If mPERIODO.Categoria.Trim = "SEMANAL" Then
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
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Overtime and the Sunday premium add their taxable parts to PGR1 before
            ' c_PGR1_PERCEPCION_GRAVADA_ runs further down.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Proportional vacation must run before the vacation premium, because it may copy its
            ' days into concept 21 and mark it captured, which decides the path
            ' p_21_PRIMA_VACACIONAL_FIN_ takes.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The bonus reads the year's exemption already given under EX30 from mANUALES, not
            ' from this run.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Runs after concepts 32, 32A, 32B and 33 so that it sees their totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ' Vouchers run after p_42_FondoAhorro and before c_49_PREVISION_SOCIAL_, and write
            ' into EX49, EXEN and PGR1 along the way.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Perception totals are computed here before the deductions, and again near the end
            ' after the provisions.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Loan balances and other deductions are applied before tax. LiqPrestamos is passed
            ' through unchanged.
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            '---------------------'
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            ' These two steps run after the settlement tax from d_51_ISPT_ProyectaSUBSMen_FIN.
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The housing credit and its insurance are charged only when there are days worked.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The overdraft deduction comes last among the deductions, before provisions and
            ' totals.
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '----------------------'
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The final PERC and DEDU totals feed the net-pay and electronic payroll steps that
            ' follow.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            ' The steps shown catch their own errors, so a failing step shows a message and the
            ' sequence goes on with partial totals. An error that reaches here is shown and passed
            ' on to the caller, which then stores nothing of this run.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            Throw
        End Try
    End Sub
End Class
