' Computes the payroll amounts for a set of earning concepts for one worker in one period. Each
' method reads its concept's captured values Cap1, Cap2 and Cap3 from the shared concepts
' collection and writes Total, Exento and Gravado back into it. Most methods also add their result
' into collector concepts in the same collection: PGR1 takes taxable amounts, and EX17, EX21 and
' EXEN take exempt amounts; because these are added with +=, running a method twice adds its
' amount twice. Exemption caps come from the global gPARAMS02 parameters, either the daily UMA or
' the minimum wage. The vacation premium reads the totals of concepts 20 and 20A, and
' p_21_PRIMA_VACACIONAL_ picks one of two premium methods from a global setting. Every method
' catches its own exceptions and shows them in a message box instead of passing them on.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_MELVIZO : Implements I_FORMULARIO

    'ANTICIPO_SUELDO
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Total is the first nonzero of Cap1, Cap2 and Cap3, taken as an amount. If all three are
        ' zero, Total keeps whatever it already held, and that value is still added to PGR1. The
        ' whole amount is taxable, so Exento is 0 and Gravado equals Total. The function sets no
        ' return value, so callers get Nothing.
        Try
            With mCONCEPTOS
                '*********************ANTICIPO SUELDO 
                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf .Item("12").Cap2 <> 0 Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf .Item("12").Cap3 <> 0 Then
                    .Item("12").Total = .Item("12").Cap3
                End If
                ' PGR1 is a running sum across concepts, so each call adds this amount once more.
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
            '*********************ANTICIPO SUELDO 
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    'GRATIFICACIONES
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The first nonzero capture becomes Total, all of it taxable and summed into PGR1; with no
        ' capture the prior Total is reused.
        Try
            With mCONCEPTOS
                '*********************GRATIFICACIONES
                If .Item("13").Cap1 <> 0 Then
                    .Item("13").Total = .Item("13").Cap1
                ElseIf .Item("13").Cap2 <> 0 Then
                    .Item("13").Total = .Item("13").Cap2
                ElseIf .Item("13").Cap3 <> 0 Then
                    .Item("13").Total = .Item("13").Cap3
                End If
                .Item("PGR1").Total += .Item("13").Total
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            End With
            '*********************GRATIFICACIONES
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function
    'GRATIFICACION_ESPECIAL
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The same first-nonzero rule applies to concept 13A, which is fully taxable and added to
        ' PGR1.
        Try
            With mCONCEPTOS
                '*********************GRATIFICACION_ESPECIAL
                If .Item("13A").Cap1 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap1
                ElseIf .Item("13A").Cap2 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap2
                ElseIf .Item("13A").Cap3 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap3
                End If
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
            '*********************GRATIFICACION_ESPECIAL
        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function
    'RETROACTIVO
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Both locals start at 0 on each call, so an uncaptured Cap1 or Cap2 contributes nothing.
        Dim ImpTotales As Double
        Dim ImpExento As Double
        Try

            With mCONCEPTOS

                ' Cap1 and Cap2 are read independently rather than as alternatives, and Total is
                ' their sum; for example, Cap1 1000 and Cap2 200 give a Total of 1200.
                If .Item("14").Cap1 <> 0 Then
                    ImpExento = .Item("14").Cap1
                End If
                If .Item("14").Cap2 <> 0 Then
                    ImpTotales = .Item("14").Cap2
                End If
                .Item("14").Total = ImpExento + ImpTotales
                '*********************RETROACTIVO
                .Item("PGR1").Total += ImpExento
                .Item("EXEN").Total += ImpTotales
                .Item("14").Exento = ImpTotales
                .Item("14").Gravado = ImpExento
                '*********************RETROACTIVO

            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function
    'TURNOS_DOBLES
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A double shift is paid at twice the daily salary per captured shift: 3 shifts at a
        ' SueldoDiario of 400 give 3 × 800 = 2400.
        Try
            With mCONCEPTOS
                '*********************TURNOS_DOBLES
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = (.Item("15").Cap1) * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = (.Item("15").Cap1) * (mTRABAJADOR.SueldoDiario * 2)
                End If


                ' The result is fully taxable and is added to PGR1.
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
                '*********************TURNOS_DOBLES
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    'COMPENSACIONES
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' IMSS_UMA is a daily-salary threshold derived from UMA: with a UMA_Diario of
                    ' 100 it is 20 / 8.33 × 100, about 240.10.
                    Dim UMA_DIARIO As Double = gPARAMS02.UMA_Diario
                    Dim IMSS_UMA As Double = ((UMA_DIARIO * 0.2) / 8.33) * 100
                    ' A captured concept takes the first nonzero of Cap1, Cap2 and Cap3 as its
                    ' amount. If the concept is not captured, Total keeps its prior value at this
                    ' point.
                    If .Item("16").Capturado Then
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Cap1
                        ElseIf .Item("16").Cap2 <> 0 Then
                            .Item("16").Total = .Item("16").Cap2
                        ElseIf .Item("16").Cap3 <> 0 Then
                            .Item("16").Total = .Item("16").Cap3
                        End If
                    End If

                    ' Workers whose type code starts with "S" and whose daily salary exceeds
                    ' IMSS_UMA get an extra 20% of the daily UMA for each day in DVIG's Total; UMA
                    ' 100 and DVIG 15 add 300. This branch tests Cap1, not the captured flag, so
                    ' an amount taken from Cap2 or Cap3 is replaced rather than added to.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" And mTRABAJADOR.SueldoDiario > IMSS_UMA Then
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Total + (UMA_DIARIO * 0.2 * .Item("DVIG").Total)
                        Else
                            .Item("16").Total = (UMA_DIARIO * 0.2 * .Item("DVIG").Total)
                        End If
                    End If
                    '*********************COMPENSACIONES
                    .Item("PGR1").Total += .Item("16").Total
                    ' The amount is fully taxable; it has already been summed into PGR1 on the
                    ' line above.
                    .Item("16").Exento = 0
                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                    '*********************COMPENSACIONES
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function
    'FESTIVO TRABAJADO CAPTURADO
    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '*********************FESTIVO TRABAJADO 2
                Dim SALARIO_MINIMO_DF As Double = IIf(.Item("17B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Only a captured concept sets Total from Cap1 and adds it to PGR1. Otherwise
                ' Total keeps its prior value and is not added to PGR1, yet the exemption below
                ' still runs on it.
                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                    .Item("PGR1").Total += .Item("17B").Total
                End If
                ' Exento and Gravado are cleared first, so a zero Total leaves both at 0.
                .Item("17B").Exento = 0
                .Item("17B").Gravado = 0
                If .Item("17B").Total <> 0 Then
                    ' Half of Total is exempt, capped at 5 times the base when Cap1 is below 2 and
                    ' at 10 times the base otherwise. With a base of 100, a Total of 1200 and Cap1
                    ' of 1, half is 600, which is above 500, so Exento is 500 and Gravado is 700.
                    If .Item("17B").Cap1 < 2 Then
                        If .Item("17B").Total / 2 > (SALARIO_MINIMO_DF * 5) Then
                            .Item("17B").Exento = (SALARIO_MINIMO_DF * 5)
                        Else
                            .Item("17B").Exento = (.Item("17B").Total / 2)
                        End If
                    Else
                        If .Item("17B").Total / 2 > (SALARIO_MINIMO_DF * 10) Then
                            .Item("17B").Exento = (SALARIO_MINIMO_DF * 10)
                        Else
                            .Item("17B").Exento = (.Item("17B").Total / 2)
                        End If
                    End If

                    ' EX17 accumulates the exempt part across calls.
                    .Item("EX17").Total += .Item("17B").Exento
                    .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
                End If
                '*********************FESTIVO TRABAJADO 2
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try
    End Function
    'PRIMA_DOMINICAL
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    '***************************PRIMA_DOMINICAL
                    Dim SALARIO_MINIMO_DF As Double

                    ' The concept is processed when Cap1 or Cap2 holds days or the captured flag
                    ' is set. Cap2 takes priority over Cap1, and if only the flag is set, nothing
                    ' is written.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        If .Item("19").Cap2 <> 0 Then
                            ' Pay is days × daily salary × the PrimaDominical factor from the
                            ' parameters. The exempt part is capped at one base wage per day
                            ' worked, with Exento_UMA choosing UMA over the minimum wage.
                            .Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                            SALARIO_MINIMO_DF = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (SALARIO_MINIMO_DF * .Item("19").Cap2) Then
                                ' EX19 is overwritten, not accumulated, and this concept is not
                                ' added to PGR1 anywhere in this method.
                                .Item("EX19").Total = (SALARIO_MINIMO_DF * .Item("19").Cap2)
                                .Item("19").Exento = (SALARIO_MINIMO_DF * .Item("19").Cap2)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ' Only the Cap1 path checks the exclusions below; days in Cap2 are paid
                        ' without them.
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' The exclusion lists are comma-separated strings, and the key is
                            ' searched for wrapped in commas. An entry therefore matches only if
                            ' the list also has commas around it, including before the first entry
                            ' and after the last. InStr returns a position, and any nonzero
                            ' position counts as True.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                                ' An excluded worker has the captured flag cleared and the
                                ' function returns at once, leaving Total, Exento, Gravado and
                                ' EX19 as they were.
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Workers whose first or second rest day is Sunday get no premium.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            .Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                            SALARIO_MINIMO_DF = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Example: a daily salary of 500, 2 Sundays and a factor of 0.25 give
                            ' a Total of 250. With a base of 200 the cap is 400, so all 250 is
                            ' exempt and Gravado is 0.
                            If .Item("19").Total > (SALARIO_MINIMO_DF * .Item("19").Cap1) Then
                                .Item("EX19").Total = (SALARIO_MINIMO_DF * .Item("19").Cap1)
                                .Item("19").Exento = (SALARIO_MINIMO_DF * .Item("19").Cap1)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If
                    '***************************PRIMA_DOMINICAL
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
    'VACACIONES
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    '*********************VACACIONES
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3
                    Else
                        ' With no capture, DVAC's Total supplies the days. If it is not positive,
                        ' Total keeps its prior value, which is still added to PGR1.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        End If
                    End If

                    .Item("PGR1").Total += .Item("20").Total
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                    '*********************VACACIONES
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    'VACACIONES_NO_DISFRUTADAS
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '*********************VACACIONES NO DISFRUTADAS
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    ' When the concept is not captured, the days come from DVAC's Total, with no
                    ' check on its sign.
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                End If
                ' The result is fully taxable and is added to PGR1.
                .Item("PGR1").Total += .Item("20A").Total
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                '*********************VACACIONES NO DISFRUTADAS
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function
    'PRIMA_VACACIONAL
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            ' "P" routes to the proportional premium and "A" to the anniversary
                            ' premium; any other value computes nothing. The nested With blocks
                            ' add no member access in this method.
                            If gPARAMS02.TipoPrimaVacacional = "P" Then
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    'PRIMA_VACACIONAL_PROPORCIONAL
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                             ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS

                            Dim tmpc21 As Double
                            Dim SMO As Double
                            Dim myConcepto As CLS_CONCEPTO

                            ' SMO is the yearly ceiling on the exempt premium: 15 times UMA or 15
                            ' times the minimum wage, chosen by Exento_UMA.
                            SMO = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            If .Item("21").Capturado Then

                                ' Cap1 holds days paid at 25% of the daily salary, and Cap2 holds
                                ' a fixed amount. Cap3 holds a percentage of the vacation pay in
                                ' concepts 20 and 20A, so those must already be computed; Cap3 of
                                ' 30 with 20 and 20A totalling 4000 gives 1200.
                                If .Item("21").Cap1 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * 0.25
                                ElseIf .Item("21").Cap2 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap2
                                ElseIf .Item("21").Cap3 <> 0 Then
                                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                                Else
                                    .Item("21").Total = 0
                                End If
                            Else
                                ' When the concept is not captured, the premium is 25% of concepts
                                ' 20 and 20A combined.
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * 0.25
                            End If
                            ' EX21 is reset on each call. A zero Total therefore leaves EX21 at 0
                            ' and leaves Exento and Gravado untouched.
                            .Item("EX21").Total = 0

                            If .Item("21").Total > 0 Then
                                ' When yearly accumulations are available, only the part of SMO
                                ' not yet used this year can be exempt. At the start of the year
                                ' the full SMO is available.
                                If Not mCONCEPTOSANUALES Is Nothing Then
                                    myConcepto = mCONCEPTOSANUALES.Item("EX21")
                                    If mPERIODO.IsAnioInicio Then
                                        tmpc21 = SMO
                                    ElseIf (SMO.ToString = myConcepto.AcumuladoAnual.ToString) Then
                                        tmpc21 = 0
                                    Else
                                        tmpc21 = SMO - myConcepto.AcumuladoAnual
                                    End If
                                    If tmpc21 < 0 Then tmpc21 = 0
                                    ' Example: an SMO of 1500 with 1200 already accumulated leaves
                                    ' 300. A Total of 1000 then gives Exento 300 and Gravado 700.
                                    If tmpc21 > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    ElseIf tmpc21 > 0 Then
                                        .Item("EX21").Total = tmpc21
                                        ' Only this partial-exemption branch adds the taxable
                                        ' remainder to PGR1. The fully exempt and fully taxable
                                        ' branches leave PGR1 unchanged.
                                        .Item("PGR1").Total += (.Item("21").Total - tmpc21)
                                        .Item("21").Exento = tmpc21
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else 'tmpc21 = 0
                                        .Item("EX21").Total = 0
                                        .Item("21").Exento = 0
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If


                                Else
                                    ' Without yearly data, SMO caps the exemption for this call
                                    ' alone.
                                    If .Item("21").Total > SMO Then
                                        .Item("EX21").Total = SMO
                                        .Item("21").Exento = (SMO)
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If

                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays the vacation premium when the anniversary of the worker's hire falls inside a checking
    ''' window set by Frecuencia_PrimaVac. Seniority in years selects, from the dbTIPOSINTEGRACION
    ''' table, the vacation days and premium percent for the worker type. The premium is then split
    ''' into exempt and taxable parts against the yearly SMO ceiling, as in the proportional method,
    ''' and EX21 is finally added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dias_vaca As Integer = 0
            ' porcen_prima is an Integer, so a percentage read from the table is converted to a
            ' whole number on assignment.
            Dim porcen_prima As Integer = 0
            Dim dr As DataRow()
            Dim fi_sueldo As Date
            Dim antigue As Double
            Dim FI As Date
            Dim FF As Date
            Dim DU As String
            Dim Validar As Boolean = False

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS
                            Dim SMO As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            Dim tmpc21 As Double
                            Dim myConcepto As CLS_CONCEPTO
                            ' #12:00:00 AM# is the default Date value, so an unset FechaIngreso
                            ' falls back to FechaAlta.
                            fi_sueldo = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                            'si no es año bisiesto la fecha ingreso sea menor hasta 28 de febrero.
                            If Not mPERIODO.IsBisiesto And fi_sueldo.Day.ToString = "29" And fi_sueldo.Month.ToString = "2" Then
                                fi_sueldo = fi_sueldo.AddDays(-1)
                            End If

                            ' DU is the hire anniversary in the period's fiscal year, built as
                            ' day/month/year text. Like the FI and FF text below, it is converted
                            ' to a Date on use, so the conversion follows the current culture's
                            ' date order.
                            DU = fi_sueldo.Day.ToString & "/" & fi_sueldo.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim

                            ' "PA" checks every period against the period's own start and end
                            ' dates.
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                                FI = mPERIODO.FechaInicial
                                FF = mPERIODO.FechaFinal
                                Validar = True
                            End If


                            ' "IM" and "FM" use the whole accumulation month as the window but
                            ' check only in the month's first or last period, respectively. With
                            ' no matching setting, Validar stays False and no premium is computed.
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                FI = "1" & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                                FF = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                                If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                                    Validar = True
                                End If
                                If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                    Validar = True
                                End If
                            End If

                            ' The premium is computed only for a worker hired before the window
                            ' starts whose anniversary lies inside the window, with FI and FF
                            ' included.
                            If Validar And fi_sueldo < FI And FI <= DU And FF >= DU Then
                                ' Seniority counts the days from hire to two months before the
                                ' period start, divides by 365, truncates and adds 1: 2130 days
                                ' give 5.84, then 5, then 6.
                                antigue = DateDiff(DateInterval.Day, fi_sueldo, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                                antigue = CType(Decimal.Truncate(antigue), Decimal)
                                antigue += 1

                                ' Quotes in the worker type are doubled so the filter expression
                                ' stays well formed; antiguedad is compared as text.
                                dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & antigue & "'")

                                ' With no matching row, days and percent stay 0, so Total becomes
                                ' 0.
                                If dr.Length > 0 Then
                                    dias_vaca = dr(0)("dias_vacaciones")
                                    porcen_prima = dr(0)("porcentaje_prima")
                                End If

                                ' Example: 12 days at a daily salary of 400 with a 25 percent
                                ' premium give 1200.
                                .Item("21").Total = (dias_vaca * mTRABAJADOR.SueldoDiario) * (porcen_prima / 100)

                                If Not mCONCEPTOSANUALES Is Nothing Then
                                    myConcepto = mCONCEPTOSANUALES.Item("EX21")
                                    If mPERIODO.IsAnioInicio Then
                                        tmpc21 = SMO
                                    ElseIf (SMO.ToString.Trim = myConcepto.AcumuladoAnual.ToString.Trim) Then
                                        tmpc21 = 0
                                    Else
                                        tmpc21 = SMO - myConcepto.AcumuladoAnual
                                    End If
                                    If tmpc21 < 0 Then tmpc21 = 0
                                    If tmpc21 > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    ElseIf tmpc21 > 0 Then
                                        .Item("EX21").Total = tmpc21
                                        .Item("21").Exento = tmpc21
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    ElseIf tmpc21 = 0 Then
                                        .Item("EX21").Total = 0
                                        .Item("21").Exento = 0
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If

                                Else
                                    If .Item("21").Total > SMO Then
                                        .Item("EX21").Total = SMO
                                        .Item("21").Exento = (SMO)
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If

                            End If

                            ' This line runs on every call, even when the anniversary test fails,
                            ' so it adds whatever EX21 already holds to EXEN.
                            .Item("EXEN").Total += .Item("EX21").Total
                        End With

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

End Class
