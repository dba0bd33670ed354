' Computes the settlement payroll for one departing worker by filling concept rows in a shared
' CLS_COLLECTION_CONCEPTOS, keyed by codes such as "10", "20A", "30" and "PGR1".
' ProcesarCalculoFiniquito runs the whole sequence. It starts with the day counters, then the
' perception formulas and the savings and voucher liquidations. Next come the running totals, loan
' and deduction balances, one tax variant chosen by gPARAMS02.ISPTProyectaPeriodo, the other
' deductions, the provisions and the closing totals. Later steps read rows written by earlier
' ones: EX10 limits the exempt room of 17 and 18, 20A seeds 21, 44 sets EX44 before 44A adds to
' it, and 45 feeds 53. Several formulas add their non-exempt share into PGR1, PGR2 or PGR3 with
' +=, so a second run of one contributor would count it twice.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.SHARED
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
''' <summary>
''' Settlement-specific formulas built on CLS_ZENRANOR. Every method reads and writes concept
''' rows in mCONCEPTOS by key. Each one catches its own errors, shows them in a message box and
''' returns, so a failing step keeps whatever partial totals it had written and the run goes on.
''' </summary>
Public Class CLS_ZENRANOR_fin
    Inherits CLS_ZENRANOR

    Private OPERACION As String

#Region "METODOS_()"

    ''' <summary>
    ''' Prices the overtime rows 10 (double rate) and 11 (triple rate), and also rows 17 and 18,
    ''' then splits each between Exento and Gravado. Rows 10, 17 and 18 share one exempt ceiling,
    ''' D_Base. Row 17 subtracts what EX10 already used, and row 18 subtracts EX10 and EX17, so
    ''' these blocks must keep this order. The mPERIODO and mCONCEPTOSHrs parameters are not read
    ''' here.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                'Inicializa los totales
                .Item("10").Total = 0
                ' Only rows 10, 11 and EX10 are zeroed. If Cap1 and Cap2 of row 10 are both zero,
                ' or both nonzero, its Total stays 0 from this reset. Rows 17 and 18 keep their
                ' previous Total in the same situation.
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                'H.EXTRAS  0 A 9 = 1 
                'H.EXTRAS 10 A 18 = 2
                Dim Horas As Integer = IIf(.Item("10").Cap1 <= 9, 1, 2)

                ' Horas is 1 when row 10's Cap1 is 9 or less and 2 otherwise. That factor doubles
                ' D_Base for rows 10, 17 and 18 alike, so the ceiling for 17 and 18 also depends
                ' on row 10's hours.
                Dim UMA As Double
                Dim D_Base As Double

                'Proceso Normal
                If .Item("10").Capturado Then
                    ' Cap1 holds hours. The hourly rate is SueldoDiario / 8, paid at double.
                    ' Example: a daily wage of 400 and Cap1 = 6 give 400 / 8 = 50, then 50 × 2 =
                    ' 100, then 100 × 6 = 600.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    End If
                    ' With no hours in Cap1, Cap2 is taken as a ready-made amount.
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    'Sumar Conceptos Exentos
                    UMA = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The exempt ceiling is five times the daily base, per the Horas factor. The
                    ' base is UMA_Diario or SalarioMinimoDf, depending on the row's Exento_UMA
                    ' flag. Example: a base of 100 and Horas = 1 give D_Base = 500.
                    D_Base = UMA * 5 * (Horas)
                    ' A worker whose daily wage does not exceed the base gets the whole amount
                    ' exempt and Gravado = 0. PGR1 is not touched in this branch.
                    If mTRABAJADOR.SueldoDiario <= UMA Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ElseIf (.Item("10").Total / 2) <= D_Base Then
                        ' Half of the total is exempt when that half fits under the ceiling, and
                        ' the other half goes to PGR1. Example: Total 600 gives 300, which is at
                        ' most 500, so EX10 = 300 and 300 is added to PGR1.
                        .Item("EX10").Total = (.Item("10").Total / 2)
                        .Item("PGR1").Total += (.Item("10").Total / 2)
                        .Item("10").Exento = (.Item("10").Total / 2)
                        .Item("10").Gravado = (.Item("10").Total - .Item("10").Exento)
                    Else
                        ' When half exceeds the ceiling, the exempt part is capped at D_Base and
                        ' the rest is taxed. Example: Total 1200 gives a half of 600, which is
                        ' over 500, so Exento = 500 and Gravado = 700 goes into PGR1.
                        .Item("EX10").Total = D_Base
                        .Item("PGR1").Total += (.Item("10").Total - D_Base)
                        .Item("10").Exento = D_Base
                        .Item("10").Gravado = (.Item("10").Total - .Item("10").Exento)
                    End If
                End If

                'Horas extras triples, totalmente gravadas
                If .Item("11").Capturado Then
                    ' Triple-rate hours are priced at three times the hourly rate and are fully
                    ' taxed. Example: a wage of 400 and 2 hours give 400 / 8 × 3 × 2 = 300, and
                    ' all of it is added to PGR1.
                    .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If


                'INICIO HORAS EXTRAS 17
                'Sumar Conceptos Exentos
                If .Item("17").Capturado Then

                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Unlike row 10, Cap1 here is multiplied by the full daily wage rather
                        ' than the hourly rate. Example: 400 × 2 × 1 = 800.
                        .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    ' The base is chosen again from row 17's own Exento_UMA flag. Horas still
                    ' comes from row 10's Cap1.
                    UMA = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    D_Base = UMA * 5 * (Horas)


                    If mTRABAJADOR.SueldoDiario <= UMA Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    ElseIf (.Item("17").Total / 2) + .Item("EX10").Total <= D_Base Then
                        .Item("EX17").Total = (.Item("17").Total / 2)
                        .Item("PGR1").Total += (.Item("17").Total / 2)
                        .Item("17").Exento = (.Item("17").Total / 2)
                        .Item("17").Gravado = (.Item("17").Total - .Item("17").Exento)
                    Else
                        ' Otherwise row 17 gets only the ceiling left over after EX10. Example:
                        ' D_Base 500, EX10 300 and a row 17 Total of 800. The check 400 + 300 =
                        ' 700 exceeds 500, so EX17 = 200, and 800 − 200 = 600 goes to PGR1.
                        .Item("EX17").Total = D_Base - .Item("EX10").Total
                        .Item("PGR1").Total += (.Item("17").Total - (.Item("EX17").Total))
                        .Item("17").Exento = D_Base - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If

                End If
                'FIN DE HORAS EXTRAS 17

                'INICIO DE HORAS EXTRAS 18
                If .Item("18").Capturado Then
                    ' Priced the same way as row 17, with daily wage × 2 per Cap1 unit, or Cap2 as
                    ' a direct amount.
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    UMA = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    D_Base = UMA * 5 * (Horas)

                    If mTRABAJADOR.SueldoDiario <= UMA Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Row 18's half must fit under the ceiling together with both EX10 and
                        ' EX17.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= D_Base Then
                            .Item("EX18").Total = (.Item("18").Total / 2)
                            .Item("PGR1").Total += (.Item("18").Total / 2)
                            .Item("18").Exento = (.Item("18").Total / 2)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                        Else
                            ' Row 18 receives whatever ceiling remains after EX10 and EX17. If
                            ' those two already use it all, this value is zero or negative, and
                            ' Gravado becomes larger than the Total.
                            .Item("EX18").Total = D_Base - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = D_Base - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' Only the EX18 row is lifted to 0.01 when the remainder is zero or
                        ' negative. Row 18's own Exento keeps the value computed above.
                        If .Item("EX18").Total <= 0 Then .Item("EX18").Total = 0.01
                    End If

                End If
                'FIN DE HORAS EXTRAS 18

            End With
        Catch mExcept As Exception
            ' The error is shown and the function returns. Rows already written in this call keep
            ' their values and the settlement run continues.
            MessageBox.Show("HORAS_EXTRAS_() : " & mExcept.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets row 20A by one of three paths: captured amounts, a computed accrual for every
    ''' settlement key except F09, or the F09 table lookup. It then copies the resulting days into
    ''' row 21's Cap1 for p_21_PRIMA_VACACIONAL_FIN_. The mPERIODO parameter is not read.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        With mCONCEPTOS
            Try
                '20A
                If .Item("20A").Capturado Then

                    ' When row 20A is captured, Cap1 holds days paid at the daily wage and Cap2 a
                    ' direct amount. If both are zero, the Total is 0.
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = (.Item("20A").Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Item("20A").Cap2 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap2
                    Else
                        .Item("20A").Total = 0
                    End If

                    'Almacena el concepto en la percepcion gravada del finiquito
                    .Item("PGR1").Total += .Item("20A").Total

                    'Inicializa los exentos
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                ElseIf (mFINIQUITO.ClaveFiniquito.Trim <> "F09") Then
                    ' SaldoDias is the balance returned by GetSaldoDiasVacaciones for the trimmed
                    ' worker key. It is added in full before the proportional part.
                    Dim SaldoDias As Double
                    '20
                    SaldoDias = CLS_TRABAJADORc.GetSaldoDiasVacaciones(mTRABAJADOR.Clave.Trim)

                    Dim FechaAntVacaciones As Date
                    ' The accrual window starts at the date fnUltimoAniversario returns for the
                    ' hire date. If the leave date falls before that date, the start moves back
                    ' one year so the window never begins after FechaBaja.
                    FechaAntVacaciones = fnUltimoAniversario(mTRABAJADOR.FechaIngreso)
                    If mTRABAJADOR.FechaBaja < FechaAntVacaciones Then
                        FechaAntVacaciones = DateAdd(DateInterval.Year, -1, FechaAntVacaciones)
                    End If


                    Dim DiasTrabajados As Integer
                    ' The +1 counts both ends of the window. Example: a window start at day 1 of a
                    ' month and a leave date on day 31 give 30 + 1 = 31 days.
                    DiasTrabajados = DateDiff(DateInterval.Day, FechaAntVacaciones, mTRABAJADOR.FechaBaja) + 1
                    Dim DiasProporcion As Double
                    ' This is the daily accrual rate of the yearly vacation entitlement. Example:
                    ' an entitlement of 12 days gives 12 / 365 ≈ 0.0329. Over 31 days that is ≈
                    ' 1.019 days, plus a balance of 2 gives ≈ 3.019 days, which at a wage of 400
                    ' is ≈ 1207.6.
                    DiasProporcion = (mTRABAJADOR.PrestacionVacaciones / 365)
                    Dim TotalDiasProporcion As Double, TotalVacaciones As Double

                    TotalDiasProporcion = SaldoDias
                    TotalDiasProporcion += (DiasProporcion * DiasTrabajados)

                    TotalVacaciones = TotalDiasProporcion * mTRABAJADOR.SueldoDiario

                    .Item("20A").Cap1 = TotalDiasProporcion
                    .Item("20A").Total = TotalVacaciones

                    'M. Almacena el concepto en la percepcion gravada del finiquito
                    .Item("PGR1").Total += TotalVacaciones

                    'Inicializa los exentos
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                ElseIf (mFINIQUITO.ClaveFiniquito.Trim = "F09") Then
                    '
                    '                   */F09 Renuncia Voluntaria******************************************
                    '
                    Dim DiasTrabajados As Integer
                    ' The F09 path converts the employment span into completed years by integer
                    ' division. Example: 800 days gives 800 \ 365 = 2.
                    DiasTrabajados = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    DiasTrabajados = DiasTrabajados \ 365

                    ' DiasTrabajados is already an Integer, so the truncation leaves its value
                    ' unchanged.
                    DiasTrabajados = Convert.ToInt32(Decimal.Truncate(DiasTrabajados))

                    ' A span shorter than one year is treated as one year, so the lookup always
                    ' receives at least 1.
                    DiasTrabajados = IIf(DiasTrabajados <= 0, 1, DiasTrabajados)

                    Dim AccumVacaciones As Double = 0
                    Dim Dt_F As DataTable
                    ' FactoresDiferentes is queried by company key, the fixed codes "SAE" and
                    ' "SA", and the year count. VACACIONES_DIF from the first row gives the days,
                    ' and a database null counts as 0. A returned table with no rows makes Rows(0)
                    ' throw, which ends in the message box below.
                    Dt_F = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DiasTrabajados)

                    If Dt_F IsNot Nothing Then
                        Dim dr_F As DataRow
                        dr_F = Dt_F.Rows(0)
                        AccumVacaciones = IIf(Not IsDBNull(dr_F("VACACIONES_DIF")), dr_F("VACACIONES_DIF"), 0)
                    End If


                    ' On the F09 path the Total is not added to PGR1, unlike the captured and
                    ' computed paths.
                    .Item("20A").Cap1 = AccumVacaciones
                    .Item("20A").Total = (AccumVacaciones * mTRABAJADOR.SueldoDiario)


                    'Inicializa los exentos
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento


                End If


                ' Row 21 is seeded only if it has no Cap1 and is not captured. Marking it captured
                ' sends p_21_PRIMA_VACACIONAL_FIN_ down its captured branch, so 20A must run
                ' before 21.
                If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If

            Catch mExcept As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " & mExcept.Message)
            End Try

        End With
    End Function
    ''' <summary>
    ''' Chooses between the two inherited vacation-premium routines. A captured row 21, including
    ''' one seeded by p_20A_VacacionesProporcion, first has its Cap2 replaced by the worker's
    ''' f_pvaca value.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21").Capturado Then
                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                    Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With
        Catch mExcept As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & mExcept.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets row 30 from captured values, from a proportional accrual since the start of the leave
    ''' year, or from the F09 table lookup. It then splits the result against an exempt cap of
    ''' thirty times the minimum wage, less what was already exempted this year. The taxed part goes
    ''' to PGR2.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            With mCONCEPTOS

                Dim lngDias As Integer

                'Inicializar el total y las cantidades
                If .Item("30").Capturado Then
                    ' Here Cap1 is taken as an amount, not as days.
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' The accrual runs from the later of January 1 of the leave year and the hire
                    ' date, up to the leave date, minus counted absences.
                    If (mFINIQUITO.ClaveFiniquito.Trim <> "F09") Then
                        'Inicio del periodo los dos serán proporcionales
                        '---Saber cuantos dias tiene de ausentismo FTPRS 
                        Dim dtAusentismos As DataTable, sFilter As String, iTotal As Integer


                        ' The start is January 1 of the year of FechaBaja, not of the machine's
                        ' current year. "01/01" reads the same whether the culture puts day
                        ' or month first. A later hire date moves the start.
                        Dim dtmInicio As Date = CType("01/01/" & mTRABAJADOR.FechaBaja.Year.ToString, Date)
                        ' A worker hired during the leave year accrues only from the hire date.
                        If mTRABAJADOR.FechaIngreso >= dtmInicio Then dtmInicio = mTRABAJADOR.FechaIngreso
                        dtAusentismos = mTRABAJADOR.GetAusentismos
                        If dtAusentismos IsNot Nothing Then
                            ' DataTable filter expressions take date literals between # signs in
                            ' month/day/year form, hence the fixed format. Rows of types F, P, X
                            ' and S inside the window each subtract one day.
                            sFilter = "(fecha_ausentismo>=#" & Format(dtmInicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            ' If GetAusentismos returns Nothing, iTotal keeps its default of 0 and
                            ' no absence is deducted.
                            iTotal = dtAusentismos.Select(sFilter).Length
                        End If

                        'Proporción
                        lngDias = DateDiff(DateInterval.Day, dtmInicio, mTRABAJADOR.FechaBaja)
                        ' Absences are removed before the inclusive +1 is applied.
                        lngDias = lngDias - iTotal
                        ' The +1 makes the count inclusive of both ends. A start after FechaBaja
                        ' yields 0 days. Example: a window of DateDiff 89 with 4 absences gives 89
                        ' − 4 + 1 = 86 days.
                        If mTRABAJADOR.FechaBaja >= dtmInicio Then lngDias = lngDias + 1 Else lngDias = 0


                        Dim fltDiasXDia As Double, lngTotalDias As Integer, FltDiasProporcion As Double
                        ' This is the daily accrual of the yearly entitlement. Example: an
                        ' entitlement of 15 gives 15 / 365 × 86 ≈ 3.534 days, and at a wage of 400
                        ' that is ≈ 1413.7.
                        fltDiasXDia = (mTRABAJADOR.PrestacionAguinaldo / 365)
                        lngTotalDias = lngDias
                        FltDiasProporcion = (fltDiasXDia * lngTotalDias) * mTRABAJADOR.SueldoDiario
                        .Item("30").Cap1 = (fltDiasXDia * lngTotalDias)
                        .Item("30").Total = FltDiasProporcion
                        ' When part of row 30 was already paid this year, only the difference
                        ' remains. Example: 1413.7 − 1000 = 413.7, so Cap1 = 413.7 / 400 ≈ 1.034
                        ' days. If the difference is zero or negative, Cap1 stays 0 and the Total
                        ' keeps that difference.
                        If mANUALES("30").AcumuladoAnual > 0 Then
                            .Item("30").Cap1 = 0
                            .Item("30").Total = FltDiasProporcion - mANUALES("30").AcumuladoAnual
                            If .Item("30").Total > 0 Then
                                .Item("30").Cap1 = .Item("30").Total / mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    ElseIf (mFINIQUITO.ClaveFiniquito.Trim = "F09") Then

                        Dim DiasTrabajados As Integer
                        ' Completed years, with a minimum of one, exactly as in the F09 vacation
                        ' path.
                        DiasTrabajados = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        DiasTrabajados = DiasTrabajados \ 365
                        DiasTrabajados = Convert.ToInt32(Decimal.Truncate(DiasTrabajados))
                        DiasTrabajados = IIf(DiasTrabajados <= 0, 1, DiasTrabajados)



                        ' AccumAguinaldo is an Integer, so a fractional AGUINALDO_DIF value
                        ' becomes a whole number of days when assigned. The vacation path keeps a
                        ' Double.
                        Dim AccumAguinaldo As Integer = 0
                        Dim Dt_F As DataTable
                        Dt_F = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DiasTrabajados)

                        If Dt_F IsNot Nothing Then
                            Dim dr_F As DataRow
                            dr_F = Dt_F.Rows(0)
                            AccumAguinaldo = IIf(Not IsDBNull(dr_F("AGUINALDO_DIF")), dr_F("AGUINALDO_DIF"), 0)
                        End If


                        .Item("30").Cap1 = AccumAguinaldo
                        .Item("30").Total = (AccumAguinaldo * mTRABAJADOR.SueldoDiario)

                    End If 'If (mFINIQUITO.ClaveFiniquito.Trim <> "F09") Then
                End If

                Dim FlImporte As Double
                ' The exempt cap is thirty times GetSalarioMinimo_, minus what EX30 already
                ' accumulated this year, floored at zero. Example: a minimum wage of 100 gives
                ' 3000, and 3000 − 1000 prior gives 2000.
                FlImporte = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30)
                FlImporte = FlImporte - mANUALES("EX30").AcumuladoAnual
                FlImporte = IIf(FlImporte < 0, 0, FlImporte)

                ' The split runs for all three paths. Example: a Total of 2500 exceeds 2000, so
                ' Exento = 2000 and 500 goes to PGR2. When no cap remains, 0.01 is recorded as
                ' exempt instead of 0.
                If .Item("30").Total > FlImporte Then
                    .Item("EX30").Total = IIf(FlImporte <= 0, 0.01, FlImporte)
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = IIf(FlImporte <= 0, 0.01, FlImporte)
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' A total within the cap is fully exempt and adds nothing to PGR2.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With
        Catch mExcept As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & mExcept.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets row 32 only and touches no Exento, Gravado or PGR row. A captured row for any key other
    ''' than F05 uses the first nonzero of Cap1 (days), Cap2 or Cap3. Every other case takes the
    ''' first nonzero settlement field, in the order AntiguedadMonto, IndemnizacionMeses,
    ''' IndeminizacionDias, AntiguedadDias. Key F05 uses Cap3 as the daily rate. If all four fields
    ''' are zero, Total and Cap1 are left as they were. The key is compared here without Trim.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim cp As CLS_CONCEPTO
            cp = mCONCEPTOS.Item("32")
            If cp.Capturado And (mFINIQUITO.ClaveFiniquito <> "F05") Then
                ' Cap1 is days at the daily wage, while Cap2 and Cap3 are direct amounts.
                If cp.Cap1 <> 0 Then
                    cp.Total = cp.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf cp.Cap2 <> 0 Then
                    cp.Total = cp.Cap2
                ElseIf cp.Cap3 <> 0 Then
                    cp.Total = cp.Cap3
                Else
                    cp.Total = 0
                End If
            Else
                If (mFINIQUITO.ClaveFiniquito <> "F05") Then
                    If (mFINIQUITO.AntiguedadMonto <> 0) Then
                        ' Cap1 is derived back as days from the fixed amount. Example: 12000 / 400
                        ' = 30 days.
                        cp.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        cp.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf (mFINIQUITO.IndemnizacionMeses <> 0) Then
                        ' 30 days per month of IndemnizacionMeses. Example: 3 months gives 90
                        ' days, which at a wage of 400 is 36000.
                        cp.Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        cp.Total = ((mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario)
                    ElseIf (mFINIQUITO.IndeminizacionDias <> 0) Then
                        cp.Cap1 = mFINIQUITO.IndeminizacionDias
                        cp.Total = (mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario)
                    ElseIf (mFINIQUITO.AntiguedadDias <> 0) Then
                        cp.Cap1 = mFINIQUITO.AntiguedadDias
                        cp.Total = (mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario)
                    End If
                Else
                    If (mFINIQUITO.AntiguedadMonto <> 0) Then
                        ' For key F05 the daily rate is read from Cap3 rather than from
                        ' SueldoDiario, in every branch below.
                        cp.Cap1 = mFINIQUITO.AntiguedadMonto / cp.Cap3
                        cp.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf (mFINIQUITO.IndemnizacionMeses <> 0) Then
                        cp.Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        cp.Total = ((mFINIQUITO.IndemnizacionMeses * 30) * cp.Cap3)
                    ElseIf (mFINIQUITO.IndeminizacionDias <> 0) Then
                        cp.Cap1 = mFINIQUITO.IndeminizacionDias
                        cp.Total = (mFINIQUITO.IndeminizacionDias * cp.Cap3)
                    ElseIf (mFINIQUITO.AntiguedadDias <> 0) Then
                        cp.Cap1 = mFINIQUITO.AntiguedadDias
                        cp.Total = (mFINIQUITO.AntiguedadDias * cp.Cap3)
                    End If
                End If

            End If

        Catch mExcept As Exception
            MessageBox.Show("p_32_Indemnizacion : " & mExcept.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets row 32A from captured amounts, or as AntiguedadDias per year times the years held in
    ''' Antiguedad at the daily wage. The whole amount is taxed and added to PGR3.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim flImporte As Double
                flImporte = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)


                If mCONCEPTOS.Item("32A").Capturado Then
                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If
                Else
                    ' The /365 and ×365 cancel, so Cap1 equals AntiguedadDias × Antiguedad.
                    ' Example: 20 × 3 = 60 days.
                    mCONCEPTOS.Item("32A").Cap1 = ((mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365))
                    ' Same product priced at the daily wage. Example: 60 days × 400 = 24000.
                    mCONCEPTOS.Item("32A").Total = ((mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365)) * (mTRABAJADOR.Antiguedad * 365))
                End If

                ' PGR3 receives the full Total, whether captured or computed, and Gravado equals
                ' that Total.
                .Item("PGR3").Total += .Item("32A").Total
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = (mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento)

            End With
        Catch mExcept As Exception
            ' The message label names p_32A_GRATIF_RETIRO_FIN_, which is the text that appears in
            ' the message box when this method fails.
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & mExcept.Message)
        End Try
    End Function
    ''' <summary>
    ''' Row 32B is set only when captured, taking Cap1 as the amount. Otherwise its Total is left
    ''' untouched, and no exempt or PGR row changes.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                End If
            End With
        Catch mExcept As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & mExcept.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices row 33 at the daily wage, but never above twice GetSalarioMinimo_ per day. Captured
    ''' Cap1 gives the days. Otherwise PrimaAntiguedad days per year are multiplied by the years in
    ''' Antiguedad. Exento and PGR rows are not set here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim flImporte As Double
            flImporte = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' Example: a minimum of 100 caps the rate at 200, so a worker earning 400 is
                    ' priced at 200 per day. At exactly twice the minimum, both branches yield the
                    ' same figure.
                    If mTRABAJADOR.SueldoDiario > (flImporte * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (flImporte * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (mTRABAJADOR.SueldoDiario)
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                If mTRABAJADOR.SueldoDiario > (flImporte * 2) Then
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    ' Example: 200 × 12 days × 3 years = 7200. Cap1 records the days per year, not
                    ' the total days.
                    mCONCEPTOS.Item("33").Total = (flImporte * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad)
                End If
            End If
        Catch mExcept As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & mExcept.Message)
        End Try
    End Function

#Region "Conceptos Anuales para Ajuste"
    ''' <summary>
    ''' Sets row 44 as fully exempt and assigns EX44 with =, which
    ''' p_44A_LiquidacionFondoAhorroEmpresa then adds to, so 44 must run first. A captured row uses
    ''' its first nonzero Cap. Otherwise saldo "54" plus row 42's Total is used.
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
                    ' Without a "54" saldo, Total and Exento start from whatever the row already
                    ' held before row 42 is added.
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch mExcept As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & mExcept.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirror of row 44 for row 44A, reading saldo "54A". Here EX44 is increased rather than
    ''' assigned, so EX44 ends as the sum of both rows.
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
                    ' The captured branch adds to any Exento the row already carried, instead of
                    ' replacing it.
                    .Exento += .Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If mSALDOS("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If
                    ' Row 42's Total is added here as well as in row 44, so it is counted in both
                    ' rows and twice in EX44.
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With
        Catch mExcept As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & mExcept.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes row 45 from the days the worker was current in the previous and current month,
    ''' times the daily wage and a factor from gPARAMS02. It caps the result at thirty times the
    ''' rounded minimum wage, rounds to whole units, and records the exempt part in EX49, EXEN and
    ''' row 49.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim flDias As Double
                flDias = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)

                flDias += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)

                ' Assigning the Double to an Integer rounds the day count to a whole number before
                ' pricing. flDias itself is still used for the zero test.
                Dim intDias As Integer = flDias
                Dim flimporte As Double
                Dim dblCredimss As Double


                flimporte = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30
                ' Example: a minimum wage of 100 gives a cap of 3000.
                flimporte = Math.Round(flimporte, 0)

                Dim flCantidad As Double = 0

                ' Row 45 is zeroed first, so when flCantidad stays 0 the row ends at 0 and no
                ' exempt rows change.
                .Item("45").Total = 0

                If .Item("45").Capturado Then
                    flCantidad = .Item("45").Cap1
                Else
                    If flDias <> 0 Then
                        Dim flFactor As Double
                        Dim strTrabajador As String = Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1)

                        ' Workers whose TipoTrabajador starts with "S" use ValesDespensaSp, and
                        ' all others use ValesDespensaCp. Example: 400 × 30 days × 0.1 = 1200.
                        If strTrabajador = "S" Then
                            flFactor = gPARAMS02.ValesDespensaSp
                            flCantidad = mTRABAJADOR.SueldoDiario * intDias * flFactor
                        Else
                            flFactor = gPARAMS02.ValesDespensaCp

                            flCantidad = mTRABAJADOR.SueldoDiario * intDias * flFactor
                        End If


                    End If
                End If

                If flCantidad <> 0 Then
                    If flCantidad > flimporte Then
                        flCantidad = flimporte
                    End If


                    ' Only a fraction strictly above 0.5 rounds up. Example: 1234.51 becomes 1235,
                    ' while 1234.5 becomes 1234.
                    If flCantidad - Convert.ToDouble(Decimal.Truncate(flCantidad)) > 0.5 Then
                        flCantidad = Convert.ToDouble(Decimal.Add(Decimal.Truncate(flCantidad), 1))
                    Else
                        flCantidad = Convert.ToDouble(Decimal.Truncate(flCantidad))
                    End If

                    .Item("45").Total = flCantidad

                    ' Because flCantidad was already capped at flimporte, this selects the Total
                    ' itself, and the PGR1 addition below adds nothing.
                    dblCredimss = IIf(.Item("45").Total <= flimporte, .Item("45").Total, flimporte)

                    .Item("EX49").Total = dblCredimss

                    .Item("EXEN").Total += .Item("EX49").Total
                    .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)

                    'Exento
                    .Item("49").Exento = dblCredimss
                    ' Exento and Gravado are written on row 49, whose Total is not set in this
                    ' method.
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                End If

            End With
        Catch mExcept As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & mExcept.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets row 49Y from the first nonzero captured Cap, or else from saldo "64". With neither, the
    ''' Total is left as it was. No exempt or PGR row changes.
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
                    If mSALDOS("64") IsNot Nothing Then
                        .Total = mSALDOS("64").Saldo
                    End If
                End If
            End With
        Catch mExcept As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & mExcept.Message)
        End Try
    End Function
    ''' <summary>
    ''' Row 49Z changes only when captured, using its first nonzero Cap. Otherwise the row is left
    ''' as it was.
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
        Catch mExcept As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & mExcept.Message)
        End Try
    End Function

