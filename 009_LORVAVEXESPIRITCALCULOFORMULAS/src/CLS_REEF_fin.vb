' Computes the concept totals of an employee's termination settlement by extending CLS_REEF with
' settlement versions of perceptions, deductions, day counts, tax steps and employer provisions,
' and runs them in a fixed order in ProcesarCalculoFiniquito. All steps share one
' CLS_COLLECTION_CONCEPTOS keyed by concept code, so later steps read totals left by earlier ones:
' PGR1 grows across steps, EX10 and EX17 shrink the 18 cap, 42 feeds 44 and 44A, and 45 feeds 53.
' Many concepts work the same way. When Capturado is set, the entered Cap1/Cap2/Cap3 values give
' Total directly; otherwise Total is derived from worker, period, settlement, annual-accumulation
' and gPARAMS02 data. Option Strict Off lets IIf's Object results and DataRow values convert
' implicitly to numbers.
Option Strict Off
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

Public Class CLS_REEF_fin : Inherits CLS_REEF
    ''' <summary>
    ''' Splits 10, 17 and 18 into Exento and Gravado against one exemption cap, and prices 11 as
    ''' fully taxable. Each concept's exempt part is half its Total, limited to what earlier
    ''' concepts left of the cap. When SueldoDiario is at or below SalarioMinimoDf, the whole Total
    ''' is exempt instead. Taxable parts are added to PGR1, so running this twice without resetting
    ''' PGR1 adds them twice. mPERIODO and mCONCEPTOSHrs are not read.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TrabPago As CLS_TRABAJADOR = mTRABAJADOR
                ' Only 10, 11 and EX10 are zeroed at entry; 17, 18, EX17 and EX18 keep whatever
                ' Total they already hold until their own block rewrites them.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' Factor doubles the exemption cap once concept 10's Cap1 reaches 9: Cap1 = 8
                ' gives 1, Cap1 = 9 gives 2. The same Factor, taken from concept 10, also scales
                ' the caps of 17 and 18.
                Dim Factor As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                If .Item("10").Capturado Then
                    ' Cap1 is read as a count priced from the daily wage and Cap2 as a direct
                    ' amount, so exactly one of them must be nonzero. If both are nonzero or both
                    ' are zero, Total stays 0 from the reset above. Example: SueldoDiario 400 and
                    ' Cap1 6 give 400 / 8 × 2 × 6 = 600.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = (TrabPago.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' The cap on the exempt amount is the daily base (UMA_Diario when Exento_UMA
                    ' is set, else SalarioMinimoDf) times 5 times Factor. Example: base 100 and
                    ' Factor 1 give 500.
                    Dim MUexento As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * Factor

                    ' At or below SalarioMinimoDf the whole Total is exempt and Gravado is 0. No
                    ' cap comparison is made and nothing is added to PGR1.
                    If TrabPago.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half the Total is exempt, up to the cap. Example: Total 600
                        ' with cap 500 gives a half of 300 ≤ 500, so EX10 = Exento = 300, Gravado
                        ' 300 and PGR1 grows by 300. With Total 1400 the half, 700, exceeds 500,
                        ' so Exento is 500 and Gravado 900.
                        If (.Item("10").Total / 2) <= MUexento Then
                            .Item("EX10").Total = (.Item("10").Total / 2)
                            .Item("PGR1").Total += (.Item("10").Total / 2)
                            .Item("10").Exento = (.Item("10").Total / 2)
                            .Item("10").Gravado = (.Item("10").Total) - .Item("10").Exento
                        Else
                            .Item("EX10").Total = MUexento
                            .Item("PGR1").Total += (.Item("10").Total - MUexento)
                            .Item("10").Exento = MUexento
                            .Item("10").Gravado = (.Item("10").Total) - .Item("10").Exento
                        End If
                    End If
                End If

                '11
                If .Item("11").Capturado Then
                    ' Concept 11 is priced at three times the hourly rate with no exemption, so
                    ' its whole Total goes to Gravado and PGR1; Cap2 is not consulted. Example:
                    ' SueldoDiario 400 and Cap1 2 give 400 / 8 × 3 × 2 = 300.
                    .Item("11").Total = (TrabPago.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                '17
                If .Item("17").Capturado Then
                    ' Here Cap1 is priced at twice the full SueldoDiario, not at an hourly rate.
                    ' If Cap1 and Cap2 are both nonzero or both zero, Total keeps its value from
                    ' entry, because 17 is not reset.
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = (TrabPago.SueldoDiario) * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    ' Same cap formula as concept 10, but using 17's own Exento_UMA flag together
                    ' with concept 10's Factor.
                    Dim MUexento As Double = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * Factor

                    If TrabPago.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The cap is shared, so what EX10 already used is counted first. Example:
                        ' cap 500, EX10 300 and Total 600 give 300 + 300 > 500. So EX17 = Exento =
                        ' 200, Gravado is 400, and PGR1 grows by 400.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= MUexento Then
                            .Item("EX17").Total = (.Item("17").Total / 2)
                            .Item("PGR1").Total += (.Item("17").Total / 2)
                            .Item("17").Exento = (.Item("17").Total / 2)
                            .Item("17").Gravado = (.Item("17").Total) - .Item("17").Exento
                        Else
                            .Item("EX17").Total = MUexento - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = MUexento - .Item("EX10").Total
                            .Item("17").Gravado = (.Item("17").Total) - .Item("17").Exento
                        End If
                    End If
                End If
                '18
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = (TrabPago.SueldoDiario) * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    Dim MUexento As Double = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * Factor

                    If TrabPago.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                    Else
                        ' Concept 18 gets only what is left of the cap after EX10 and EX17.
                        ' Example: cap 500, EX10 300, EX17 200 and Total 400 leave nothing, so
                        ' EX18 = Exento = 0, Gravado 400, and PGR1 grows by 400.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= MUexento Then
                            .Item("EX18").Total = (.Item("18").Total / 2)
                            .Item("PGR1").Total += (.Item("18").Total / 2)
                            .Item("18").Exento = (.Item("18").Total / 2)
                            .Item("18").Gravado = (.Item("18").Total) - .Item("18").Exento
                        Else
                            .Item("EX18").Total = MUexento - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = MUexento - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = (.Item("18").Total) - .Item("18").Exento
                        End If
                        ' EX18 is floored at zero when the earlier exemptions leave nothing of the
                        ' cap.
                        If .Item("EX18").Total <= 0 Then .Item("EX18").Total = 0
                    End If
                End If
            End With
        Catch var_err As Exception
            ' Any exception shows a message and returns. Totals written before the failure stay in
            ' the collection, and the calling sequence carries on.
            MessageBox.Show("HORAS_EXTRAS_() : " & var_err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices concept 20A and adds its full amount to PGR1 as taxable. When captured, Cap1 is a day
    ''' count priced at SueldoDiario, else Cap2 is an amount, else the Total is 0. Otherwise the
    ''' yearly PrestacionVacaciones is prorated over the days from the last anniversary of
    ''' FechaIngreso to FechaBaja. The outer With blocks on mFINIQUITO and mTRABAJADOR are shadowed
    ''' by the innermost one, so every leading-dot member refers to mCONCEPTOS.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        With mFINIQUITO
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim I As Date
                    Try
                        If .Item("20A").Capturado Then
                            If .Item("20A").Cap1 <> 0 Then
                                .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                            ElseIf .Item("20A").Cap2 <> 0 Then
                                .Item("20A").Total = .Item("20A").Cap2
                            Else
                                .Item("20A").Total = 0
                            End If
                            .Item("PGR1").Total += .Item("20A").Total
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                        Else
                            ' fnUltimoAniversario supplies an anniversary of the hire date. A
                            ' start later than the termination date is pulled back one year before
                            ' counting.
                            I = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                            If mFINIQUITO.FechaBaja < I Then
                                I = DateAdd(DateInterval.Year, -1, I)
                            End If
                            ' The count is inclusive: a start on the termination day itself gives
                            ' K = 1.
                            Dim K As Integer = DateDiff(DateInterval.Day, I, mFINIQUITO.FechaBaja) + 1   'Dias Vacacionales

                            ' Example: PrestacionVacaciones 12 and K = 100 give 12 / 365 × 100 ≈
                            ' 3.29 days. At SueldoDiario 300 that is about 986.30. The fractional
                            ' day count is kept in Cap1.
                            Dim DiasVacPro As Double = (mTRABAJADOR.PrestacionVacaciones / 365) * K
                            Dim ImporteVac As Double = DiasVacPro * mTRABAJADOR.SueldoDiario
                            Dim PrimaVacPro As Double = .Item("20A").Total * (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                            .Item("20A").Cap1 = DiasVacPro
                            .Item("20A").Total = ImporteVac
                            .Item("PGR1").Total += ImporteVac
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                        End If
                    Catch var_err As Exception
                        MessageBox.Show("p_20A_VacacionesProporcion : " & var_err.Message)
                    End Try
                End With
            End With
        End With
    End Function
    ''' <summary>
    ''' Pays concept 20B as pending vacation days times SueldoDiario, all of it Gravado. Captured
    ''' input supplies the days in Cap1. Otherwise, when PagaVac is "SI", the first
    ''' gdtVACACIONESSALDOS row for the worker's key supplies SALDO, PRESTACION and DURACION. Unlike
    ''' 20A, nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mFINIQUITO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim DiasPendVal As Integer = 0
                        Dim NUC As Integer = 0
                        Dim Exc As Integer = 0
                        Dim DiasPag() As DataRow
                        ' On the captured path NUC and Exc stay 0, so the writes below clear Cap2
                        ' and Cap3.
                        If .Item("20B").Capturado Then
                            DiasPendVal = .Item("20B").Cap1
                        Else
                            ' Si esta capturado 0, entonces buscar en tabla de saldos. 
                            If mFINIQUITO.PagaVac = "SI" Then
                                DiasPag = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
                                ' If no row matches, or PagaVac is not "SI", all three counts stay
                                ' 0 and Total becomes 0.
                                If DiasPag.Length > 0 Then
                                    DiasPendVal = DiasPag(0).Item("SALDO")
                                    NUC = DiasPag(0).Item("PRESTACION")
                                    Exc = DiasPag(0).Item("DURACION")
                                    .Item("20B").Cap1 = DiasPendVal
                                    .Item("20B").Cap2 = NUC
                                    .Item("20B").Cap3 = Exc
                                End If
                            End If
                        End If
                        ' These writes run on every path, so Cap1 to Cap3 end up holding exactly
                        ' the values that Total was built from.
                        .Item("20B").Cap1 = DiasPendVal
                        .Item("20B").Cap2 = NUC
                        .Item("20B").Cap3 = Exc
                        .Item("20B").Total = DiasPendVal * mTRABAJADOR.SueldoDiario
                        .Item("20B").Exento = 0
                        .Item("20B").Gravado = .Item("20B").Total
                    End With
                End With
            End With
        Catch var_err As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & var_err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Hands concept 21 to one of two routines: the captured one or the proportional one. On every
    ''' captured run Cap2 is overwritten with 25 before the call, whatever was entered.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21").Capturado Then
                    .Item("21").Cap2 = 25
                    Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With
        Catch var_err As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & var_err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 30 and its exempt share. Captured input takes Cap1 as an amount (not days),
    ''' else Cap2, else 0. Otherwise PrestacionAguinaldo is prorated over the days from the start of
    ''' the termination year (or the later hire date) to FechaBaja, less recorded absences. The
    ''' exemption uses what remains of the annual allowance after this year's accumulated EX30. PGR1
    ''' is not updated here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim TrabPago As CLS_TRABAJADOR = mTRABAJADOR
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' The year start comes from the termination date's year. It is then moved to
                    ' FechaIngreso when the employee joined later that year.
                    Dim FechaIniAnio As Date = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                    Dim Faltas As Integer = 0
                    If mFINIQUITO.FechaIngreso > FechaIniAnio Then FechaIniAnio = mFINIQUITO.FechaIngreso
                    Dim ftAusentismos As DataTable = TrabPago.GetAusentismos
                    If Not ftAusentismos Is Nothing Then
                        ' Each matching absence row counts as one day, so two rows for the same
                        ' date subtract two days. Inside # literals a DataTable expression reads
                        ' dates month-first, which the MM/dd/yyyy format supplies.
                        Dim FiltroAus As String = "(fecha_ausentismo>=#" & Format(FechaIniAnio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        Faltas = ftAusentismos.Select(FiltroAus).Length
                    End If
                    ' Example: 180 inclusive days with 5 matching absences give 175 days.
                    ' PrestacionAguinaldo 15 then gives 15 / 365 × 175 ≈ 7.19 days, about 2157.53
                    ' at SueldoDiario 300. Cap1 keeps the day equivalent and Cap3 the days
                    ' counted.
                    Dim DiasLab As Integer = DateDiff(DateInterval.Day, FechaIniAnio, mFINIQUITO.FechaBaja) + 1 - Faltas
                    Dim DiasAgui As Double = TrabPago.PrestacionAguinaldo / 365
                    Dim DiasPagados As Integer = DiasLab
                    Dim ImporteAgui As Double = DiasAgui * DiasPagados * TrabPago.SueldoDiario
                    .Item("30").Cap1 = DiasAgui * DiasPagados
                    .Item("30").Cap3 = DiasPagados
                    .Item("30").Total = ImporteAgui
                End If
                ' The allowance is 30 times the daily base, less this year's accumulated EX30,
                ' floored at 0. Example: base 100 gives 3000; with 1000 already accumulated, 2000
                ' remains. A Total of 2157.53 then becomes Exento 2000 and Gravado 157.53.
                Dim UMA As Double = IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                UMA = UMA - mANUALES("EX30").AcumuladoAnual
                UMA = IIf(UMA < 0, 0, UMA)

                ' After the floor UMA cannot be negative, so the three branches cover every case.
                ' UMA = 0 makes the whole Total taxable.
                If .Item("30").Total > UMA And UMA > 0 Then
                    .Item("EX30").Total = UMA
                    .Item("30").Exento = UMA
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total <= UMA And UMA > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf UMA = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch var_err As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & var_err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 32. Captured input uses Cap1 days priced at SueldoDiario, else Cap2, else
    ''' Cap3 as amounts, else 0. Otherwise the first nonzero of AntiguedadMonto, IndemnizacionMeses,
    ''' IndeminizacionDias and AntiguedadDias sets both the day count in Cap1 and the Total. With
    ''' all four zero, Cap1 and Total keep their previous values. No Exento/Gravado split is made
    ''' here.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")
                If .Capturado Then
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
                    ' ClaveFiniquito "F05" switches the daily rate to SueldoIntegrado; any other
                    ' key uses SueldoDiario.
                    Dim SDTrab As Double = IIf(mFINIQUITO.ClaveFiniquito = "F05", mTRABAJADOR.SueldoIntegrado, mTRABAJADOR.SueldoDiario)

                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' A fixed amount is converted back into days for Cap1. Example:
                        ' AntiguedadMonto 15000 at SDTrab 500 gives Cap1 30.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / SDTrab
                        .Total = mFINIQUITO.AntiguedadMonto
                    Else
                        If mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Each month counts as 30 days. Example: 3 months at SDTrab 500 give
                            ' Cap1 90 and Total 45000.
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * SDTrab
                        Else
                            If mFINIQUITO.IndeminizacionDias <> 0 Then
                                .Cap1 = mFINIQUITO.IndeminizacionDias
                                .Total = mFINIQUITO.IndeminizacionDias * SDTrab
                            ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                                .Cap1 = mFINIQUITO.AntiguedadDias
                                .Total = mFINIQUITO.AntiguedadDias * SDTrab
                            End If
                        End If
                    End If
                End If
            End With
        Catch var_err As Exception
            MessageBox.Show("p_32_Indemnizacion : " & var_err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 32A; the captured path matches concept 32. Otherwise Cap1 = AntiguedadDias
    ''' / 365 × Antiguedad × 365, which reduces to AntiguedadDias × Antiguedad up to floating-point
    ''' rounding. Total is that many days at the same SDTrab choice as concept 32. Example:
    ''' AntiguedadDias 20, Antiguedad 4 and SDTrab 500 give Cap1 80 and Total 40000.
    ''' </summary>
    Public Function p_32A_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32A")
                Dim DivMedio As Double = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If .Capturado Then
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
                    Dim SDTrab As Double = IIf(mFINIQUITO.ClaveFiniquito = "F05", mTRABAJADOR.SueldoIntegrado, mTRABAJADOR.SueldoDiario)
                    mCONCEPTOS("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = SDTrab * mCONCEPTOS("32A").Cap1
                End If
            End With
        Catch var_err As Exception
            MessageBox.Show("p_32A_Indemnizacion : " & var_err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 33 with the daily wage capped at twice the base (UMA_Diario when AplicaUma
    ''' is "SI", else SalarioMinimoDf). Captured Cap1 is a day count priced at the capped wage, else
    ''' Cap2 is an amount, else 0. Otherwise Total is capped wage × PrimaAntiguedad × Antiguedad,
    ''' with the two factors kept in Cap1 and Cap3. Example: base 100 and SueldoDiario 350 (above
    ''' 200) use 200; PrimaAntiguedad 12 and Antiguedad 5 then give 12000.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim Div2SM As Double = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS
                If .Item("33").Capturado Then
                    If .Item("33").Cap1 <> 0 Then
                        ' The comparison is strict, but at exactly twice the base both branches
                        ' give the same amount.
                        If mTRABAJADOR.SueldoDiario > Div2SM * 2 Then
                            .Item("33").Total = .Item("33").Cap1 * (Div2SM * 2)
                        Else
                            .Item("33").Total = .Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf .Item("33").Cap2 <> 0 Then
                        .Item("33").Total = .Item("33").Cap2
                    Else
                        .Item("33").Total = 0
                    End If
                Else
                    If mTRABAJADOR.SueldoDiario > Div2SM * 2 Then
                        .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Item("33").Cap3 = mTRABAJADOR.Antiguedad
                        .Item("33").Total = (Div2SM * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    Else
                        .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Item("33").Cap3 = mTRABAJADOR.Antiguedad
                        .Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    End If
                End If
            End With
        Catch var_err As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & var_err.Message)
        End Try
    End Function

#Region " LIQUIDACION "
    ''' <summary>
    ''' Computes concept 44 as fully exempt and sets EX44 to its exempt amount. Captured input takes
    ''' the first nonzero of Cap1, Cap2 and Cap3. Otherwise it loads the 54 balance from mSALDOS and
    ''' adds concept 42's current Total, so p_42_FondoAhorro must run first. EX44 is assigned here,
    ''' not accumulated, so this step must come before p_44A, which adds to it.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    '42 
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch var_err As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & var_err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Does for 44A what p_44 does for 44, but reads the 54A balance, also adds concept 42's Total,
    ''' and adds its exempt amount to EX44. After both steps EX44 holds the sum of the two. Example:
    ''' balances of 3000 each and 42 Total 200 give 44 = 3200, 44A = 3200 and EX44 = 6400.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    '42 
                    If mSALDOS("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With
        Catch var_err As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & var_err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45, copies it into 49 and splits it against an exemption cap. It acts only
    ''' when DVIG is positive or 45 is captured. A nonzero amount comes only from a month-end period
    ''' or a captured value. The uncaptured amount is day-based when TipoTrabajador starts with "S",
    ''' otherwise a percentage of 01, 05 and 20; both include this month's accumulations. The exempt
    ''' part feeds EX49 and EXEN, the rest PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TrabPago As CLS_TRABAJADORc
        Try
            Dim Periodo As CLS_PERIODO = mPERIODO
            TrabPago = mTRABAJADOR
            With mCONCEPTOS
                If .Item("DVIG").Total > 0 Or .Item("45").Capturado Then
                    Dim DiasUC As Integer = .Item("DVIG").Total + .Item("DVAC").Total
                    Dim DiasUA As Integer = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual
                    Dim PercUC As Double = .Item("01").Total + .Item("05").Total + .Item("20").Total
                    Dim PercUA As Double = mANUALES("01").AcumuladoMensual + mANUALES("05").AcumuladoMensual + mANUALES("20").AcumuladoMensual
                    ' When the hire date falls inside the period, this month's earlier
                    ' accumulations are ignored and only the current period counts.
                    If TrabPago.FechaIngreso >= Periodo.FechaInicial And TrabPago.FechaIngreso <= Periodo.FechaFinal Then
                        DiasUA = 0
                        PercUA = 0
                    End If
                    '***   caula el monto max exento
                    Dim Div2SM As Double = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The cap is 15.2 times the daily base, rounded to whole units with
                    ' Math.Round's default round-half-to-even. Example: base 100 gives 1520.
                    Dim SM As Double = Div2SM * 15.2
                    SM = Math.Round(SM, 0)

                    Dim ValesDesp As Double = 0
                    Dim Porcentaje As Double
                    ' Outside a month-end period, an uncaptured concept leaves ValesDesp at 0. In
                    ' that case 45 and 49 are written as 0 and nothing is exempted.
                    If Periodo.IsMesFin Or .Item("45").Capturado Then

                        If .Item("45").Capturado Then
                            If .Item("45").Cap1 <> 0 Then
                                ValesDesp = .Item("45").Cap1
                            Else
                                ValesDesp = 0
                            End If
                        Else
                            If Mid(TrabPago.TipoTrabajador.Trim, 1, 1) = "S" Then
                                Porcentaje = gPARAMS02.ValesDespensaSp
                                ' Example: base 100 and 30 combined days give 100 × 10 / 30 × 30 =
                                ' 1000.
                                ValesDesp = Div2SM * 10 / 30 * (DiasUC + DiasUA)
                            Else
                                Porcentaje = gPARAMS02.ValesDespensaCp
                                ' Example: combined perceptions of 20000 and a Porcentaje of 0.1
                                ' give 2000. With base 100 the cap below cuts this to 1520.
                                ValesDesp = (PercUC + PercUA) * Porcentaje
                            End If
                            If ValesDesp > SM Then ValesDesp = SM
                            ' Fractions above .5 round up and fractions of .5 or less round down,
                            ' so 123.5 becomes 123 and 123.51 becomes 124.
                            If ValesDesp - CDbl(Decimal.Truncate(CDec(ValesDesp))) > 0.5 Then
                                ValesDesp = CDbl(Decimal.Truncate(CDec(ValesDesp)) + 1)
                            Else
                                ValesDesp = CDbl(Decimal.Truncate(CDec(ValesDesp)))
                            End If
                        End If
                    End If
                    .Item("45").Total = ValesDesp
                    ' A captured amount skips the cap and rounding above, so it is limited only
                    ' here. Example: captured Cap1 3000 with cap 1520 gives Exento 1520 and adds
                    ' 1480 to PGR1.
                    Dim MontoEx As Double = IIf(.Item("45").Total <= SM, .Item("45").Total, SM)
                    .Item("EX49").Total = MontoEx
                    .Item("EXEN").Total += .Item("EX49").Total
                    .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total
                    .Item("49").Total = .Item("45").Total
                    .Item("49").Exento = MontoEx
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                End If
            End With
        Catch var_err As Exception
            MessageBox.Show("p_45_ValesDespensa_ (" & TrabPago.Clave.Trim & "): " & var_err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 49Y from the first nonzero captured value, or from the 64 balance in mSALDOS
    ''' when not captured; no exempt split is made.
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
                    ' Without a 64 entry (the savings box balance) in mSALDOS, Total keeps its previous value.
                    If mSALDOS("64") IsNot Nothing Then
                        .Total = mSALDOS("64").Saldo
                    End If
                End If
            End With
        Catch var_err As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & var_err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only captured values set concept 49Z; when it is not captured, its Total is left untouched.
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
        Catch var_err As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & var_err.Message)
        End Try
    End Function

#End Region

#Region " ISR FINIQUITOS "
    ''' <summary>
    ''' Hands the whole tax step to CalculaISRFiniquitoIncisoC, passing AplicaPagoSubs through;
    ''' since the method is Overridable, a subclass can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch var_err As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & var_err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes IMP1, CRED, 51 and 51A from PGR1. With days in the period (DiasUC &gt; 0), PGR1 is
    ''' projected to DiasProyecta days, taxed with the rows that tables 113 and 115 return for that
    ''' amount, and scaled back to DiasUC days. Without days, it taxes this month's accumulated plus
    ''' current PGR1 and subtracts tax already recorded. In a month-end period a negative IMP1 is
    ''' either refunded through 800 or zeroed.
    ''' </summary>
    Public Overridable Function d_51_ISPT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TrabPago As CLS_TRABAJADORc
        Try
            TrabPago = mTRABAJADOR

            With mCONCEPTOS
                Dim Periodo As CLS_PERIODO = mPERIODO
                Dim ConceptosAnuales As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim LimInf As Double, Exc As Double, Imp1_Men As Double, Imp1_Men1 As Double, Cta1_Men As Double, CuotaFija As Double
                Dim DiasProyecta As Double = gPARAMS02.DiasProyecta
                Dim DiasUC As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                Dim DiasUA As Double = ConceptosAnuales("DVIG").AcumuladoMensual + ConceptosAnuales("DVAC").AcumuladoMensual + ConceptosAnuales("DPEND").AcumuladoMensual
                Dim Percepciones As Double
                If DiasUC > 0 Then
                    ' Example: PGR1 3000 over DiasUC 10 with DiasProyecta 30.4 projects to 9120.
                    Percepciones = (.Item("PGR1").Total / DiasUC * DiasProyecta) 'proyeccion percepcion
                Else
                    Percepciones = (ConceptosAnuales("PGR1").AcumuladoMensual + .Item("PGR1").Total)
                End If
                Dim LiEx As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Percepciones)
                Dim LiNoEx As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Percepciones)
                Dim CRED As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Percepciones)
                LimInf = (LiEx.LimiteInferior) 'Limite Inferior
                CuotaFija = (LiEx.CuotaFija) 'Couta Fija
                Exc = LiEx.Excedente / 100

                'ISR
                Imp1_Men = ((Percepciones - LimInf) * Exc) + CuotaFija
                If DiasUC > 0 Then
                    .Item("IMP1").Total = ((Imp1_Men / DiasProyecta) * DiasUC)
                Else
                    ' Tax already recorded this month is subtracted, so only the difference is
                    ' charged here. If more was recorded than is now due, IMP1 comes out negative,
                    ' which the month-end block handles.
                    .Item("IMP1").Total = (Imp1_Men - ConceptosAnuales("IMP1").AcumuladoMensual)
                End If
                .Item("SUBS").Total = (0)

                'CREDITO AL SALARIO
                Imp1_Men1 = (CRED.CuotaFija)
                If DiasUC > 0 Then
                    ' The credit comes from table 115's CuotaFija and is prorated the same way as
                    ' IMP1.
                    .Item("CRED").Total = ((Imp1_Men1) / DiasProyecta * DiasUC)
                Else
                    .Item("CRED").Total = Imp1_Men1 - ConceptosAnuales("CRED").AcumuladoMensual
                End If

                'CAUSADO DEL I.S.R
                Cta1_Men = (.Item("IMP1").Total - .Item("CRED").Total)

                ' A zero or negative net tax goes to 51A. Without period days, 51A is cleared and
                ' CRED is set equal to IMP1 so the two cancel.
                If Cta1_Men > 0 Then
                    .Item("51").Total = Cta1_Men
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = Cta1_Men

                    If DiasUC <= 0 Then
                        .Item("51A").Total = 0
                        .Item("CRED").Total = .Item("IMP1").Total
                    End If
                End If
                'VERIFICAMOS SI ES FINIQUITOS MENOR A UN MES HACEMOS DETALLE DEL CREDITO
                If Periodo.IsMesFin Then

                    ' Proration uses the number of days in FechaInicial's month. The days used are
                    ' the period's plus this month's accumulated DVIG, SEPD, DPEND and DVAC, minus
                    ' DAUS and the absolute DINCAP. The IIf is an absolute value, so a DINCAP
                    ' stored as negative is still subtracted.
                    Dim cnDiasDelMes As Integer = System.DateTime.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))
                    Dim cnDiasUsadosParaCalculoDeISRMensual As Double = 0

                    cnDiasUsadosParaCalculoDeISRMensual += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                    cnDiasUsadosParaCalculoDeISRMensual = cnDiasUsadosParaCalculoDeISRMensual - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))

                    cnDiasUsadosParaCalculoDeISRMensual += ConceptosAnuales("DVIG").AcumuladoMensual + ConceptosAnuales("SEPD").AcumuladoMensual + ConceptosAnuales("DPEND").AcumuladoMensual + ConceptosAnuales("DVAC").AcumuladoMensual
                    cnDiasUsadosParaCalculoDeISRMensual = cnDiasUsadosParaCalculoDeISRMensual - (ConceptosAnuales("DAUS").AcumuladoMensual + IIf(ConceptosAnuales("DINCAP").AcumuladoMensual < 0, ConceptosAnuales("DINCAP").AcumuladoMensual * -1, ConceptosAnuales("DINCAP").AcumuladoMensual))

                    ' Example: CRED 300, a 30-day month and 15 days used give 51A = −(300 / 30 ×
                    ' 15) = −150, while 800 gets the positive size of IMP1. With PERC ≤ 0, IMP1,
                    ' CRED and 800 are zeroed, but 51A keeps its value.
                    If TrabPago.Aplica_Dev_ISR = True And .Item("IMP1").Total < 0 Then
                        .Item("800").Total = .Item("IMP1").Total * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = (.Item("CRED").Total / cnDiasDelMes * cnDiasUsadosParaCalculoDeISRMensual) * -1.0

                        If .Item("PERC").Total <= 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("800").Total = 0
                        End If

                    ElseIf TrabPago.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If
                End If
            End With
        Catch var_err As Exception
            MessageBox.Show("d_51_ISR_FIN_ (" & TrabPago.Clave.Trim & "): " & var_err.Message)
        End Try
    End Function

