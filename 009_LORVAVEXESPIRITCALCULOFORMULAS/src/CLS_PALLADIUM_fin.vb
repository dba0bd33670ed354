' Works out the amounts of an employee's final settlement by running a fixed sequence of concept
' methods over one shared CLS_COLLECTION_CONCEPTOS keyed by concept code. Each method either takes
' captured values (Capturado, Cap1 to Cap3) or derives a Total from the worker, period, settlement
' and accumulated data, then often splits it into Exento and Gravado and adds the taxable part to
' the running PGR1 or PGR2 total. ProcesarCalculoFiniquito fixes the order, and the order matters
' because later concepts read totals written by earlier ones: 21 reads 20 and 20A, 42 and 51 read
' DVIG, DIAS and DPEND, 51 reads PGR1, and 71 reads 67. Most methods catch their own exceptions
' and show them in a message box, so a failing concept keeps whatever it had written and the
' sequence goes on.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS


''' <summary>
''' Settlement variant of CLS_PALLADIUM: it overrides several ordinary payroll concepts, defines the
''' settlement-only ones (20A, 32, 32A, 32B, 33, 71, 76) and provides the driver that calls
''' everything in order.
''' </summary>
Public Class CLS_PALLADIUM_fin
    Inherits CLS_PALLADIUM


    ''' <summary>
    ''' Holds no state of its own; every value lives in the collections passed to each method.
    ''' </summary>
    Sub New()

    End Sub

