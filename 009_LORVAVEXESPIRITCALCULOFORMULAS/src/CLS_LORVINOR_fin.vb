' Computes the amounts of an employee's termination settlement and writes each one into a concept
' collection keyed by code, where each result has a Total and, for most earnings, an exempt part
' and a taxed part. ProcesarCalculoFiniquito runs the calculation in one fixed sequence: absence
' and day counts, then earnings, indemnity exemptions, savings payouts, the sums, tax chosen by a
' parameter, the other deductions, provisions and final totals. It mixes the formulas defined here
' with other payroll routines. The collection is the only state the steps share, so later formulas
' read totals that earlier ones wrote. For example, the savings payouts read concept 42 and the
' tax step reads PGR1. A concept flagged Capturado usually takes its amount from the entered Cap1,
' Cap2 or Cap3 instead of the formula, and each formula here traps its own exceptions in a message
' box, so the sequence carries on with whatever values were already set.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.HORAS_DOMINICALES
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
''' <summary>
''' Settlement formulas built on CLS_LORVINOR. Every method reads and writes concept entries by
''' code. Several add into the PGR1, PGR2, PGR3, EXEN and EX44 accumulators with +=, so each
''' must run once per calculation and in the order set by ProcesarCalculoFiniquito.
''' </summary>
Public Class CLS_LORVINOR_fin
    Inherits CLS_LORVINOR

    Dim OPERACION As String

#Region "REFERENCIA AL MENU DE FORMULAS"
    ''' <summary>
    ''' Splits overtime into exempt and taxed parts. Concept 10 is paid at double the hourly rate,
    ''' 11 at triple, and 17 and 18 in whole days at double the daily wage. Entries 10, 17 and 18
    ''' share one exempt cap in that order: 17 may use only what EX10 left, and 18 only what EX10
    ''' and EX17 left. Every taxed part is added into PGR1. The period and overtime collection
    ''' parameters are not read here.
    ''' </summary>
    Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Only 10, 11 and EX10 are cleared. 17, 18, EX17 and EX18 keep earlier values
                ' unless their blocks run, and EX10 must start at zero because the 17 and 18
                ' blocks subtract it.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' X doubles the exempt cap when the captured hours of 10 are 9 or more. For
                ' example, Cap1 = 6 gives X = 1 and Cap1 = 12 gives X = 2. Blocks 17 and 18 reuse
                ' this same X.
                Dim X As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                If (.Item("10").Capturado = True) Then
                    ' Cap1 holds hours, valued at the daily wage over 8 hours, times 2. With a
                    ' wage of 400 the hourly rate is 50, double is 100, and 6 hours give 600. If
                    ' Cap1 and Cap2 are both set, or both zero, Total stays at the 0 set above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = ((mTRABAJADOR.SueldoDiario / 8) * 2) * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' The base is the daily UMA when the concept's Exento_UMA flag is set,
                    ' otherwise the minimum wage. The cap is 5 times the base times X, so a base
                    ' of 100 with X = 1 gives 500.
                    Dim uma_qty As Double = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim Smin12 As Double = uma_qty * 5 * X  'Salario mínimo

                    ' A worker whose daily wage does not exceed the base gets the whole amount
                    ' exempt, so Gravado becomes 0 and nothing goes into PGR1.
                    If mTRABAJADOR.SueldoDiario <= uma_qty Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half the amount is exempt, up to the cap. With Total 600 and
                        ' cap 500, the half is 300, which is within the cap, so EX10 = 300 and
                        ' PGR1 gains 300. With Total 1200, the half is 600, which exceeds the cap,
                        ' so EX10 = 500 and PGR1 gains 700.
                        If (.Item("10").Total / 2) <= Smin12 Then
                            .Item("EX10").Total = (.Item("10").Total / 2)
                            ' PGR1 is accumulated rather than set, so calling this method twice in
                            ' one calculation adds the taxed overtime twice.
                            .Item("PGR1").Total += (.Item("10").Total / 2)
                            .Item("10").Exento = (.Item("10").Total / 2)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = Smin12
                            .Item("PGR1").Total += (.Item("10").Total - Smin12)
                            .Item("10").Exento = Smin12
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                If (.Item("11").Capturado = True) Then
                    ' Triple-time hours are fully taxed. With a wage of 400 the hourly rate is 50,
                    ' times 3 is 150, and 4 hours give 600, all added to PGR1. Only Cap1 is read
                    ' for this concept.
                    .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                If (.Item("17").Capturado = True) Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Concept 17 counts whole days rather than hours: the daily wage times 2
                        ' times Cap1, so 400 and 2 days give 1600.
                        .Item("17").Total = (mTRABAJADOR.SueldoDiario * 2) * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    Dim uma_qty As Double = IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim Smin12 As Double = uma_qty * 5 * X  'Salario mínimo

                    If mTRABAJADOR.SueldoDiario <= uma_qty Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Half of 17 plus the exemption already used by 10 is compared with the
                        ' cap. With cap 500, EX10 300 and Total 800, the sum is 400 + 300 = 700,
                        ' which exceeds the cap, so EX17 = 200 and PGR1 gains 600.
                        If ((.Item("17").Total / 2) + .Item("EX10").Total) <= Smin12 Then
                            .Item("EX17").Total = (.Item("17").Total / 2)
                            .Item("PGR1").Total += (.Item("17").Total / 2)
                            .Item("17").Exento = (.Item("17").Total / 2)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' The exemption for 17 is whatever cap EX10 left. The taxed part added
                            ' to PGR1 is everything above that.
                            .Item("EX17").Total = Smin12 - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = Smin12 - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                If (.Item("18").Capturado = True) Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = (mTRABAJADOR.SueldoDiario * 2) * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    Dim uma_qty As Double = IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim Smin12 As Double = uma_qty * 5 * X  'Salario mínimo

                    If mTRABAJADOR.SueldoDiario <= uma_qty Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Concept 18 competes for the remaining cap after both EX10 and EX17 have
                        ' been taken, so it must stay after the 17 block.
                        If ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total) <= Smin12 Then
                            .Item("EX18").Total = (.Item("18").Total / 2)
                            .Item("PGR1").Total += (.Item("18").Total / 2)
                            .Item("18").Exento = (.Item("18").Total / 2)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = Smin12 - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = Smin12 - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If

                        ' Only EX18 is raised to 0.01 when the remaining cap is used up or
                        ' negative. The Exento field of 18 keeps the computed value, and this
                        ' happens only in the above-base branch.
                        If (.Item("EX18").Total <= 0) Then
                            .Item("EX18").Total = 0.01
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            ' On an error the method stops where it failed. Totals already written stay in the
            ' collection for later steps.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes vacation pay. A captured entry takes Cap1 as days times the wage, or Cap2 as an
    ''' amount. Otherwise the pay is the pending vacation balance plus the days accrued since the
    ''' last anniversary, priced at the daily wage. Either way the result is fully taxed into PGR1,
    ''' and the day count may be handed to concept 21.
    ''' </summary>
    Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mFINIQUITO As CLS_FINIQUITO)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    If (.Item("20A").Capturado = True) Then
                        'RECEPIR PARAMETROS ADICIONALES QUE SEAN NECESARIOS
                        If .Item("20A").Cap1 <> 0 Then
                            ' Here Cap1 is a number of days, unlike concept 30 where Cap1 is an
                            ' amount. For example, 5 days at a wage of 400 give 2000.
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        ElseIf .Item("20A").Cap2 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap2
                        Else
                            .Item("20A").Total = 0.0
                        End If
                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    Else
                        ' This is the worker's unused vacation day balance, looked up by the
                        ' trimmed worker key.
                        Dim vacas As Double = CLS_TRABAJADORc.GetSaldoDiasVacaciones(mTRABAJADOR.Clave.Trim)
                        Dim FechaAniversario As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        ' If the leave date falls before the anniversary returned, the window
                        ' steps back one year. This keeps the counted days from going negative.
                        If mFINIQUITO.FechaBaja < FechaAniversario Then
                            FechaAniversario = DateAdd(DateInterval.Year, -1, FechaAniversario)
                        End If
                        ' The count includes both ends: an anniversary on the 1st and a leave date
                        ' on the 10th give 9 + 1 = 10 days.
                        Dim Dias As Integer = CInt(DateDiff(DateInterval.Day, FechaAniversario, mFINIQUITO.FechaBaja) + 1)

                        ' Accrual per day is the yearly vacation entitlement over 365. With 12
                        ' days a year and 73 days in the window, 12/365 × 73 = 2.4 days. Adding a
                        ' balance of 3 gives 5.4 days, which at a wage of 400 is 2160.
                        Dim vacas1 As Double = mTRABAJADOR.PrestacionVacaciones / 365
                        Dim vacas2 As Double = vacas
                        vacas2 = vacas2 + vacas1 * Dias
                        Dim vacas3 As Double = vacas2 * mTRABAJADOR.SueldoDiario

                        Dim vacas4 As Double = .Item("20A").Total
                        Dim vacas5 As Double = mTRABAJADOR.PrestacionPrimaVacacional / 100

                        ' Cap1 is overwritten with the computed days so the figure can be shown
                        ' and copied into concept 21 below.
                        .Item("20A").Cap1 = vacas2
                        .Item("20A").Total = vacas3

                        .Item("PGR1").Total += vacas3
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If
                    ' The day count is copied into 21 only when 21 has no days of its own and is
                    ' not captured. Marking 21 as Capturado makes p_21_PRIMA_VACACIONAL_FIN_ take
                    ' its captured path. This is why this method must run before that one. When
                    ' 20A was captured with an amount in Cap2, the copied Cap1 is 0.
                    If (mCONCEPTOS.Item("21").Cap1 = 0) And (mCONCEPTOS.Item("21").Capturado = False) Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                Catch ex As Exception
                    MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Chooses how to compute the vacation premium. A captured 21, including one flagged by
    ''' p_20A_VacacionesProporcion, goes to the captured routine, and any other goes to the
    ''' proportional routine. The nested With blocks add nothing, since every reference is fully
    ''' qualified.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            If mCONCEPTOS.Item("21").Capturado Then
                                ' Before the captured routine runs, Cap2 is set from the worker's
                                ' f_pvaca value, replacing anything typed into Cap2.
                                mCONCEPTOS.Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            Else
                                Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the year-end bonus. A captured entry takes Cap1 or Cap2 as a plain amount.
    ''' Otherwise the bonus is the days from the window start to the leave date, minus absences,
    ''' times the yearly bonus days over 365 and the daily wage. Both paths then split the total
    ''' against an exempt limit of 30 minimum-wage days, less what concept EX30 already exempted
    ''' this year. The taxed rest goes into PGR2.
    ''' </summary>
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mFINIQUITO As CLS_FINIQUITO)

        With mCONCEPTOS
            With mTRABAJADOR
                Try
                    If (mCONCEPTOS.Item("30").Capturado = True) Then
                        If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                            mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1
                        ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                            mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                        Else
                            mCONCEPTOS.Item("30").Total = 0
                        End If
                    Else
                        ' The window starts on 1 January of the leave date's year, or on the
                        ' hire date if that is later. "01/01" reads the same whether the
                        ' culture puts the day or the month first.
                        Dim FechaBase As Date = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                        ' A hire date later than 1 January moves the start of the window to the
                        ' hire date.
                        If mFINIQUITO.FechaIngreso >= FechaBase Then
                            FechaBase = mFINIQUITO.FechaIngreso
                        End If

                        'verificamos los ausentismos'
                        Dim rowsFaltas As Integer = 0
                        Dim tbAusentismos As DataTable = .GetAusentismos()
                        If tbAusentismos IsNot Nothing Then
                            ' DataTable filter expressions read #...# date literals in
                            ' month/day/year order, hence the fixed MM/dd/yyyy format. Each
                            ' matching row counts as one absent day, and a missing absence table
                            ' counts none.
                            Dim sFILTRO As String = "(fecha_ausentismo>=#" & Format(FechaBase, "MM/dd/yyyy") & "#) AND " & _
                                                    "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                                    "(tipo_ausentismo IN ('F','P','X','S'))"
                            rowsFaltas = tbAusentismos.Select(sFILTRO).Length
                        End If

                        ' DateDiff excludes the last day, which is added back below. For example,
                        ' 1 January to 31 March gives 89; with 4 absences that is 85, and adding
                        ' the last day gives 86. A leave date before the window start forces 0
                        ' days, discarding the subtraction.
                        Dim Dias As Integer = CInt(DateDiff(DateInterval.Day, FechaBase, mFINIQUITO.FechaBaja))
                        Dias = Dias - rowsFaltas
                        If (mFINIQUITO.FechaBaja >= FechaBase) Then
                            'Se incluye el ultimo dia.
                            Dias = Dias + 1
                        Else
                            Dias = 0
                        End If

                        ' With 15 bonus days a year and 86 days counted, 15/365 × 86 ≈ 3.53 days.
                        ' At a wage of 400 that is about 1413.70. Cap1 keeps the 3.53 days.
                        Dim AguiDiario As Double = .PrestacionAguinaldo / 365
                        Dim iDias As Integer = Dias
                        Dim Monto As Double = (AguiDiario * iDias) * .SueldoDiario
                        mCONCEPTOS.Item("30").Cap1 = AguiDiario * iDias
                        mCONCEPTOS.Item("30").Total = Monto
                    End If
                    Dim Excento As Double = 0
                    ' The exempt room is 30 times the value from GetSalarioMinimo_, less the
                    ' exemption already used this year, and never below 0. A value of 100 gives
                    ' 3000, and with 1000 already used, 2000 remains.
                    Excento = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                    Excento = Excento - mANUALES.Item("EX30").AcumuladoAnual

                    Excento = IIf(Excento < 0, 0, Excento)
                    ' With 2000 of room and a bonus of 2500, EX30 = 2000 and PGR2 gains 500. In
                    ' the other branch the whole bonus is exempt and PGR2 gains 0.
                    If mCONCEPTOS.Item("30").Total > Excento Then
                        mCONCEPTOS.Item("EX30").Total = Excento
                        mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                        mCONCEPTOS.Item("30").Exento = Excento
                        mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
                    Else
                        mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                        mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                        mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                        mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
                    End If
                Catch ex As Exception
                    MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Sets the indemnity Total and the days in Cap1. It does not touch Exento, Gravado or any
    ''' accumulator. Settlement key F05 never uses the captured amounts and prices days at Cap3
    ''' instead of the daily wage.
    ''' </summary>
    Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")
                ' A captured entry is used only when the settlement key is not F05. In that case
                ' Cap1 means days, while Cap2 and Cap3 are amounts, tried in that order.
                If .Capturado And Not (mFINIQUITO.ClaveFiniquito = "F05") Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    If Not (mFINIQUITO.ClaveFiniquito = "F05") Then
                        'proporcional
                        If Not mFINIQUITO.AntiguedadMonto = 0.0 Then
                            ' Cap1 is derived from the amount, so an amount of 12000 with a wage
                            ' of 400 gives 30 days.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf Not mFINIQUITO.IndemnizacionMeses = 0.0 Then
                            ' A month counts as 30 days, so 3 months give 90 days, which at 400 is
                            ' 36000.
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = ((mFINIQUITO.IndemnizacionMeses * 30)) * mTRABAJADOR.SueldoDiario
                        ElseIf Not mFINIQUITO.IndeminizacionDias = 0.0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf Not mFINIQUITO.AntiguedadDias = 0.0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        'proporcional
                        If Not mFINIQUITO.AntiguedadMonto = 0.0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf Not mFINIQUITO.IndemnizacionMeses = 0.0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = ((mFINIQUITO.IndemnizacionMeses * 30)) * .Cap3
                        ElseIf Not mFINIQUITO.IndeminizacionDias = 0.0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                        ElseIf Not mFINIQUITO.AntiguedadDias = 0.0 Then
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
    ''' Computes the 20-days-per-year indemnity. A captured entry takes Cap1 or Cap2 as an amount.
    ''' Otherwise the days are the settlement's AntiguedadDias times the worker's years of
    ''' seniority, valued at the daily wage. The whole Total is taxed into PGR3 on both paths.
    ''' </summary>
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim saldo_min As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                If mCONCEPTOS.Item("32A").Capturado Then
                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0.0
                    End If
                Else
                    ' The /365 and ×365 cancel, so the days equal AntiguedadDias times Antiguedad.
                    ' For example, 20 × 3.5 = 70 days, which at a wage of 400 gives 28000.
                    mCONCEPTOS.Item("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                End If
                ' PGR3 is accumulated, so this must run only once per calculation. It adds the
                ' captured amount as well as the computed one.
                .Item("PGR3").Total += .Item("32A").Total
                mCONCEPTOS.Item("32A").Exento = 0.0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured entry changes the Total, and then it is taken from Cap1 alone. A
    ''' non-captured 32B keeps whatever Total it already had.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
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
    ''' Computes the seniority premium with the daily rate capped at twice the value from
    ''' GetSalarioMinimo_. A captured Cap1 is a number of days at that capped rate, and Cap2 is an
    ''' amount. Otherwise the premium is the capped rate times the settlement's PrimaAntiguedad days
    ''' times years of seniority. No exempt split or accumulator is set here.
    ''' </summary>
    Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim saldo_min As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' A wage strictly above twice the minimum uses the cap. With a minimum of 100
                    ' the cap is 200, so a wage of 400 is valued at 200 per day while a wage of
                    ' 150 stays at 150.
                    If mTRABAJADOR.SueldoDiario > (saldo_min * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (saldo_min * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0.0
                End If
            Else
                If mTRABAJADOR.SueldoDiario > (saldo_min * 2) Then
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    ' Cap1 records only the days per year. For example, 12 days a year × 5 years
                    ' at a rate of 200 give 12000.
                    mCONCEPTOS.Item("33").Total = (saldo_min * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays out the worker's savings fund as a fully exempt amount. EX44 is assigned here, not
    ''' added to, so this must run before p_44A_LiquidacionFondoAhorroEmpresa, which adds to it. It
    ''' also needs this calculation's concept 42 already computed.
    ''' </summary>
    Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                ' A captured entry takes Cap1, Cap2 or Cap3, the first that is nonzero, as the
                ' amount.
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
                    ' The payout is the stored balance 54 plus this calculation's contribution 42,
                    ' so a balance of 5000 with 42 = 250 gives 5250. Without a 54 balance, 42 is
                    ' added onto whatever Total the entry already held.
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
    ''' Does the same for the employer's savings fund, using balance 54A. It adds its exempt amount
    ''' onto EX44, so after both methods run EX44 holds the two payouts together.
    ''' </summary>
    Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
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
    ''' Computes grocery vouchers. The days come from the worker's presence in the previous and the
    ''' current month, times the daily wage and a factor chosen by worker type. The amount is capped
    ''' at 30 minimum-wage days and rounded to whole units. The cap is applied before rounding and
    ''' both are whole numbers, so a non-negative amount ends fully exempt: EX49 equals the total,
    ''' EXEN gains it, and PGR1 gains 0.
    ''' </summary>
    Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim total As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        total += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        ' Converting the Double to Integer rounds to the nearest whole day, with
                        ' ties going to the even number.
                        Dim dias As Integer = total
                        Dim Saldo_minimo As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30
                        ' Math.Round with no mode rounds ties to even. For example, 30 × 103.37 =
                        ' 3101.1 becomes 3101.
                        Saldo_minimo = Math.Round(Saldo_minimo, 0)
                        Dim acumula As Double = 0
                        .Item("45").Total = 0

                        If .Item("45").Capturado Then
                            acumula = .Item("45").Cap1
                        Else
                            If total <> 0 Then
                                ' Only the first character of the trimmed worker type matters. Any
                                ' type starting with S uses the ValesDespensaSp factor, and every
                                ' other type uses ValesDespensaCp.
                                If (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S") Then
                                    Dim factor As Double = gPARAMS02.ValesDespensaSp
                                    acumula = mTRABAJADOR.SueldoDiario * dias * factor
                                Else
                                    Dim factor As Double = gPARAMS02.ValesDespensaCp
                                    acumula = mTRABAJADOR.SueldoDiario * dias * factor
                                End If
                            End If
                        End If

                        If acumula <> 0 Then
                            ' A captured Cap1 is capped too, so no entry can exceed 30
                            ' minimum-wage days.
                            If acumula > Saldo_minimo Then
                                acumula = Saldo_minimo
                            End If

                            ' A fraction above one half rounds up and anything else is dropped, so
                            ' 123.6 becomes 124 but 123.5 becomes 123.
                            If (acumula - Decimal.Truncate(CDec(acumula))) > 0.5 Then
                                acumula = Decimal.Truncate(CDec(acumula)) + 1
                            Else
                                acumula = Decimal.Truncate(CDec(acumula))
                            End If

                            .Item("45").Total = acumula
                            Dim EX49 As Double = IIf(.Item("45").Total <= Saldo_minimo, .Item("45").Total, Saldo_minimo)
                            .Item("EX49").Total = EX49
                            .Item("EXEN").Total += .Item("EX49").Total
                            .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)

                            .Item("45").Exento = EX49
                            .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the savings-box payout from a captured amount, or from balance 64 when one exists. It
    ''' is not split into exempt and taxed parts, and no accumulator is touched.
    ''' </summary>
    Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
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
                    ' Without a 64 balance a non-captured entry keeps its previous Total.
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
    ''' Only a captured entry sets the savings-box interest, using the first nonzero of Cap1, Cap2
    ''' and Cap3. Otherwise the Total is left unchanged.
    ''' </summary>
    Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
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

    ''' <summary>
    ''' Computes tax by projecting this period's taxable pay over the periods left in the month. It
    ''' adds the month's earlier taxable pay, takes the tax from table 113 and the subsidy from
    ''' table 115, subtracts what was already withheld or granted this month, and keeps this
    ''' period's share. For example, PGR1 5000 with 2 periods left and 4000 earlier gives 14000.
    ''' With a lower limit of 10000, a rate of 20 and a fee of 800, the tax is 4000 × 0.2 + 800 =
    ''' 1600. Less 700 withheld that leaves 900, and with no subsidy the period's share is 450,
    ''' stored in 51.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        With mTRABAJADOR
            With mPERIODO
                Try
                    ' This counts the periods left in the month including the current one, so with
                    ' 2 in the month and the first now running it is 2. The floor of 1 covers a
                    ' current sequence past the month's count and keeps the divisions below from
                    ' using zero.
                    Dim secuencia As Integer = .SecuenciasMes - .SecuenciaActual + 1
                    If secuencia <= 0 Then secuencia = 1
                    Dim limite_inferior As Double
                    Dim cuota_fija As Double
                    Dim excedente As Double
                    Dim subsidio_empleo As Double

                    Dim percep_grav As Double

                    With mANUALES
                        With mCONCEPTOS
                            ' A captured PGR1 replaces the period total and is used as is, without
                            ' projection or the month's earlier pay.
                            If .Item("PGR1").Capturado Then
                                .Item("PGR1").Total = .Item("PGR1").Cap1
                                percep_grav = .Item("PGR1").Total
                            Else
                                percep_grav = (.Item("PGR1").Total * secuencia) + mANUALES.Item("PGR1").AcumuladoMensual
                            End If

                            Dim objTablasImplPROY113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(percep_grav)
                            CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(percep_grav)
                            Dim objTablasImplSUBSIDIO115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(percep_grav)

                            'Verifica captura del ISPT
                            If .Item("IMP1").Capturado Then
                                .Item("IMP1").Total = .Item("IMP1").Cap1
                            Else
                                limite_inferior = objTablasImplPROY113.LimiteInferior
                                cuota_fija = objTablasImplPROY113.CuotaFija
                                excedente = objTablasImplPROY113.Excedente / 100
                                ' This is the tax for the projected base: the excess over the
                                ' bracket's lower limit times the percentage, plus the fixed fee.
                                Dim monto0 As Double = ((percep_grav - limite_inferior) * excedente) + cuota_fija
                                .Item("IMP1").Total = (monto0 - mANUALES.Item("IMP1").AcumuladoMensual)
                            End If

                            If .Item("CRED").Capturado Then

                                .Item("CRED").Total = .Item("CRED").Cap1
                            Else
                                subsidio_empleo = objTablasImplSUBSIDIO115.CuotaFija
                                .Item("CRED").Total = subsidio_empleo - mANUALES.Item("CRED").AcumuladoMensual
                            End If


                            ' The month's remaining tax and subsidy, and their difference, are all
                            ' spread evenly over the remaining periods, so IMP1 and CRED also end
                            ' as per-period amounts.
                            Dim DifISPT As Double = (.Item("IMP1").Total - .Item("CRED").Total) / secuencia
                            .Item("IMP1").Total = .Item("IMP1").Total / secuencia
                            .Item("CRED").Total = .Item("CRED").Total / secuencia
                            ' A zero difference goes to the second branch and leaves both 51 and
                            ' 51A at 0.
                            If DifISPT > 0 Then
                                .Item("51").Total = DifISPT
                                .Item("51A").Total = 0
                            Else
                                .Item("51").Total = 0
                                .Item("51A").Total = DifISPT
                            End If

                            ' A negative difference placed in 51A is cleared again here. Without
                            ' captures, only a positive tax ever remains, in 51.
                            If .Item("51A").Total <> 0 Then
                                .Item("51").Total = 0
                                .Item("51A").Total = 0
                            End If


                            ' Captured 51 and 51A override the computed values. If both are
                            ' captured, 51A wins because it is applied last and zeroes 51.
                            If .Item("51").Capturado Then 'actualizando monto final de capturado
                                .Item("51").Total = .Item("51").Cap1
                                .Item("51A").Total = 0
                            End If
                            If .Item("51A").Capturado Then 'actualizando monto final de capturado
                                .Item("51A").Total = .Item("51A").Cap1
                                .Item("51").Total = 0
                            End If

                        End With
                    End With
                Catch ex As Exception
                    MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Sets the voucher deduction to the voucher earning in concept 45 unless captured, so concept
    ''' 45 must already be computed in the same calculation.
    ''' </summary>
    Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Refunds the savings fund. A captured entry takes the first nonzero of Cap1, Cap2 and Cap3.
    ''' Otherwise the refund is balances 54 and 54A plus twice this calculation's 42, matching how
    ''' 44 and 44A each add 42, less what 54B already accumulated this year. For example, 5000 +
    ''' 5000 + 2 × 250 − 1000 = 9500. Without a 54 balance the Total is left as it was.
    ''' </summary>
    Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("54B")
                Dim AcumFA As Double = mANUALES.Item("54B").AcumuladoAnual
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
                        Dim Saldo54A As Double = 0
                        If Not mSALDOS.Item("54A") Is Nothing Then Saldo54A = mSALDOS.Item("54A").Saldo
                        .Total = mSALDOS.Item("54").Saldo + Saldo54A + (mCONCEPTOS.Item("42").Total * 2) - AcumFA
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the days worked for the period, net of vacation days, so DVAC must be set first. A
    ''' captured entry, or any nonzero Cap1, is used directly. The result is never negative.
    ''' </summary>
    Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        Else
                            ' When the PagoConfianza parameter is on, a worker whose type is not
                            ' SA, in a month-end period of at least 15 days and with more than 15
                            ' days worked, is limited to 15. With 16 days worked and 2 vacation
                            ' days, that gives 13.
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

                        If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence rows of the listed types between the period's cut-off dates, stores the count
    ''' in DAUS, and subtracts it from DVIG, flooring DVIG at 0. DVIG must already be computed, and
    ''' calling this twice would subtract the absences twice. Only the count of rows matters, one
    ''' day each.
    ''' </summary>
    Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Mes As Integer = CInt(.FechaCorteFinal.Month.ToString) - 1
                        Dim Ano As Integer = CInt(.FechaCorteFinal.Year.ToString)
                        If Mes <= 0 Then
                            Mes = 12
                            Ano = Ano - 1
                        End If
                        Dim FECHAINI As Date = New Date(Ano, Mes, 23)
                        Dim FECHAFIN As Date = New Date(.FechaCorteFinal.Year, .FechaCorteFinal.Month, 22)
                        Dim num As Integer = 0
                        Dim dtTable As DataTable = mTRABAJADOR.GetAusentismos()
                        If dtTable IsNot Nothing Then
                            ' The filter uses FechaCorteInicial and FechaCorteFinal in the
                            ' month/day/year order that DataTable date literals require.
                            Dim StrFiltro As String = "(fecha_ausentismo>=#" & Format(.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                                                      "(fecha_ausentismo<=#" & Format(.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                                                      "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                            num = dtTable.Select(StrFiltro).Length
                        End If
                        mCONCEPTOS.Item("DAUS").Total = 0
                        mCONCEPTOS.Item("DAUS").Total = num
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
    ''' Rounds the net pay to whole units and moves the rounding difference into REDO. It adds REDO
    ''' to the deductions so that percepciones minus deducciones equals the rounded total. For
    ''' example, 1234.40 becomes 1234 with REDO 0.40, and 1234.60 becomes 1235 with REDO −0.40,
    ''' lowering DEDU by 0.40.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                ' Math.Round rounds ties to even, so 1234.5 becomes 1234 while 1235.5 becomes
                ' 1236, and REDO then holds 0.50 or −0.50.
                Dim dTotal As Double = System.Math.Round(.Item("TOTA").Total, 0)
                Dim dRedondeo As Double = .Item("TOTA").Total - dTotal

                dRedondeo = System.Math.Round(dRedondeo, 2)

                .Item("REDO").Total = dRedondeo
                .Item("TOTA").Total = dTotal
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The sequence places this after concepts 32, 32A, 32B and 33 are all computed, so the
            ' exemption routine sees the final indemnity amounts.
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the full settlement calculation in a fixed order on one concept collection. Each step
    ''' may read totals set by earlier steps and add into the PGR and EX accumulators. Reordering or
    ''' repeating a call changes the results, for example by counting PGR1 contributions twice.
    ''' </summary>
    Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mFINIQUITO As CLS_FINIQUITO, _
                                 ByVal LiqPrestamos As Boolean)

        Try
            ' The absence day counts come first because the day totals and pay formulas below read
            ' them.
            Call c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Vacation days are set before days worked, since the days-worked formula of this
            ' class subtracts DVAC.
            Call c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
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
            Call p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' The overtime formula clears 10, 11 and EX10 itself, then adds its taxed parts into
            ' the PGR1 that the earlier pay formulas may have started.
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
            ' Proportional vacation must precede the vacation premium, because it may copy its
            ' days into 21 and mark 21 as captured.
            Call p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The year-end bonus reads the year's EX30 accumulation from the annual collection and
            ' adds its taxed part into PGR2.
            Call p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            Call p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Runs after every indemnity concept, 32 through 33, has its final total.
            Call c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Savings contribution 42 is computed before the payouts below because 44 and 44A both
            ' add its total.
            Call p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            'Tomar los Saldos Pendientes para Retornarlos posteriormente.
            Call p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' Must follow the worker payout, which assigns EX44 before this call adds the employer
            ' part.
            Call p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Calcula el Ahorro Individual.
            Call p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            ' In the code here the interest and savings-box payouts do not read each other, so
            ' their order only affects which totals exist if one fails.
            Call p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' The sums of earnings, exempt amounts and taxed amounts run before the balances,
            ' deductions and tax selection below, which depend on them.
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")


            ' The ISPTProyectaPeriodo parameter picks the tax method: 1 is the plain formula, 2
            ' the projected one, and 3 the projected one with monthly subsidy defined in this
            ' class. Any other value computes no tax at this point.
            Select Case gPARAMS02.ISPTProyectaPeriodo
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
            Call d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Earnings and deductions are summed again after all deductions and provisions, so the
            ' electronic payroll step works from the final figures.
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' The formulas defined in this class trap their own errors. This handler only sees
            ' exceptions that escape a called routine, and it ends the remaining steps.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