#End Region

#Region " DESCUENTOS-L-M sumar 54 y 54A "
    ''' <summary>
    ''' Sets deduction 53 from concept 45. A captured nonzero Cap1 overrides both 53 and 45, and a
    ''' captured zero Cap1 leaves both untouched. Otherwise 53 copies the 45 Total, so concept 45
    ''' must be computed first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    If .Item("53").Cap1 <> 0 Then
                        .Item("53").Total = .Item("53").Cap1
                        .Item("45").Total = .Item("53").Cap1
                    End If
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch var_err As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & var_err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured value sets 54B, using the first nonzero of Cap1, Cap2 and Cap3; otherwise
    ''' its Total is left as is.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim AcumAnual As Double = mANUALES("54B").AcumuladoAnual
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
                End If
            End With
        Catch var_err As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & var_err.Message)
        End Try
    End Function
#End Region

#Region "permanentes-M"
    ''' <summary>
    ''' Sets DVIG to Cap1, or to DiasTrabajados minus DVAC, floored at 0. A nonzero Cap1 is used
    ''' even when Capturado is false.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TrabPago As CLS_TRABAJADORc
        Try
            TrabPago = mTRABAJADOR
            With mCONCEPTOS
                Dim DVIG As CLS_CONCEPTO = mCONCEPTOS("DVIG")
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    .Item("DVIG").Total = TrabPago.DiasTrabajados - .Item("DVAC").Total
                End If

                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If

            End With
        Catch var_err As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TrabPago.Clave.Trim & "): " & var_err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as c_DVIG_DiasTrabajados_FIN2, plus a PagoConfianza rule. For worker types other than
    ''' "SA", in a month-end period of at least 15 days, more than 15 worked days are cut to 15
    ''' before DVAC is subtracted. Example with DVAC 3: DiasTrabajados 20 gives 12, and
    ''' DiasTrabajados 10 gives 7. DVAC must already be set when this runs.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TrabPago As CLS_TRABAJADORc
        Try
            TrabPago = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                ElseIf gPARAMS02.PagoConfianza Then
                    If TrabPago.TipoTrabajador.Trim <> "SA" And Periodo.IsMesFin = True Then
                        If Periodo.Dias >= 15 And TrabPago.DiasTrabajados > 15 Then
                            .Item("DVIG").Total = 15 - .Item("DVAC").Total
                        Else
                            .Item("DVIG").Total = TrabPago.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = TrabPago.DiasTrabajados - .Item("DVAC").Total
                    End If
                Else
                    .Item("DVIG").Total = TrabPago.DiasTrabajados - .Item("DVAC").Total
                End If

                ' Floors DVIG at 0 when DVAC exceeds the worked days.
                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If

            End With

        Catch var_err As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TrabPago.Clave.Trim & "): " & var_err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence days into DAUS and subtracts them from DVIG's current Total; captured input
    ''' sets DAUS from Cap1 and leaves DVIG alone. The window is the period's cut-off dates when
    ''' TipoCorteIncapacidades is "A", else the period dates. When FechaUltimoMov falls inside the
    ''' window, the window starts there instead.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TrabPago As CLS_TRABAJADORc
        Dim ConceptosAnuales As CLS_COLLECTION_CONCEPTOS
        Dim Periodo As CLS_PERIODO
        Try
            TrabPago = mTRABAJADOR
            ConceptosAnuales = mCONCEPTOS
            Periodo = mPERIODO
            With mCONCEPTOS
                .Item("DAUS").Total = 0
                If .Item("DAUS").Capturado Then
                    .Item("DAUS").Total = .Item("DAUS").Cap1
                Else
                    Dim FechaAusIni As Date
                    Dim FechaAusFin As Date
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaAusIni = Periodo.FechaCorteInicial
                        FechaAusFin = Periodo.FechaCorteFinal
                    Else
                        FechaAusIni = Periodo.FechaInicial
                        FechaAusFin = Periodo.FechaFinal
                    End If

                    If TrabPago.FechaUltimoMov >= FechaAusIni And TrabPago.FechaUltimoMov <= FechaAusFin Then
                        FechaAusIni = TrabPago.FechaUltimoMov
                    End If
                    Dim Faltas As Integer = 0
                    Dim ftAusentismos As DataTable = TrabPago.GetAusentismos
                    If Not ftAusentismos Is Nothing Then
                        ' Each matching row counts as one day, and this type list differs from the
                        ' one used for concept 30.
                        Dim FiltroAus As String = "(fecha_ausentismo>=#" & Format(FechaAusIni, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(FechaAusFin, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','O','P','R','S','PE'))"
                        Faltas = ftAusentismos.Select(FiltroAus).Length
                    End If
                    .Item("DAUS").Total = (Faltas)
                    .Item("DVIG").Total -= .Item("DAUS").Total
                    ' When absences outnumber DVIG days, DVIG is left at 0.
                    If .Item("DVIG").Total < 0 Then
                        .Item("DVIG").Total = 0
                    End If
                End If
            End With
        Catch var_err As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & var_err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of type 'I' into DINCAP, using the same window rules as
    ''' c_DAUS_DiasAusentismos_FIN; captured input takes Cap1 directly. Unlike the absence step it
    ''' does not touch DVIG. The IMSS provision and the month-end tax block subtract these days
    ''' themselves.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TrabPago As CLS_TRABAJADORc
        Dim FechaAusIni As Date
        Dim FechaAusFin As Date
        Dim Faltas As Integer = 0
        Try
            TrabPago = mTRABAJADOR

            Dim Periodo As CLS_PERIODO = mPERIODO
            With mCONCEPTOS

                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaAusIni = Periodo.FechaCorteInicial
                        FechaAusFin = Periodo.FechaCorteFinal
                    Else
                        FechaAusIni = Periodo.FechaInicial
                        FechaAusFin = Periodo.FechaFinal
                    End If

                    If TrabPago.FechaUltimoMov >= FechaAusIni And TrabPago.FechaUltimoMov <= FechaAusFin Then
                        FechaAusIni = TrabPago.FechaUltimoMov
                    End If

                    Dim ftAusentismos As DataTable = TrabPago.GetAusentismos
                    If Not ftAusentismos Is Nothing Then
                        Dim FiltroAus As String = "(fecha_ausentismo>=#" & Format(FechaAusIni, "MM/dd/yyyy") & "#)" _
                                                 & " AND (fecha_ausentismo<=#" & Format(FechaAusFin, "MM/dd/yyyy") & "#)" _
                                                 & " AND (tipo_ausentismo IN ('I'))"
                        Faltas = ftAusentismos.Select(FiltroAus).Length
                    End If
                    .Item("DINCAP").Total = Faltas
                End If

            End With
        Catch var_err As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & var_err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rounds net pay (PERC − DEDU) to whole units and books the difference in REDO. REDO is added
    ''' to DEDU, so PERC − DEDU equals the rounded TOTA. Example: 8766.40 gives TOTA 8766 and REDO
    ''' 0.40, while 8766.60 gives 8767 and REDO −0.60. Math.Round rounds halves to even, so 8766.5
    ''' gives 8766.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = (.Item("PERC").Total - .Item("DEDU").Total)
                Dim PesosEnteros As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim PesosRedondeo As Double = .Item("TOTA").Total - PesosEnteros
                PesosRedondeo = Math.Round(PesosRedondeo, 2)
                .Item("REDO").Total = PesosRedondeo
                .Item("TOTA").Total = PesosEnteros
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch var_err As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & var_err.Message)
        End Try
    End Function
#End Region

#Region "c_ EXENTOS_INDEMNIZACION_"
    ''' <summary>
    ''' Delegates to MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_ with the same collection;
    ''' ProcesarCalculoFiniquito calls it right after 32, 32A, 32B and 33.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch var_err As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & var_err.Message)
        End Try
    End Function
#End Region

#Region "Costo Social"
    ''' <summary>
    ''' Computes the employer IMSS provision as eight components summed into PIMSP, two of which are
    ''' also stored in PROIV and PROCV. Rates come from the newest dbPORCIMSS row dated no later
    ''' than now, and the worker's RIESGO_TRABAJO rate from gdtREgPATRONALES. Most components use
    ''' DiasUC less DINCAP as their day base, and four of them also remove DAUS. The fixed quota
    ''' uses Periodo.Dias instead.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Periodo As CLS_PERIODO
        Dim Collection As CLS_COLLECTION_CONCEPTOS
        Try
            Periodo = mPERIODO
            Collection = mCONCEPTOS

            Dim DIV2SM As Double = IIf(Collection("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Div25DSM As Double = DIV2SM * 25
            Dim Div3SM As Double = DIV2SM * 3

            'OBTIENE LOS DATOSDE LA TABLA DE PORCENTAJES PATRONALES
            Dim rowCys() As DataRow = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            Dim row As DataRow
            Dim cfp As Double
            Dim cpp As Double
            Dim pdp As Double
            Dim crpp As Double
            Dim ivp As Double
            Dim gyp As Double
            Dim ivst As Double
            Dim RetiroP As Double
            Dim ImsCVP As Double
            Dim InfCVP As Double

            If rowCys.Length > 0 Then
                row = rowCys(0)
                cfp = row("cfp")
                cpp = row("cpp")
                pdp = row("pdp")
                crpp = row("crpp")
                ivp = row("ivp")
                gyp = row("guard")
                ivst = row("ivst")
                ' Only retiro, cvp and APINF fall back to 0 on DBNull.
                RetiroP = IIf(Not IsDBNull(row("retiro")), row("retiro"), 0)
                ImsCVP = IIf(Not IsDBNull(row("cvp")), row("cvp"), 0)
                InfCVP = IIf(Not IsDBNull(row("APINF")), row("APINF"), 0)
            End If

            Dim Provision_Cuota_Fija_Patronal As Double
            Dim Provision_Cuota_Variable_Patronal As Double
            Dim DiasUC As Double = Collection.Item("DVIG").Total + Collection.Item("DVAC").Total + Collection.Item("DPEND").Total
            ' Math.Round rounds halves to even, so 2.5 days become 2.
            Dim FaltanRCI As Integer = Math.Round(Collection.Item("DAUS").Total)
            Dim DiasInCap As Integer = Math.Round(Collection.Item("DINCAP").Total)

            Dim Provision_GastosMedicosPensionados_Patronal As Double
            Dim Provision_InvalidezVida_Patronal As Double

            Dim Provision_RiegoTrabajo As Double

            Dim Provision_GuarderiasPrestacionesSocial As Double
            Dim Provision_InvalidezVida_SAR As Double
            Dim Provision_CesantiaVejez_Patronal As Double

            rowCys = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If rowCys.Length > 0 Then
                row = rowCys(0)
                Provision_RiegoTrabajo = row("RIESGO_TRABAJO")
            Else
                Provision_RiegoTrabajo = 0
            End If

            ' Example: base 100, Periodo.Dias 15, 2 incapacity days and cfp 20 give 100 × 13 × 0.2
            ' = 260.
            Provision_Cuota_Fija_Patronal = DIV2SM * (Periodo.Dias - DiasInCap) * (cfp / 100)

            ' Only the part of SueldoIntegrado above three times the base is charged. Example: 450
            ' with base 100 leaves 150 per day.
            If mTRABAJADOR.SueldoIntegrado > Div3SM Then
                Provision_Cuota_Variable_Patronal = ((mTRABAJADOR.SueldoIntegrado - Div3SM) * (DiasUC - DiasInCap) * (cpp / 100))
            Else
                Provision_Cuota_Variable_Patronal = 0
            End If

            Provision_GastosMedicosPensionados_Patronal = (mTRABAJADOR.SueldoIntegrado * (DiasUC - DiasInCap) * (pdp / 100))
            Provision_InvalidezVida_Patronal = (mTRABAJADOR.SueldoIntegrado * (DiasUC - DiasInCap) * (crpp / 100))

            Provision_RiegoTrabajo = (mTRABAJADOR.SueldoIntegrado * (DiasUC - (DiasInCap + FaltanRCI)) * (Provision_RiegoTrabajo / 100))

            ' At or above 25 times the base, the wage is replaced by DIV2SM × ivst, both here and
            ' in the cesantía component below; below that threshold the actual SueldoIntegrado is
            ' used.
            If mTRABAJADOR.SueldoIntegrado >= Div25DSM Then
                Provision_InvalidezVida_SAR = DIV2SM * ivst * (DiasUC - (DiasInCap + FaltanRCI)) * (ivp / 100)
            Else
                Provision_InvalidezVida_SAR = (mTRABAJADOR.SueldoIntegrado * (DiasUC - (DiasInCap + FaltanRCI)) * (ivp / 100))
            End If

            Provision_GuarderiasPrestacionesSocial = (mTRABAJADOR.SueldoIntegrado * (DiasUC - (DiasInCap + FaltanRCI)) * (gyp / 100))

            If mTRABAJADOR.SueldoIntegrado >= Div25DSM Then
                ' la base para calculo provision cesantia patronal
                Provision_CesantiaVejez_Patronal = DIV2SM * ivst * (DiasUC - (DiasInCap + FaltanRCI)) * (ImsCVP / 100)
            Else
                Provision_CesantiaVejez_Patronal = (mTRABAJADOR.SueldoIntegrado * (DiasUC - (DiasInCap + FaltanRCI)) * (ImsCVP / 100))
            End If
            Collection.Item("PROIV").Total = Provision_InvalidezVida_SAR
            Collection.Item("PROCV").Total = Provision_CesantiaVejez_Patronal
            Collection.Item("PIMSP").Total = (Provision_Cuota_Fija_Patronal + Provision_Cuota_Variable_Patronal + Provision_GastosMedicosPensionados_Patronal + Provision_InvalidezVida_Patronal + Provision_RiegoTrabajo + Provision_InvalidezVida_SAR + Provision_GuarderiasPrestacionesSocial + Provision_CesantiaVejez_Patronal)
        Catch var_err As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_FIN_ : " & var_err.Message)
        End Try
    End Function

    ''' <summary>
    ''' PINFP is 5% of SueldoIntegrado over DiasUC less rounded DAUS. Example: 500 × (15 − 1) × 0.05
    ''' = 350. The outer With on mTRABAJADOR is shadowed by the inner one.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DiasUC As Double
            Dim DiasIncapa As Integer
            With mTRABAJADOR
                With mCONCEPTOS
                    DiasUC = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                    DiasIncapa = Math.Round(.Item("DAUS").Total)
                    .Item("PINFP").Total = (mTRABAJADOR.SueldoIntegrado * (DiasUC - DiasIncapa) * 0.05)
                End With
            End With
        Catch var_err As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_FIN_ : " & var_err.Message)
        End Try
    End Function

    ''' <summary>
    ''' SAR is 2% of SueldoIntegrado over the same day base. Example: 500 × (15 − 1) × 0.02 = 140.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim PRO_SAR As Double
                Dim DiasUC As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                Dim DiasIncapa As Integer = Math.Round(.Item("DAUS").Total)
                PRO_SAR = (mTRABAJADOR.SueldoIntegrado * (DiasUC - DiasIncapa) * 0.02)
                .Item("SAR").Total = PRO_SAR
            End With
        Catch var_err As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_FIN_ : " & var_err.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Runs the whole settlement in a fixed order. First come day counts, then perceptions by
    ''' concept code, then PERC, EXEN and PGR1, then balances and deductions. After those run the
    ''' tax steps, IMSS and other deductions, the employer provisions, and finally PERC, DEDU and
    ''' the payment line. Each step reads totals left by earlier ones, so moving a call can change
    ''' results. An exception reaching this block is shown and rethrown.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito( _
                                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)


        Try
            ' Day concepts come first because DVIG, DVAC, DPEND, DAUS and DINCAP feed vales
            ' pricing, the tax proration and the provisions below.
            c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DAUS_DiasAusentismos_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DVIG_DiasTrabajados_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 42 must be computed before 44 and 44A, which add its Total. 44 must precede 44A
            ' because it assigns EX44 and 44A adds to it.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS) '- 49Z
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS) '- 49Y
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            '*-* - ISR ENERO DICIEMBRE - *-*
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Runs after the perception pass, so an uncaptured 53 copies the final 45 total.
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Provisions run after all day counts are settled, because they read DVIG, DVAC,
            ' DPEND, DAUS and DINCAP.
            c_PIMSP_PROVISION_IMSS_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC and DEDU are recomputed after the deductions. For example,
            ' d_53_VALES_DESPENSA_FIN can rewrite the 45 total after the first PERC pass.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch var_err As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & var_err.Message)
            ' Throw without an argument keeps the original stack trace for the caller.
            Throw
        End Try
    End Sub

End Class