#Region "percepciones"

    ''' <summary>
    ''' Computes overtime concepts 10 and 11 and the day-based concepts 17 and 18. Concepts 10, 17
    ''' and 18 share one exemption cap and are exempted in that order: each takes half of its
    ''' amount, limited to what is left of the cap after EX10 and then EX17 have been used. Concept
    ''' 11 is fully taxable.
    ''' </summary>
    Public Overrides Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTR As CLS_TRABAJADOR = mTRABAJADOR
                ' Starts 10, 11 and EX10 from zero. EX10 is read later by the cap checks for 17
                ' and 18, so it has to be zero when 10 is not captured.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' The cap multiplier depends only on concept 10's Cap1: 1 below 9, otherwise 2.
                ' The same multiplier is reused for 17 and 18. Example: base 100 and Cap1 10 give
                ' a cap of 100 * 5 * 2 = 1000.
                Dim xcoe As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                Dim xsumaUMASMI As Double

                If .Item("10").Capturado Then
                    ' Cap1 is taken as hours: the hourly rate (SueldoDiario / 8) is doubled and
                    ' multiplied by Cap1. Example: SueldoDiario 400 and Cap1 3 give 50 * 2 * 3 =
                    ' 300. When Cap1 and Cap2 are both zero or both nonzero, Total stays at the 0
                    ' set above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = mTR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If

                    ' With only Cap2 given, it is used directly as the amount.
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' The exemption base is UMA_Diario when the concept's Exento_UMA flag is set,
                    ' otherwise SalarioMinimoDf. The cap is base * 5 * xcoe.
                    xsumaUMASMI = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim xacumuladoTotal As Double = xsumaUMASMI * 5 * xcoe

                    ' A worker whose daily wage is at or below the base gets the whole amount
                    ' exempt and nothing added to PGR1, without any check against the cap.
                    If (mTR.SueldoDiario <= xsumaUMASMI) Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half is exempt up to the cap, and the rest goes to PGR1.
                        ' Example: cap 500 and Total 300 give 150 <= 500, so EX10 is 150 and PGR1
                        ' grows by 150. Total 1200 gives 600 > 500, so EX10 is 500 and PGR1 grows
                        ' by 700.
                        If .Item("10").Total / 2 <= xacumuladoTotal Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = xacumuladoTotal
                            .Item("PGR1").Total += .Item("10").Total - xacumuladoTotal
                            .Item("10").Exento = xacumuladoTotal
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If

                    End If
                End If

                ' Only Cap1 is read here, as hours at three times the hourly rate. The whole
                ' amount is taxable and goes to PGR1.
                If .Item("11").Capturado Then
                    .Item("11").Total = mTR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If


                ' Concept 17 is priced in days (SueldoDiario * 2 * Cap1) or taken from Cap2, using
                ' the same either/or rule as concept 10.
                If .Item("17").Capturado Then

                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = mTR.SueldoDiario * 2 * .Item("17").Cap1
                    End If

                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    ' The base is chosen again from 17's own Exento_UMA flag, so it can differ
                    ' from the one used for 10. The cap still uses xcoe from concept 10.
                    xsumaUMASMI = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim xacumuladoTotal As Double = xsumaUMASMI * 5 * xcoe
                    If (mTR.SueldoDiario <= xsumaUMASMI) Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The cap is shared with 10: half of 17 plus EX10 must fit. Example: cap
                        ' 500, EX10 300 and Total 800 give 400 + 300 = 700 > 500, so EX17 is 500 -
                        ' 300 = 200 and PGR1 grows by 800 - 200 = 600.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= xacumuladoTotal Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = xacumuladoTotal - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = xacumuladoTotal - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If

                    End If
                End If

                ' Concept 18 follows the same pattern as 17 but draws on whatever cap is left
                ' after both EX10 and EX17.
                If .Item("18").Capturado Then

                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then

                        .Item("18").Total = mTR.SueldoDiario * 2 * .Item("18").Cap1
                    End If

                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then

                        .Item("18").Total = .Item("18").Cap2
                    End If

                    xsumaUMASMI = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim xacumuladoTotal As Double = xsumaUMASMI * 5 * xcoe
                    If (mTR.SueldoDiario <= xsumaUMASMI) Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else

                        ' Example: cap 500, EX10 200, EX17 250 and Total 120 give 60 + 450 = 510 >
                        ' 500, so EX18 is 500 - 450 = 50 and PGR1 grows by 70.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= xacumuladoTotal Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = xacumuladoTotal - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = xacumuladoTotal - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                        End If

                        ' A remaining exemption of zero or less is stored in EX18 as 0.01 instead.
                        ' The Exento of 18 and the amount added to PGR1 keep the values computed
                        ' above.
                        If .Item("EX18").Total <= 0 Then .Item("EX18").Total = 0.01

                    End If
                End If

            End With

        Catch ex As Exception
            ' Any failure ends the method here; concepts already written keep their values.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional vacation pay (20A). A captured Cap1 is taken as days times SueldoDiario.
    ''' Otherwise the days earned are PrestacionVacaciones spread over 365 days and counted from the
    ''' last anniversary through FechaBaja, priced at SueldoDiario and added to PGR1 as fully
    ''' taxable.
    ''' </summary>
    Public Function p_20A_VACACIONES_prop_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("20A").Capturado = True Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    Else
                        .Item("20A").Total = 0
                    End If
                Else

                    ' The anniversary is worked out relative to the current date, not to
                    ' FechaBaja, so the next step adjusts it.
                    Dim xaniversario As Date = fnUltimoAniversario(mTRABAJADOR.FechaIngreso)
                    Dim dt As DataTable = mTRABAJADOR.GetAusentismos
                    Dim xselect As String
                    Dim dr() As DataRow
                    Dim xaus As Integer
                    If Not dt Is Nothing Then
                        xselect = "(fecha_ausentismo>=#" & Format(xaniversario, "MM/dd/yyyy") _
                                & "#) AND (fecha_ausentismo<=#" & Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") _
                                & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"

                        dr = dt.Select(xselect)
                        xaus = dr.Length
                    End If

                    ' If the anniversary worked out from today falls after FechaBaja, it steps
                    ' back one year, so that the day count starts at an anniversary no later than
                    ' FechaBaja.
                    If (mTRABAJADOR.FechaBaja < xaniversario) Then
                        xaniversario = DateAdd(DateInterval.Year, -1, xaniversario)
                    End If

                    ' The count is inclusive: a FechaBaja that falls on the anniversary counts as
                    ' 1 day. Example: 73 days, PrestacionVacaciones 12 and SueldoDiario 400 give
                    ' 12 / 365 * 73 = 2.4 days, worth 960.
                    Dim xtotdias As Integer = DateDiff(DateInterval.Day, xaniversario, mTRABAJADOR.FechaBaja) + 1

                    Dim xPrestacionUT As Double = (mTRABAJADOR.PrestacionVacaciones / 365) * xtotdias
                    Dim xPrestacionM As Double = xPrestacionUT * mTRABAJADOR.SueldoDiario
                    Dim xPrima As Double = .Item("20").Total * (mTRABAJADOR.PrestacionPrimaVacacional / 100)
                    ' Cap1 is overwritten with the computed days, so the stored capture shows the
                    ' days earned rather than a user entry.
                    .Item("20A").Cap1 = xPrestacionUT
                    .Item("20A").Total = xPrestacionM
                    .Item("PGR1").Total += xPrestacionM
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("CLS_PALLADIUM_fin.p_20A_VACACIONES_prop_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium (21). Its amount comes from a captured days, amount or percentage, or by
    ''' default from 25% of 20 plus 20A, so it must run after both of those. The exempt part is
    ''' limited to 15 times the minimum wage. When annual data is given, that limit is reduced by
    ''' the EX21 already accumulated in the year.
    ''' </summary>
    Public Overrides Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                Dim xSMI As Double


                ' The exemption limit is the minimum wage for this worker and period times 15.
                ' Example: 250 gives 3750.
                xSMI = (MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15)

                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        ' Cap1 is taken as days at 25% of SueldoDiario. Example: 6 days at 400
                        ' give 600.
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * 0.25
                    Else
                        If .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap2
                        Else
                            If .Item("21").Cap3 <> 0 Then
                                ' Cap3 is a percentage of vacation pay. Example: 20A 960, 20 0 and
                                ' Cap3 25 give 240.
                                .Item("21").Total = (.Item("20A").Total + .Item("20").Total) * (.Item("21").Cap3 / 100)
                            Else
                                .Item("21").Total = 0
                            End If
                        End If
                    End If
                Else
                    'Determinar la prima que corresponde al ejercicio en curso
                    'Prima vacacional de pago anual
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * 0.25
                    ' On the computed path, Cap1 records the percentage applied.
                    .Item("21").Cap1 = 25
                End If

                If Not mCONCEPTOSANUALES Is Nothing Then
                    Dim xc As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                    ' The remaining room is the limit minus the EX21 already accumulated in the
                    ' year. Example: 3750 - 3000 = 750. With a Total of 1000, EX21 becomes 750 and
                    ' PGR1 grows by 250.
                    Dim xtotal As Double = xSMI - xc.AcumuladoAnual


                    ' Once the yearly limit has been used up, the remaining room is floored at
                    ' zero, so the whole premium becomes taxable.
                    If xtotal < 0 Then xtotal = 0

                    ' When the room equals the Total exactly, the else branch runs, with the same
                    ' result: everything exempt and nothing added to PGR1.
                    If xtotal > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else

                        .Item("EX21").Total = xtotal
                        .Item("PGR1").Total += .Item("21").Total - xtotal
                        .Item("21").Exento = xtotal
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    ' Without annual data, the full 15-times limit applies to this payment alone.
                    If xSMI < .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = xSMI
                        .Item("PGR1").Total += .Item("21").Total - xSMI
                        .Item("21").Exento = xSMI
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        'EXENTO 15 SM
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                End If

                ' EXEN accumulates this exemption. The overtime and aguinaldo methods write only
                ' their own EX concepts.
                .Item("EXEN").Total += .Item("EX21").Total

            End With

        Catch ex As Exception
            MessageBox.Show("PVACACIONAL_: " & ex.Message)
        End Try

    End Function


#End Region

#Region "Liquidación"

    ''' <summary>
    ''' Year-end bonus (30). A captured Cap1 is taken as the amount. Otherwise PrestacionAguinaldo
    ''' is prorated over the days from January 1 of the FechaBaja year (or from FechaIngreso if
    ''' later) through FechaBaja, minus the absences in that range. The exemption is limited to 30
    ''' times the minimum wage, and the taxable excess goes to PGR2, not PGR1.
    ''' </summary>
    Public Overrides Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS



                If .Item("30").Capturado = True Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    Dim xfi As Date
                    ' Day and month are both 1, so this converts to 1 January whatever the
                    ' culture's day/month order. The year is that of FechaBaja.
                    xfi = "01/01/" & mTRABAJADOR.FechaBaja.Year.ToString
                    ' A worker hired during the year starts counting from the hire date.
                    If mTRABAJADOR.FechaIngreso >= xfi Then xfi = mTRABAJADOR.FechaIngreso
                    Dim dt As DataTable = mTRABAJADOR.GetAusentismos
                    Dim xselect As String
                    Dim dr() As DataRow
                    Dim xaus As Integer
                    ' Counts absence rows of types F, P, X and S inside the range.
                    ' DataTable.Select reads #...# date literals in month/day/year order, which is
                    ' why they are formatted as MM/dd/yyyy. With no table, xaus stays 0.
                    If Not dt Is Nothing Then
                        xselect = "(fecha_ausentismo>=#" & Format(xfi, "MM/dd/yyyy") _
                                & "#) AND (fecha_ausentismo<=#" & Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") _
                                & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"

                        dr = dt.Select(xselect)
                        xaus = dr.Length
                    End If
                    ' Example: 99 days between the dates and 4 absences give 95, then 96 after the
                    ' inclusive +1. PrestacionAguinaldo 15 gives 15 / 365 * 96, about 3.945 days,
                    ' worth about 1578 at 400 a day.
                    Dim xtotdias As Integer = DateDiff(DateInterval.Day, xfi, mTRABAJADOR.FechaBaja)
                    xtotdias -= xaus
                    ' If FechaBaja is before the start date, the day count is 0 whatever the
                    ' absences are.
                    If mTRABAJADOR.FechaBaja >= xfi Then
                        xtotdias += 1
                    Else
                        xtotdias = 0
                    End If
                    Dim xprestacionuni As Double = mTRABAJADOR.PrestacionAguinaldo / 365
                    Dim xUT As Integer = xtotdias
                    Dim xtotal As Double = xprestacionuni * xUT * mTRABAJADOR.SueldoDiario
                    ' Cap1 stores the earned days, which may be fractional even though xUT is a
                    ' whole number.
                    .Item("30").Cap1 = xprestacionuni * xUT
                    .Item("30").Total = xtotal
                End If

                'EXENTO
                '30 SMI
                Dim xSMI As Double = (MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30)

                ' Example: a minimum wage of 250 gives a limit of 7500. A Total of 9000 gives EX30
                ' 7500 and adds 1500 to PGR2. In the else branch the amount added to PGR2 is zero.
                If .Item("30").Total > xSMI Then
                    .Item("EX30").Total = xSMI
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = xSMI
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_fin.p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Retirement bonus (32). A captured Cap1 is taken as days times SueldoDiario. Otherwise the
    ''' first nonzero of IndemnizacionMonto, IndemnizacionMeses (30 days each) and
    ''' IndeminizacionDias is used, and Cap1 is set to the equivalent days. Only Total and Cap1 are
    ''' written; no Exento, Gravado or PGR value.
    ''' </summary>
    Public Function p_32_GRATIFICACION_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                If .Item("32").Capturado = True Then
                    If .Item("32").Cap1 <> 0 Then
                        .Item("32").Total = .Item("32").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .Item("32").Total = 0
                    End If
                Else
                    If mFINIQUITO.IndemnizacionMonto <> 0 Then
                        ' An amount given directly is turned back into days by dividing by
                        ' SueldoDiario. Example: 12000 at 400 is 30 days.
                        .Item("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                        .Item("32").Total = mFINIQUITO.IndemnizacionMonto
                    Else
                        If mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Example: 3 months become Cap1 90 and a Total of 90 * 400 = 36000.
                            .Item("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Item("32").Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                        Else
                            ' If all three settlement fields are zero, concept 32 is left as it
                            ' was.
                            If mFINIQUITO.IndeminizacionDias <> 0 Then
                                .Item("32").Cap1 = mFINIQUITO.IndeminizacionDias
                                .Item("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_fin.p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Indemnity (32A). It uses the same priority as 32, but reads the Antiguedad amount, months
    ''' and days fields of the settlement.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                If .Item("32A").Capturado = True Then
                    If .Item("32A").Cap1 <> 0 Then
                        .Item("32A").Total = .Item("32A").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .Item("32A").Total = 0
                    End If
                Else
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Item("32A").Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Item("32A").Total = mFINIQUITO.AntiguedadMonto
                    Else
                        If mFINIQUITO.AntiguedadMeses <> 0 Then
                            .Item("32A").Cap1 = mFINIQUITO.AntiguedadMeses * 30
                            .Item("32A").Total = mFINIQUITO.AntiguedadMeses * 30 * mTRABAJADOR.SueldoDiario
                        Else
                            If mFINIQUITO.AntiguedadDias <> 0 Then
                                .Item("32A").Cap1 = mFINIQUITO.AntiguedadDias
                                .Item("32A").Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_fin.p_32A_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 32B comes only from capture: Cap1 is the amount. When nothing is captured, its Total
    ''' is not touched.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado = True Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Seniority premium (33). The daily base is SueldoDiario limited to twice the minimum wage. A
    ''' captured Cap1 is taken as days at that base. Otherwise the base is multiplied by
    ''' PrimaAntiguedad and by the worker's Antiguedad.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim xSMI As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            With mCONCEPTOS
                If .Item("33").Capturado = True Then
                    If .Item("33").Cap1 <> 0 Then
                        ' The comparison is strict, but a wage exactly at twice the minimum gives
                        ' the same amount through either branch.
                        If mTRABAJADOR.SueldoDiario > (xSMI * 2) Then
                            .Item("33").Total = .Item("33").Cap1 * (xSMI * 2)
                        Else
                            .Item("33").Total = .Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        .Item("33").Total = 0
                    End If
                Else
                    If mTRABAJADOR.SueldoDiario > (xSMI * 2) Then
                        .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Example: minimum 250 gives a base limit of 500. Wage 600 uses 500, and
                        ' PrimaAntiguedad 12 with Antiguedad 5.5 give 500 * 12 * 5.5 = 33000. Cap1
                        ' stores PrimaAntiguedad, not the total days.
                        .Item("33").Total = (xSMI * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    Else
                        .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    End If


                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_fin.p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EX32_EXENTOS_INDEMINZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        With mTRABAJADOR
            With mCONCEPTOS
                Dim xtope As Double
                xtope = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 90 * Math.Round(mTRABAJADOR.Antiguedad, 0)
                Try
                    Dim xacumulado As Double = .Item("32").Total + .Item("32A").Total + .Item("33").Total

                Catch ex As Exception
                    MessageBox.Show("c_EX32_EXENTOS_INDEMINZACION_ : " & ex.Message)
                End Try
            End With
        End With
    End Function

#End Region

#Region "DEDUCCIONES"


    ''' <summary>
    ''' Savings fund (42). The amount is either captured or computed as SueldoDiario times a
    ''' contribution rate times the days in DVIG, DIAS and DPEND, limited by a daily cap. The same
    ''' amount is then written to 42, 67, 67A and EX42 and counted as fully exempt. It relies on the
    ''' day concepts being computed earlier in the sequence.
    ''' </summary>
    Public Overrides Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        Dim xdvig As Integer
                        Dim ximporteTOT As Double
                        Dim xpardep As String
                        Dim xitemdep As Integer


                        ' A nonzero Cap1 or a captured flag skips the department checks and the
                        ' cap, and goes straight to posting Cap1.
                        If .Item("42").Cap1 <> 0 Or .Item("42").Capturado = True Then
                            ximporteTOT = .Item("42").Cap1
                            GoTo fin0_
                        End If

                        ' A department listed in NoPagaFondoDepto leaves the method before
                        ' anything is posted, so 42, 67, 67A and EX42 keep their previous values.
                        xpardep = gPARAMS02.NoPagaFondoDepto
                        For xitemdep = 0 To xpardep.Length - 1
                            If xpardep(xitemdep) = mTRABAJADOR.ClaveDepartamento.Trim Then
                                Exit Function
                            End If
                        Next



                        ' The monthly cap is minimum wage * 30 * 10 * 0.13, turned into a daily
                        ' cap with the number of days in the period's starting month. Example: 250
                        ' gives 75000 * 0.13 = 9750, or 325 a day in a 30-day month.
                        Dim xUMASMI As Double = (CDbl(MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30) * 10
                        Dim xtope As Double = xUMASMI * 0.13
                        Dim xdiasmes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial)) 'mes de pago
                        Dim xtopediario As Double = xtope / xdiasmes

                        Dim xAPORT As Double
                        ' Workers of type "SA" use FondoAhorroSp; all others use FondoAhorroCp.
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Then
                            xAPORT = gPARAMS02.FondoAhorroSp
                        Else
                            xAPORT = gPARAMS02.FondoAhorroCp
                        End If
                        ' Departments "2001" and "2002" get a zero rate, so they post a zero
                        ' amount rather than skipping the posting.
                        If mTRABAJADOR.ClaveDepartamento.Trim = "2001" Or mTRABAJADOR.ClaveDepartamento.Trim = "2002" Then
                            xAPORT = 0
                        End If


                        ' The day totals are added and stored as an Integer, so a fractional sum
                        ' is rounded.
                        xdvig = .Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total
                        ximporteTOT = mTRABAJADOR.SueldoDiario * xAPORT * xdvig
                        ' Example: SueldoDiario 400 and a rate of 0.13 give 52 a day, under the
                        ' 325 cap, so 15 days give 780. A daily contribution above the cap uses
                        ' the cap times the days.
                        If mTRABAJADOR.SueldoDiario * xAPORT > xtopediario Then ximporteTOT = xtopediario * xdvig
fin0_:

                        ' Because Exento equals Total, the amount added to PGR1 is zero and the
                        ' whole amount goes to EXEN. Concept 67 set here is what 71 later reads.
                        .Item("42").Total = ximporteTOT
                        .Item("67").Total = ximporteTOT
                        .Item("67A").Total = ximporteTOT
                        .Item("EX42").Total = ximporteTOT
                        .Item("EXEN").Total += .Item("EX42").Total
                        .Item("PGR1").Total += .Item("42").Total - .Item("EX42").Total
                        .Item("42").Exento = ximporteTOT
                        .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("FONDOAHORRO_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Concept 47 takes Cap1 as the amount, or zero; the Capturado flag is not checked.
    ''' </summary>
    Public Overrides Function p_47_DEVOLUCION_INTERESES_FONDO_AHORRO_EMPRESA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("47").Cap1 <> 0 Then
                        .Item("47").Total = .Item("47").Cap1
                    Else
                        .Item("47").Total = 0
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_47_DEVOLUCION_INTERESES_FONDO_AHORRO_EMPRESA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 47A follows the same rule as 47.
    ''' </summary>
    Public Overrides Function p_47A_DEVOLUCION_INTERESES_FONDO_AHORRO_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("47A").Cap1 <> 0 Then
                        .Item("47A").Total = .Item("47A").Cap1
                    Else
                        .Item("47A").Total = 0
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_47A_DEVOLUCION_INTERESES_FONDO_AHORRO_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region

#Region "Otras deducciones (liquidación y normales)"

    ''' <summary>
    ''' Savings fund refund (71). The first nonzero of Cap1 (or a captured flag), Cap2 and Cap3 is
    ''' used. Otherwise the refund is twice the 67 accumulated in the year, minus the 71 already
    ''' paid in the year, plus twice this run's 67. Example: 5000 accumulated, 0 paid and 780 now
    ''' give 10000 + 1560 = 11560. It must run after p_42_FONDO_AHORRO_.
    ''' </summary>
    Public Function d_71_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADOR,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mACUMULADOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("71").Cap1 <> 0 Or .Item("71").Capturado = True Then
                    .Item("71").Total = .Item("71").Cap1
                Else
                    If .Item("71").Cap2 <> 0 Then
                        .Item("71").Total = .Item("71").Cap2
                    Else
                        If .Item("71").Cap3 <> 0 Then 'colocar el retenido
                            .Item("71").Total = .Item("71").Cap3
                        Else
                            .Item("71").Total = mACUMULADOS.Item("67").AcumuladoAnual * 2 - mACUMULADOS.Item("71").AcumuladoAnual
                            .Item("71").Total += .Item("67").Total * 2
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 76 comes only from capture. A captured zero Cap1 sets it to 0; when nothing is
    ''' captured, it is not touched.
    ''' </summary>
    Public Function d_76_AGUINALDO_ANTICIPADO_(ByVal mTRABAJADOR As CLS_TRABAJADOR,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("76").Capturado = True Then
                    If .Item("76").Cap1 <> 0 Then
                        .Item("76").Total = .Item("76").Cap1
                    Else
                        .Item("76").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_76_AGUINALDO_ANTICIPADO_ : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Rounds TOTA to a whole amount and stores the difference, rounded to 2 decimals, in REDO,
    ''' which is also added to DEDU. Example: TOTA 1234.56 becomes 1235, and REDO becomes -0.44.
    ''' Math.Round rounds halves to the even number by default, so 1234.5 becomes 1234.
    ''' </summary>
    Public Overrides Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("REDO").Total = 0
                Dim xper As Double
                Dim xact As Double
                Dim xdif As Double
                xper = .Item("TOTA").Total
                xact = Math.Round(xper, 0)
                xdif = xper - xact
                xdif = Math.Round(xdif, 2)
                .Item("REDO").Total = xdif
                .Item("TOTA").Total = xact
                .Item("DEDU").Total += .Item("REDO").Total


            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function


#Region "Deducciones Impuestos"

    ''' <summary>
    ''' Income tax (51). A captured value is used as is. Otherwise the base is this run's PGR1 plus
    ''' the PGR1 accumulated in the month, or, when PGR1 has a Cap1, Cap2 or Cap3, that value scaled
    ''' to a month as PGR1 / days * 30.4166. The bracket tax, minus the IMP1 already accumulated in
    ''' the month, goes to 51 when positive and to 800 as a positive amount when negative.
    ''' </summary>
    Public Overrides Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("51").Capturado = True Then
                        If .Item("51").Cap1 < 0 Or .Item("51").Cap1 > 0 Or .Item("51").Cap1 = 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        End If
                    Else
                        ' The day divisor adds DVIG, DIAS and DPEND; it is used only when PGR1
                        ' comes from a capture.
                        Dim xDV As Double = .Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total
                        Dim xAM As Double = mANUALES.Item("DVIG").AcumuladoMensual
                        Dim xAMD As Double = mANUALES.Item("DPEND").AcumuladoMensual
                        Dim xADD As Double = mANUALES.Item("DIAS").AcumuladoMensual

                        Dim xTOT1 As Double = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual

                        If .Item("PGR1").Cap1 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            xTOT1 = .Item("PGR1").Total / xDV * 30.4166
                        Else
                            If .Item("PGR1").Cap2 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap2
                                xTOT1 = .Item("PGR1").Total / xDV * 30.4166
                            Else
                                If .Item("PGR1").Cap3 <> 0 Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap3
                                    xTOT1 = .Item("PGR1").Total / xDV * 30.4166
                                End If
                            End If
                        End If

                        ' GetTablaImpuestos113 returns the bracket for the base. The tax is (base
                        ' - LimiteInferior) * Excedente% + CuotaFija. Example: base 10000, lower
                        ' limit 7000, 10% and cuota 500 give 300 + 500 = 800.
                        Dim MIID As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(xTOT1)
                        Dim xLimiteInferior1 As Double = MIID.LimiteInferior
                        Dim xCuotaFija1 As Double = MIID.CuotaFija
                        Dim xPorcentaje1 As Double = MIID.Excedente / 100
                        Dim xExcedente1 As Double = (xTOT1 - xLimiteInferior1) * xPorcentaje1
                        Dim xImpuesto1 As Double = xExcedente1 + xCuotaFija1
                        ' Only the part not yet charged this month is kept. Example: 800 with 300
                        ' already accumulated leaves 500 for 51.
                        .Item("IMP1").Total = xImpuesto1 - mANUALES.Item("IMP1").AcumuladoMensual
                        Dim xTOT As Double = .Item("IMP1").Total
                        If xTOT > 0 Then
                            .Item("51").Total = xTOT
                            .Item("51A").Total = 0
                        Else
                            .Item("51").Total = 0
                            .Item("51A").Total = 0
                            .Item("IMP1").Total = 0
                        End If

                        ' Example: 800 with 900 already accumulated gives -100, so 800 receives
                        ' 100 and 51 stays 0.
                        If xTOT < 0 Then
                            .Item("800").Total = xTOT * -1
                            .Item("51").Total = 0
                            .Item("51A").Total = 0
                        End If

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region

#Region "montos fijos"
    ''' <summary>
    ''' For a trimmed TipoPago of TARJETA or CHEQUE, in any case, CHEQ is set to PERC minus DEDU.
    ''' Any other payment type leaves CHEQ unchanged.
    ''' </summary>
    Public Overrides Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_() : " & ex.Message)
        End Try
    End Function
#End Region


#Region "funciones"

    ''' <summary>
    ''' Days worked (DVIG): Cap1 when it is nonzero or captured, otherwise the worker's
    ''' DiasTrabajados. Concepts 42 and 51 read this value later.
    ''' </summary>
    Public Overrides Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado = True Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    Else
                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Wraps EXENTOS_INDEMNIZACION_G_ so that an exception in it is shown here. Without this, the
    ''' exception would reach the driver's catch and the remaining steps would be skipped.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'EXENTO
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Proceso Calulo"

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso strictly before today. It builds
    ''' day/month/current-year as a d/M/yyyy string and, if that is not earlier than today, uses the
    ''' previous year. A February 29 hire date becomes February 28 in a non-leap year.
    ''' Convert.ToDateTime parses with the current culture, so the string is read as day/month/year
    ''' where that culture puts the day first.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date

        Dim mmes As Integer = FechaIngreso.Month
        Dim mdia As Integer = FechaIngreso.Day

        Dim mfecha As String

        If mmes = 2 And mdia = 29 Then
            If Not Date.IsLeapYear(Date.Now.Year) Then
                mfecha = CStr(mdia - 1) & "/" & CStr(mmes) & "/" & Date.Now.Year.ToString
            Else
                mfecha = CStr(mdia) & "/" & CStr(mmes) & "/" & Date.Now.Year.ToString
            End If
        Else
            mfecha = CStr(mdia) & "/" & CStr(mmes) & "/" & Date.Now.Year.ToString
        End If

        Dim mFA As Date = Convert.ToDateTime(mfecha)
        ' DateDiff in days is greater than zero only when this year's date is at least one day
        ' before today. On the anniversary itself, the previous year's date is returned.
        If DateDiff(DateInterval.Day, mFA, Date.Now) > 0 Then
            Return mFA
        Else
            If mmes = 2 And mdia = 29 Then
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    mfecha = CStr(mdia - 1) & "/" & CStr(mmes) & "/" & CStr(Date.Now.Year - 1)
                Else
                    mfecha = CStr(mdia) & "/" & CStr(mmes) & "/" & CStr(Date.Now.Year - 1)
                End If
            Else
                mfecha = CStr(mdia) & "/" & CStr(mmes) & "/" & CStr(Date.Now.Year - 1)
            End If
            Return Convert.ToDateTime(mfecha)
        End If


    End Function

    ''' <summary>
    ''' Runs the settlement concepts in dependency order over the shared collections. Day counts
    ''' come first, then earnings and settlement items, then the PERC, EXEN and PGR1 totals, then
    ''' taxes, then deductions, and finally the totals, rounding and the last concept.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mFINIQUITO As CLS_FINIQUITO,
                                        ByVal LiqPrestamos As Boolean)


        Try


#Region "DIAS"

            ' The day concepts come first because savings fund and tax calculations read DVIG,
            ' DIAS and DPEND.
            c_DIAS_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

#End Region

#Region "percepciones"


            ' Overtime adds its taxable parts to PGR1, which only the tax step reads later on.
            p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Concept 20, then 20A, then 21: the vacation premium reads both vacation totals.
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20A_VACACIONES_prop_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_BONOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_GRATIFICACION_POR_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

#End Region

#Region "Liquidación"

            ' The settlement concepts are computed before their exemption step, which comes right
            ' after them.
            p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_GRATIFICACION_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

#End Region

#Region "DEDUCCIONES"
            p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Fund contribution 42 sets 67, which the refund 71 reads further down.
            p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_47_DEVOLUCION_INTERESES_FONDO_AHORRO_EMPRESA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_47A_DEVOLUCION_INTERESES_FONDO_AHORRO_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

#End Region

#Region "exentos"
            ' PERC, EXEN and PGR1 are totaled before the tax call, because d_51_ISPT_ reads PGR1.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_ExentosNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
#End Region

#Region "Impuestos"

            ' Tax runs before the payment deductions.
            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_51B_REGLAMENTO_86(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51C_REGLAMENTO_79(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_52_IMSS_01_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_53A_POLIZA_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

#End Region

#Region "payments"

            d_54_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_55_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56_ANTICIPO_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_57_ANTICIPO_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_64_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65_PRESTAMOS_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_69_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_70_CXC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_70A_DEDUCCION_BLANCOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_70B_DEDUCCION_MOBILIARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_70C_DEDUCCION_ROPERIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_70D_DEDUCCION_EQUIPO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_70E_DEDUCCION_CERRAJERIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_70F_DESCUENTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_71_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_72_DESC_TELEFONOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_73_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_74_FALTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_76_AGUINALDO_ANTICIPADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


#End Region

#Region "montos fijos cheques y totales"
            ' PERC and DEDU are computed again so the totals include every concept written since
            ' the first pass. CHEQ is taken before rounding, so it reflects DEDU without REDO.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'depsues de calcular el total y cheques reducimos el total a aplicar patrón
            d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_2pSn_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
#End Region

        Catch ex As Exception
            ' An exception that a called method does not catch itself ends here, and every later
            ' step in the sequence is skipped.
            MessageBox.Show("CLS_PALLADIUM_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub


#End Region

End Class
