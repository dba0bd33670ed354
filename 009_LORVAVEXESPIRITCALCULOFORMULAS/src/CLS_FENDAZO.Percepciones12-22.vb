' These functions work out payroll perception concepts held in a CLS_COLLECTION_CONCEPTOS keyed by
' string codes. Each reads its own item's capture fields Cap1 to Cap3 and the Capturado flag, then
' writes Total, Exento and Gravado. Most of them also add to shared running items such as "PGR1"
' and "EXEN", and rates and limits come from gPARAMS02. Because all functions write into the same
' collection, call order matters: 21 reads the totals of 20 and 20A, and 20 changes concept "02".
' Each function catches its own exceptions and shows them in a message box, so a failure stops
' only that concept, partway through, and the caller never sees it.
Imports Espirit_INVERT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_FENDAZO : Implements I_FORMULARIO


    ''' <summary>
    ''' Total is the first non-zero of Cap1, Cap2 and Cap3, in that order. For example, Cap1=0,
    ''' Cap2=500, Cap3=300 gives 500. When all three are zero, Total keeps whatever it already held,
    ''' and that value is still added to PGR1.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS


                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf .Item("12").Cap2 <> 0 Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf .Item("12").Cap3 <> 0 Then
                    .Item("12").Total = .Item("12").Cap3
                End If

                ' PGR1 is a running sum, so every call adds this total again; running the function
                ' twice for the same worker counts the concept twice.
                .Item("PGR1").Total += .Item("12").Total
                ' With Exento forced to zero, Gravado always equals Total for this concept.
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Uses the same first-non-zero capture rule as concept 12, applied to concept "13", and the
    ''' whole amount is Gravado.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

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

        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Uses the same first-non-zero capture rule, applied to concept "13A", and the whole amount is
    ''' added to PGR1 as Gravado.
    ''' </summary>
    Public Function p_13A_GRATIFICACION_ESPECIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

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

        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Unlike the single-amount concepts, Cap1 and Cap2 are read independently and may both be set:
    ''' Cap1 is the Gravado part and Cap2 the Exento part. For example, Cap1=1000 and Cap2=200 give
    ''' Total 1200, with PGR1 increased by 1000 and EXEN by 200.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' Both locals start at zero, so an empty capture contributes nothing to either
                ' running total.
                Dim dblEXENTO As Double
                Dim dblGRAVADO As Double

                If .Item("14").Cap1 <> 0 Then
                    dblGRAVADO = .Item("14").Cap1
                End If

                If .Item("14").Cap2 <> 0 Then
                    dblEXENTO = .Item("14").Cap2
                End If

                .Item("14").Total = dblGRAVADO + dblEXENTO
                .Item("PGR1").Total += dblGRAVADO
                .Item("EXEN").Total += dblEXENTO

                .Item("14").Exento = dblEXENTO
                .Item("14").Gravado = dblGRAVADO

            End With

        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Pay is Cap1 days at double the daily wage; for example, Cap1=3 with SueldoDiario=400 gives
    ''' 2400.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' The uncaptured branch and the captured, non-zero branch give the same formula.
                ' Only a captured entry with Cap1=0 is forced to a Total of 0.
                If .Item("15").Capturado = False Then
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                End If


                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Applies the first-non-zero capture rule to concept "16" and treats the whole amount as
    ''' Gravado.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("16").Cap1 <> 0 Then
                    .Item("16").Total = .Item("16").Cap1
                ElseIf .Item("16").Cap2 <> 0 Then
                    .Item("16").Total = .Item("16").Cap2
                ElseIf .Item("16").Cap3 <> 0 Then
                    .Item("16").Total = .Item("16").Cap3
                End If

                .Item("PGR1").Total += .Item("16").Total
                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' The premium is days × SueldoDiario × gPARAMS02.PrimaDominical. Cap2 days take precedence and
    ''' skip every exclusion check, while Cap1 days go through the exclusion checks first. The
    ''' exempt part is capped per day at UMA_Diario or SalarioMinimoDf, depending on Exento_UMA.
    ''' This function writes EX19 but does not add to PGR1 or EXEN.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    ' Returns early when nothing is entered. A captured item with both days at
                    ' zero passes this test but matches neither branch below, so its values stay
                    ' unchanged.
                    If .Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And .Item("19").Capturado = False Then
                        Exit Function
                    End If

                    If .Item("19").Cap2 <> 0 Then

                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim Prima_Exento As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' Example: Cap2=2, SueldoDiario=500 and PrimaDominical=0.25 give Total
                        ' 250. With a per-day cap of 100 the limit is 200, so Exento=200 and
                        ' Gravado=50.
                        If .Item("19").Total > Prima_Exento * .Item("19").Cap2 Then
                            .Item("EX19").Total = Prima_Exento * .Item("19").Cap2
                            .Item("19").Exento = Prima_Exento * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    ElseIf .Item("19").Cap1 <> 0 Then

                        ' The worker's key is wrapped in commas before the search, so the
                        ' parameter list must also have leading and trailing commas for its first
                        ' and last entries to match (",A,B," matches "A"). An excluded worker gets
                        ' Capturado cleared and keeps the Total it already had.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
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

                        ' Workers whose first or second rest day is Sunday receive no premium from
                        ' captured Cap1 days.
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                        Dim Prima_Exento As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' Same cap as the Cap2 branch, but multiplied by the Cap1 days.
                        If .Item("19").Total > Prima_Exento * .Item("19").Cap1 Then
                            .Item("EX19").Total = Prima_Exento * .Item("19").Cap1
                            .Item("19").Exento = Prima_Exento * .Item("19").Cap1

                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Pay is vacation days × SueldoDiario, taking days from the first non-zero of Cap1, Cap2 and
    ''' Cap3, and otherwise from DVAC.Total. Only Cap1 also records its days into DVAC, so after a
    ''' Cap2 or Cap3 entry the weekly adjustment below uses whatever DVAC already held.
    ''' </summary>
    Public Function p_20_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Total = .Item("20").Cap1
                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total

                    End If

                    ' For weekly periods, one extra unit is added to concept 02's Cap1 for every
                    ' six vacation days. Concept 02's Total then grows by SueldoDiario times the
                    ' full updated Cap1. For example, DVAC=6 with Cap1 starting at 0 and
                    ' SueldoDiario=400 adds 1 to Cap1 and SEPD and adds 400 to 02's Total.
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        If .Item("DVAC").Total > 0 Then

                            .Item("02").Cap1 += .Item("DVAC").Total / 6
                            .Item("02").Total += mTRABAJADOR.SueldoDiario * .Item("02").Cap1
                            .Item("SEPD").Total += .Item("02").Cap1

                        End If

                    End If

                    .Item("PGR1").Total += .Item("20").Total
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Captured entries use Cap1 as days or Cap2 as an amount. Otherwise the amount is accrued in
    ''' proportion to days worked from the last anniversary through FechaBaja.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mTRABAJADOR
            With mCONCEPTOS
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

                        '**** Se calcula el monto *********
                        Dim dteAniversario = fnUltimoAniversario(mTRABAJADOR.FechaIngreso)

                        ' If FechaBaja falls before the date given by fnUltimoAniversario, the
                        ' start moves back one year so the counted span starts before the
                        ' termination date.
                        If mTRABAJADOR.FechaBaja < dteAniversario Then
                            dteAniversario = DateAdd(DateInterval.Year, -1, dteAniversario)
                        End If

                        ' The day count includes both ends. For example, a start of 1 March and
                        ' FechaBaja of 31 March give 31 days. With PrestacionVacaciones=12 that is
                        ' 12/365×31 ≈ 1.019 days, and with SueldoDiario=400 the amount is ≈
                        ' 407.67.
                        Dim intDias As Integer = DateDiff(DateInterval.Day, dteAniversario, mTRABAJADOR.FechaBaja) + 1
                        Dim dblDiasVac = mTRABAJADOR.PrestacionVacaciones / 365 * intDias
                        Dim dblMontoVac = dblDiasVac * mTRABAJADOR.SueldoDiario
                        Dim dblMontoPrimaVac = dblDiasVac * (mTRABAJADOR.PrestacionPrimaVacacional / 100)
                        Dim dblTotalVac = .Item("20A").Total + dblMontoPrimaVac


                        ' Cap1 is overwritten with the computed days, so later readers see days
                        ' and not a captured value.
                        .Item("20A").Cap1 = dblDiasVac
                        .Item("20A").Total = dblMontoVac

                        .Item("PGR1").Total += dblMontoVac

                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    End If

                Catch ex As Exception
                    MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
                End Try

            End With
        End With

    End Function


    ''' <summary>
    ''' Dispatches on TipoPrimaVacacional: "P" runs the proportional calculation and "A" runs the
    ''' anniversary one. Any other value leaves concept 21 untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES

                            If MOD_GLOBAL.gPARAMS02.TipoPrimaVacacional = "P" Then
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf MOD_GLOBAL.gPARAMS02.TipoPrimaVacacional = "A" Then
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


    ''' <summary>
    ''' Total comes from a capture or defaults to 25% of the totals of 20 and 20A, so those concepts
    ''' must be computed first. The exempt allowance is 15 times the minimum wage from
    ''' GetSalarioMinimo_. When annual concepts are supplied, that allowance is reduced by EX21's
    ''' AcumuladoAnual, except in a period flagged IsAnioInicio.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS

                            Dim dblEXENTO_Raya As Double

                            Dim dbl15SM As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                            If .Item("21").Capturado Then

                                If .Item("21").Cap1 <> 0 Then
                                    ' Cap1 holds days, paid at 25% of the daily wage.
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * 0.25
                                ElseIf .Item("21").Cap2 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap2
                                ElseIf .Item("21").Cap3 <> 0 Then
                                    Dim dblTotal As Double
                                    With mCONCEPTOS
                                        ' Cap3 is a percentage of the vacation totals; for
                                        ' example, 20=4000, 20A=0 and Cap3=25 give 1000.
                                        dblTotal = .Item("20").Total + .Item("20A").Total
                                        .Item("21").Total = (dblTotal) * (.Item("21").Cap3 / 100)
                                    End With

                                Else
                                    .Item("21").Total = 0
                                End If

                            Else
                                With mCONCEPTOS
                                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * 0.25
                                End With

                            End If

                            If Not mCONCEPTOSANUALES Is Nothing Then

                                Dim objc As CLS_CONCEPTO

                                objc = mCONCEPTOSANUALES.Item("EX21")

                                If mPERIODO.IsAnioInicio Then
                                    dblEXENTO_Raya = dbl15SM
                                Else
                                    ' The values are compared by their text form. When the text
                                    ' matches, the allowance is zero; otherwise the accumulated
                                    ' exempt amount is subtracted.
                                    If dbl15SM.ToString = objc.AcumuladoAnual.ToString Then
                                        dblEXENTO_Raya = 0
                                    Else
                                        dblEXENTO_Raya = dbl15SM - objc.AcumuladoAnual
                                    End If
                                End If

                                ' Clamps to zero so that exempt amounts already accumulated beyond
                                ' the limit never produce a negative allowance.
                                If dblEXENTO_Raya < 0 Then dblEXENTO_Raya = 0


                                ' Example: with an allowance of 600 and a Total of 1000, EX21=600,
                                ' PGR1 grows by 400 and Gravado is 400. With an allowance of 3000,
                                ' all 1000 is Exento and PGR1 is not touched.
                                If dblEXENTO_Raya >= .Item("21").Total Then

                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                ElseIf dblEXENTO_Raya > 0 Then

                                    .Item("EX21").Total = dblEXENTO_Raya
                                    .Item("PGR1").Total += .Item("21").Total - dblEXENTO_Raya
                                    .Item("21").Exento = dblEXENTO_Raya
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    ' With no allowance left, a token 0.01 is recorded as
                                    ' exempt and the rest of the total is taxable.
                                    .Item("EX21").Total = 0.01
                                    .Item("21").Exento = 0.01
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If

                            Else

                                ' Without annual data, the full 15-minimum-wage limit applies to
                                ' this payment alone. A zero Total falls to the else branch and
                                ' yields zeros.
                                If dbl15SM <= .Item("21").Total And .Item("21").Total > 0 Then
                                    .Item("EX21").Total = dbl15SM
                                    .Item("PGR1").Total += .Item("21").Total - dbl15SM
                                    .Item("21").Exento = dbl15SM
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If

                            End If

                            ' EXEN accumulates whichever EX21 Total the chosen branch set,
                            ' including the 0.01 token.
                            .Item("EXEN").Total += .Item("EX21").Total

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays the premium only in the period that contains the worker's anniversary. Days and
    ''' percentage come from dbTIPOSINTEGRACION for the worker type and years of service, and the
    ''' exemption is split against the same 15-minimum-wage allowance as the proportional method.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Prima_Aniversario As Integer = 0
        Dim Dias_preparatoria As Integer = 0
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS

                            Dim dblEXENTO_Raya As Double

                            Dim dbl15SM As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                            ' When FechaIngreso is Nothing, meaning the default Date, FechaAlta is
                            ' used as the start date instead.
                            Dim dtFechaAniversario As Date = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                            ' The anniversary counts only when the start date is before the
                            ' period start and its day and month, set in the period's year,
                            ' fall within the period. Otherwise concept 21 is left
                            ' unchanged.
                            Dim dtAniversarioPeriodo As Date = dtFechaAniversario.AddYears(mPERIODO.FechaInicial.Year - dtFechaAniversario.Year)
                            ' For periods that span a year end, the anniversary is retried in the
                            ' end year. For example, with a period from 28 Dec to 10 Jan and a
                            ' start date of 5 Jan, the start-year 5 Jan falls before 28 Dec, so
                            ' the end-year 5 Jan is used and lies inside the period.
                            If dtAniversarioPeriodo < mPERIODO.FechaInicial Then dtAniversarioPeriodo = dtFechaAniversario.AddYears(mPERIODO.FechaFinal.Year - dtFechaAniversario.Year)
                            If dtFechaAniversario < mPERIODO.FechaInicial And mPERIODO.FechaInicial <= dtAniversarioPeriodo And dtAniversarioPeriodo <= mPERIODO.FechaFinal Then
                                Dim Antiguedad As Double = 0

                                ' Service is measured up to two months before the period start,
                                ' then divided by 365, truncated and increased by one. For
                                ' example, a start of 10 Mar 2015 and a period starting 9 Mar 2020
                                ' give 1766 days, 4.84, then 4, then 5.
                                Antiguedad = DateDiff(DateInterval.Day, dtFechaAniversario, mPERIODO.FechaInicial.AddMonths(-2)) / 365

                                Antiguedad = Decimal.Truncate(Antiguedad)
                                Antiguedad += 1
                                ' Single quotes in the worker type are doubled so the filter
                                ' expression stays valid. When no row matches, both values stay 0
                                ' and Total becomes 0.
                                Dim arr() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & Antiguedad & "'")
                                If arr.Length > 0 Then
                                    Prima_Aniversario = arr(0).Item("dias_vacaciones")
                                    Dias_preparatoria = arr(0).Item("porcentaje_prima")
                                End If

                                ' Example: 12 days × 400 × 25/100 gives 1200. Both table values
                                ' are held in Integer variables, so any fractional percentage is
                                ' rounded to a whole number.
                                .Item("21").Total = Prima_Aniversario * mTRABAJADOR.SueldoDiario * (Dias_preparatoria / 100)

                                If Not mCONCEPTOSANUALES Is Nothing Then

                                    Dim objc As CLS_CONCEPTO

                                    objc = mCONCEPTOSANUALES.Item("EX21")

                                    If mPERIODO.IsAnioInicio Then
                                        dblEXENTO_Raya = dbl15SM
                                    Else
                                        dblEXENTO_Raya = dbl15SM - objc.AcumuladoAnual

                                    End If

                                    If dblEXENTO_Raya < 0 Then dblEXENTO_Raya = 0


                                    ' Uses a strict comparison; when the allowance equals Total,
                                    ' the else branch gives the same Exento and adds zero to PGR1.
                                    ' A zero allowance makes the whole Total go to PGR1 as
                                    ' Gravado.
                                    If dblEXENTO_Raya > .Item("21").Total Then

                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                    Else

                                        .Item("EX21").Total = dblEXENTO_Raya
                                        .Item("PGR1").Total += .Item("21").Total - dblEXENTO_Raya
                                        .Item("21").Exento = dblEXENTO_Raya
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                    End If


                                Else

                                    If dbl15SM <= .Item("21").Total And .Item("21").Total > 0 Then
                                        .Item("EX21").Total = dbl15SM
                                        .Item("PGR1").Total += .Item("21").Total - dbl15SM
                                        .Item("21").Exento = dbl15SM
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If

                                End If


                            End If

                            ' This line also runs when the anniversary test failed, and then it
                            ' adds whatever EX21's Total already holds.
                            .Item("EXEN").Total += .Item("EX21").Total

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured entry uses Cap1 days at the Cap2 percentage of the daily wage, and only when both
    ''' are non-zero; otherwise it uses Cap3 as an amount. For example, Cap1=10, Cap2=25 and
    ''' SueldoDiario=400 give 1000. If neither rule applies, Total keeps its previous value.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("21A").Capturado Then

                        If .Item("21A").Cap1 <> 0 AndAlso .Item("21A").Cap2 <> 0 Then
                            .Item("21A").Total = .Item("21A").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21A").Cap2 / 100)
                        ElseIf .Item("21A").Cap3 <> 0 Then
                            .Item("21A").Total = .Item("21A").Cap3
                        End If

                    End If

                    ' Runs whether or not the item was captured, so any earlier Total is added to
                    ' PGR1 as fully Gravado.
                    .Item("PGR1").Total += .Item("21A").Total
                    .Item("21A").Exento = 0
                    .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' A captured entry takes Cap1 as the amount. Otherwise the bonus comes from the worker's row
    ''' in gdtDATOsEXTRAS and is paid only in half-month periods for specific worker keys. This
    ''' function does not add to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If .Item("22").Capturado Then
                            .Item("22").Total = .Item("22").Cap1
                        Else
                            Dim dblBONO As Double = 0
                            ' Single quotes in the key are doubled for the filter. Only the first
                            ' matching row is read, and a DBNull bonus becomes 0.
                            Dim ARR() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")

                            If ARR.Length > 0 Then
                                dblBONO = IIf(DBNull.Value.Equals(ARR(0).Item("bono_productividad")) = False, ARR(0).Item("bono_productividad"), 0)
                            End If

                            ' Categories starting with "Q" qualify. The bonus is set for three
                            ' fixed keys in sequence 2 and for one key in sequence 1, and every
                            ' other worker keeps the Total it already had.
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                                If mPERIODO.SecuenciaActual = 2 Then
                                    If mTRABAJADOR.Clave.Trim = "000006" Or mTRABAJADOR.Clave.Trim = "000199" Or mTRABAJADOR.Clave.Trim = "000307" Then
                                        .Item("22").Total = dblBONO
                                    End If
                                Else
                                    If mPERIODO.SecuenciaActual = 1 Then
                                        If mTRABAJADOR.Clave.Trim = "000302" Then
                                            .Item("22").Total = dblBONO
                                        End If
                                    End If
                                End If
                            End If


                        End If

                        .Item("22").Exento = 0
                        .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try


    End Function

End Class