#End Region
    ''' <summary>
    ''' Computes this period's tax (row 51) as the monthly tax on the taxable base minus what was
    ''' already withheld this month, net of the monthly credit. A net credit is discarded rather
    ''' than paid. Overridable, so a subclass can replace this tax variant.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                'CALCULAR PARA EL MES
                'Remanentes
                Dim RemanentesPeriodo As Integer
                RemanentesPeriodo = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1

                Dim TRI1 As CLS_TABLAS_IMPUESTOS
                Dim TRI2 As CLS_TABLAS_IMPUESTOS
                Dim TRI3 As CLS_TABLAS_IMPUESTOS

                Dim SubtotalGravableMultiplicadora As Double

                'Matutino
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    SubtotalGravableMultiplicadora = .Item("PGR1").Total
                Else
                    SubtotalGravableMultiplicadora = (.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual)
                End If

                'PROYECTADOS
                TRI1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(SubtotalGravableMultiplicadora)
                TRI2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(SubtotalGravableMultiplicadora)
                TRI3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(SubtotalGravableMultiplicadora)

                'PERIODO ACTUAL
                'IMPUESTO
                If .Item("IMP1").Capturado Then
                    .Item("IMP1").Total = .Item("IMP1").Cap1
                Else
                    Dim flLimiteInferior As Double
                    Dim flCuotaFija As Double
                    Dim flExcedente As Double
                    Dim ImpuestoMensual As Double

                    flLimiteInferior = TRI1.LimiteInferior

                    flCuotaFija = TRI1.CuotaFija


                    flExcedente = TRI1.Excedente / 100
                    ' Example: base 10000, lower limit 8000, excess rate 20 and fixed fee 900 give
                    ' 2000 × 0.20 + 900 = 1300. Subtracting 1000 already withheld this month
                    ' leaves 300.
                    ImpuestoMensual = (((SubtotalGravableMultiplicadora - flLimiteInferior) * flExcedente) + (flCuotaFija))


                    .Item("IMP1").Total = (ImpuestoMensual) - mANUALES.Item("IMP1").AcumuladoMensual
                End If

                'CREDITO
                If .Item("CRED").Capturado Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                Else
                    Dim ImpuestoMensual2 As Double
                    ' The credit is the fixed fee of the GetTablaImpuestos115 bracket for the same
                    ' base, minus the credit already recorded this month.
                    ImpuestoMensual2 = (TRI3.CuotaFija)
                    .Item("CRED").Total = (ImpuestoMensual2) - mANUALES.Item("CRED").AcumuladoMensual
                End If

                Dim ImpuestoPeriodo As Double

                'TOTALES MATUTINO
                ImpuestoPeriodo = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total
                mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Total
                mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Total
                'VIGENTE
                If ImpuestoPeriodo > 0 Then
                    .Item("51").Total = ImpuestoPeriodo
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = ImpuestoPeriodo
                End If

                'VIGENTE COMPLETO
                If .Item("51A").Total <> 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = 0
                End If


                If mCONCEPTOS.Item("51").Capturado Then
                    .Item("51").Total = mCONCEPTOS.Item("51").Cap1
                    .Item("51A").Total = 0
                End If

                ' Captured 51A is applied last, so it wins over a captured 51 and zeroes it.
                If mCONCEPTOS.Item("51A").Capturado Then
                    .Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                    .Item("51").Total = 0
                End If

            End With
        Catch mExcept As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & mExcept.Message)
        End Try
    End Function

    ''' <summary>
    ''' Row 53 copies row 45's Total unless captured, so p_45_ValesDespensa_FIN must run first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch mExcept As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & mExcept.Message)
        End Try
    End Function

    ''' <summary>
    ''' Row 54B sums the "54" and "54A" saldos plus twice row 42's Total, minus what 54B already
    ''' accumulated this year. Example: 5000 + 5000 + 2 × 200 − 1000 = 9400.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim CP As CLS_CONCEPTO, ACCUM54 As Double
            ACCUM54 = mANUALES.Item("54B").AcumuladoAnual


            With mCONCEPTOS.Item("54B")
                ' CP refers to the same row the With block addresses, so writing CP.Total sets row
                ' 54B.
                CP = mCONCEPTOS.Item("54B")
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
                    ' Without a "54" saldo nothing is computed and the row keeps its Total. A
                    ' missing "54A" saldo counts as 0.
                    If mSALDOS("54") IsNot Nothing Then
                        CP.Total = mSALDOS("54").Saldo + If(mSALDOS("54A") IsNot Nothing, mSALDOS("54A").Saldo, 0) + (mCONCEPTOS.Item("42").Total * 2) - ACCUM54
                    End If
                End If
            End With
        Catch mExcept As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & mExcept.Message)
        End Try
    End Function

    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("99")

                ' Row 99 changes only when captured. Otherwise its Total is left as it was.
                If .Capturado Then .Total = .Cap1
            End With
        Catch mExcept As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & mExcept.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets worked days in DVIG from Cap1 when given or captured. Otherwise it uses DiasTrabajados
    ''' minus vacation days in DVAC, capped at 15 days before DVAC for non-"SA" workers in a
    ''' month-end period under PagoConfianza. The result never drops below 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    If gPARAMS02.PagoConfianza Then
                        'esto si el pago es de periodos cerrados
                        If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
                            ' Example: a 16-day period, 20 worked days and 3 vacation days give 15
                            ' − 3 = 12. With 14 worked days it would be 14 − 3 = 11 from the else
                            ' branch.
                            If mPERIODO.Dias >= 15 And (mTRABAJADOR.DiasTrabajados > 15) Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total 'Ejemplo si el pago es en esta semana
                        End If
                    Else
                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total 'Pago simanal siempre
                    End If
                End If

                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With
        Catch mExcept As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & mExcept.Message)
        End Try
    End Function
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lngDias As Integer, dtAusentismos As DataTable, sFilter As String
            With mCONCEPTOS

                Dim SemanaPrimerDiaMes As Integer
                Dim AñoPrimerDiaMes As Integer
                ' The month before the cut-off month. A January cut-off yields month 12 of the
                ' previous year.
                SemanaPrimerDiaMes = mPERIODO.FechaCorteFinal.Month.ToString - 1
                AñoPrimerDiaMes = mPERIODO.FechaCorteFinal.Year.ToString
                If SemanaPrimerDiaMes <= 0 Then
                    SemanaPrimerDiaMes = 12
                    AñoPrimerDiaMes = AñoPrimerDiaMes - 1
                End If

                Dim FechaMinimaIncidencia As Date
                FechaMinimaIncidencia = CType("23/" & SemanaPrimerDiaMes & "/" & AñoPrimerDiaMes, Date)

                Dim FechaMaximaIncidencia As Date
                FechaMaximaIncidencia = CType("22/" & mPERIODO.FechaCorteFinal.Month.ToString & "/" & mPERIODO.FechaCorteFinal.Year.ToString, Date)

                dtAusentismos = mTRABAJADOR.GetAusentismos
                If dtAusentismos IsNot Nothing Then
                    ' Only the cut-off dates FechaCorteInicial and FechaCorteFinal bound the
                    ' filter. Each row of type F, I, O, P, R, S or PE counts as one day.
                    sFilter = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                    lngDias = dtAusentismos.Select(sFilter).Length
                End If

                ' lngDias is 0 when no absence table is returned, so DAUS becomes 0.
                .Item("DAUS").Total = 0
                .Item("DAUS").Total = lngDias

                ' Absence days come off the DVIG already set, so this must run after the DVIG
                ' step. The result is floored at 0.
                .Item("DVIG").Total -= .Item("DAUS").Total
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With
        Catch mExcept As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & mExcept.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net pay to whole units and posts the rounding difference to REDO and into DEDU,
    ''' so PERC − DEDU matches the rounded TOTA. Example: 1234.56 rounds to 1235, REDO = −0.44, and
    ''' DEDU drops by 0.44. Math.Round here rounds halves to even, so 1234.5 gives 1234.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                Dim flNoRedondeado As Double
                flNoRedondeado = .Item("TOTA").Total
                flNoRedondeado = Math.Round(flNoRedondeado, 0)

                Dim flRedondeo As Double
                flRedondeo = .Item("TOTA").Total - flNoRedondeado
                flRedondeo = Math.Round(flRedondeo, 2)

                .Item("REDO").Total = flRedondeo
                .Item("TOTA").Total = flNoRedondeado

                .Item("DEDU").Total += .Item("REDO").Total
            End With

        Catch mExcept As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & mExcept.Message)
        End Try

    End Function
    ''' <summary>
    ''' Delegates to EXENTOS_INDEMNIZACION_G_ with the shared rows and shows any error.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Call EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch mExcept As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & mExcept.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Runs the full settlement for one worker in a fixed order, since most steps read rows written
    ''' by earlier ones. Unlike the individual formulas, it re-throws after showing the message, so
    ''' the caller sees any exception that escapes a step.
    ''' </summary>
    Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As lorvavex.espirit.CALCULO.FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)

        Try

            'DIAS DE...
            Call c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Se debe ejecutar despues de c_DVAC_DiasDeVacaciones
            Call c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            'PERFIL DE CONCEPTOS
            Call p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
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

            Call p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'ES UN CONCEPTO UNICO
            Call p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Overtime runs before the totals so its PGR1 share is counted by
            ' c_PGR1_PERCEPCION_GRAVADA_ and the tax step.
            Call p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            Call p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 20A must precede 21 because it may seed row 21's Cap1 and mark it captured.
            Call p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Adds to PGR2 with +=, so the year's earlier rows for 30 and EX30 must already be in
            ' mANUALES.
            Call p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            Call p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)


            ' Runs after rows 32, 32A, 32B and 33 are priced.
            Call c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ' 44 assigns EX44 before 44A adds to it, so swapping these two calls would change
            ' EX44.
            Call p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Call p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' Must precede d_53_VALES_DESPENSA_FIN, which copies row 45.
            Call p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Call p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'DEDUCCION DE SALDOS DE PRESTAMOS
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Loan and deduction balances are applied after the perception totals. LiqPrestamos
            ' and the "F" flag are passed through.
            Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            'DEDUCCIONES
            Select Case gPARAMS02.ISPTProyectaPeriodo
                ' Values 1, 2 and 3 choose the tax variant. Any other value leaves row 51 as the
                ' earlier steps left it.
                Case 1
                    Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 2
                    Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 3
                    Call d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End Select

            Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Call d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            Call d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'CONCEPTO QUE SOLO SE PAGA EN PERIODO NORMAL
            Call d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            'CONCEPTOS INACTIVOS
            Call d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'PROVISIONES
            Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'CONCEPTOS DE CONTROL AUTOMATICOS
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Perceptions are recomputed after every perception-affecting step, then deductions,
            ' then the payment and two-percent rows that depend on both.
            Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch mExcept As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & mExcept.Message)
            ' Re-throws the original exception so the caller can stop or record the failure.
            Throw
        End Try

    End Sub


End Class ' CLS_ZENRANOR_fin
