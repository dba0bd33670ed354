' Computes one worker's pay items for a period. Each function reads the values captured on one
' concept (Cap1, Cap2, Cap3, Capturado) from the shared CLS_COLLECTION_CONCEPTOS, sets that
' concept's Total and splits it into Exento and Gravado. The functions also add into the
' collection's running concepts PGR1, EXEN, EX17, EX19 and EX21. Exempt limits are multiples of a
' daily rate taken from gPARAMS02, either UMA_Diario or SalarioMinimoDf. Some functions read
' totals that others write (DVAC, 20, 20A), so the values they see depend on the order in which
' they are called. Any exception is shown in a message box, and the function then returns Nothing.
Imports System.Data.OleDb

Partial Public Class CLS_LORVADEX : Implements I_FORMULARIO

    ''' <summary>
    ''' Returns a four-slot array: index 0 is the gross double pay for Dias, index 1 the exempt
    ''' part, index 2 the taxable part, and index 3 is never written. For example, with SueldoDiario
    ''' 1500, a rate of 200, Dias 1 and MontoAnterior 0, the gross is 3000 and the cap is 1000. Half
    ''' of the gross is 1500, which exceeds the cap, so 1000 is exempt and 2000 is taxable.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()

        Try

            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR

            Dim mCONCEPTOS_P As CLS_COLLECTION_CONCEPTOS
            Dim mPorsentaje As Double

            Dim mMontomax As Double

            ' The array holds indices 0 to 3. If Dias is zero or negative, it is returned with
            ' every slot at 0.
            Dim Resultado_Monto As Double() = New Double(3) {}

            If Dias > 0 Then
                ' ExentoUMA picks the rate used for the cap, but the all-exempt test below always
                ' compares against SalarioMinimoDf.
                mPorsentaje = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Rounds Dias up to whole days, so 2.5 becomes 3 and 2 stays 2. The incoming
                ' nExentos value is discarded, and because it is ByVal the caller's copy is
                ' unchanged.
                nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                ' The cap is five daily rates per rounded day, less the exempt amount already given
                ' (MontoAnterior). With a rate of 200, 2.5 days and nothing given, the cap is
                ' 200 * 5 * 3 = 3000.
                mMontomax = mPorsentaje * 5 * nExentos - MontoAnterior
                If mMontomax < 0 Then mMontomax = 0

                'Pago Normal + Pago Policial
                Resultado_Monto(0) = (oTrabajador.SueldoDiario * 2) * (Dias)

                ' A worker earning no more than the minimum wage gets the whole gross as exempt,
                ' and slot 2 stays 0.
                If oTrabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                    Resultado_Monto(1) = Resultado_Monto(0)

                ElseIf (Resultado_Monto(0) / 2) <= mMontomax Then

                    'Exento
                    Resultado_Monto(1) = Resultado_Monto(0) / 2

                    'Gravado
                    Resultado_Monto(2) = Resultado_Monto(0) / 2

                Else

                    'Exento
                    Resultado_Monto(1) = mMontomax

                    'Gravado
                    Resultado_Monto(2) = (Resultado_Monto(0) - mMontomax)

                End If

            End If

            ' If an exception occurs, the Catch block does not return a value, so the caller
            ' receives Nothing instead of an array.
            Return Resultado_Monto

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 12 takes the first nonzero of Cap1, Cap2 and Cap3 as its amount, adds it to PGR1 and
    ''' treats it as fully taxable.
    ''' </summary>
    Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' If all three captures are zero, Total keeps the value it already had, and that
                ' value is still added to PGR1.
                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf .Item("12").Cap2 <> 0 Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf .Item("12").Cap3 <> 0 Then
                    .Item("12").Total = .Item("12").Cap3
                End If
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

            End With

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 13 follows the same rule as concept 12: the first nonzero capture is the Total, it
    ''' is added to PGR1, and all of it is taxable.
    ''' </summary>
    Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 13A follows the same first-nonzero-capture rule, adds to PGR1 and has no exempt
    ''' part.
    ''' </summary>
    Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Cap1 is read as the taxable amount and Cap2 as the exempt amount, and Total is their sum.
    ''' With Cap1 1000 and Cap2 300, Total is 1300, PGR1 grows by 1000 and EXEN grows by 300.
    ''' </summary>
    Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                Dim mGravado As Double
                Dim mExento As Double

                If .Item("14").Cap1 <> 0 Then
                    mGravado = .Item("14").Cap1

                End If

                If .Item("14").Cap2 <> 0 Then
                    mExento = .Item("14").Cap2
                End If

                .Item("14").Total = mGravado + mExento

                ' Only the taxable part goes to PGR1, and the exempt part goes to EXEN.
                .Item("PGR1").Total += mGravado
                .Item("EXEN").Total += mExento


                .Item("14").Exento = mExento
                .Item("14").Gravado = mGravado


            End With

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Cap1 is a number of shifts, each paid at twice SueldoDiario. With Cap1 2 and SueldoDiario
    ''' 400, Total is 1600, and all of it is taxable and added to PGR1.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' Both branches give the same result when Cap1 is zero: Total ends up 0 whether or
                ' not the concept is captured.
                If .Item("15").Capturado = True Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)

                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                .Item("PGR1").Total += .Item("15").Total

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When the concept is captured, Total is the first nonzero of Cap1, Cap2 and Cap3. Otherwise
    ''' Total keeps its incoming value. Either way it is added to PGR1 as fully taxable.
    ''' </summary>
    Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("16").Capturado = True Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1
                    ElseIf .Item("16").Cap2 <> 0 Then
                        .Item("16").Total = .Item("16").Cap2
                    ElseIf .Item("16").Cap3 <> 0 Then
                        .Item("16").Total = .Item("16").Cap3

                    End If
                End If

                .Item("PGR1").Total += .Item("16").Total

                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
            End With

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 17B is either a direct amount (Cap1) or a number of days paid at double SueldoDiario
    ''' (Cap2). Its exempt half is limited by a rate-based cap, and the exempt amount is added into
    ''' EX17.
    ''' </summary>
    Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR

                Dim mCONCEPTOS_P As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPorsentaje As Double
                Dim mMontomax As Double

                ' Here the choice of rate comes from the text field AplicaUma being "SI", not from
                ' the Boolean Exento_UMA used by the other concepts.
                mPorsentaje = IIf(mCONCEPTOS_P.Item("17B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' When the concept is not captured, Total keeps its incoming value. That value is
                ' still split below, but it is not added to PGR1.
                If mCONCEPTOS_P.Item("17B").Capturado Then

                    If mCONCEPTOS_P.Item("17B").Cap1 > 0 Then

                        mCONCEPTOS_P.Item("17B").Total = mCONCEPTOS_P.Item("17B").Cap1
                        mCONCEPTOS_P.Item("PGR1").Total += mCONCEPTOS_P.Item("17B").Total

                    ElseIf mCONCEPTOS_P.Item("17B").Cap2 > 0 Then

                        mCONCEPTOS_P.Item("17B").Total = (mCONCEPTOS_P.Item("17B").Cap2 * .SueldoDiario * 2)
                        mCONCEPTOS_P.Item("PGR1").Total += mCONCEPTOS_P.Item("17B").Total

                    End If

                End If

                ' Exento and Gravado are cleared first, so a zero Total leaves both at 0.
                mCONCEPTOS_P.Item("17B").Exento = 0
                mCONCEPTOS_P.Item("17B").Gravado = 0

                If mCONCEPTOS_P.Item("17B").Total = 0 Then

                Else

                    ' The exempt part is half the total, capped at 5 rates when Cap1 (or, when Cap1 is
                    ' not set, the days in Cap2) is below 2
                    ' and at 10 rates otherwise. With a rate of 250 and a total of 4000 under the
                    ' 5-rate cap, half is 2000 > 1250, so exempt is 1250 and taxable is 2750.
                    If IIf(mCONCEPTOS_P.Item("17B").Cap1 > 0, mCONCEPTOS_P.Item("17B").Cap1, mCONCEPTOS_P.Item("17B").Cap2) < 2 Then

                        If mCONCEPTOS_P.Item("17B").Total / 2 > mPorsentaje * 5 Then
                            mCONCEPTOS_P.Item("17B").Exento = mPorsentaje * 5
                        Else
                            mCONCEPTOS_P.Item("17B").Exento = mCONCEPTOS_P.Item("17B").Total / 2
                        End If

                    Else

                        If mCONCEPTOS_P.Item("17B").Total / 2 > mPorsentaje * 10 Then
                            mCONCEPTOS_P.Item("17B").Exento = mPorsentaje * 10
                        Else
                            mCONCEPTOS_P.Item("17B").Exento = mCONCEPTOS_P.Item("17B").Total / 2
                        End If

                    End If

                    ' EX17 accumulates the exempt part, and Gravado is whatever remains of the
                    ' Total.
                    mCONCEPTOS_P.Item("EX17").Total += mCONCEPTOS_P.Item("17B").Exento
                    mCONCEPTOS_P.Item("17B").Gravado = mCONCEPTOS_P.Item("17B").Total - mCONCEPTOS_P.Item("17B").Exento

                End If

            End With

            Return Nothing

        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the Sunday premium as days times SueldoDiario times PrimaDominical, with one daily
    ''' rate exempt per day. Cap2 days are paid with no checks. Cap1 days are paid only when the
    ''' worker is not excluded by type, department, position or a Sunday rest day.
    ''' </summary>
    Overridable Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR

                Dim mCONCEPTOS_P As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPorsentaje As Double


                ' Captured with both Cap1 and Cap2 at zero, neither inner branch runs, and nothing
                ' is changed.
                If mCONCEPTOS_P.Item("19").Cap1 <> 0 Or mCONCEPTOS_P.Item("19").Cap2 <> 0 Or mCONCEPTOS_P.Item("19").Capturado Then

                    If mCONCEPTOS_P.Item("19").Cap2 <> 0 Then

                        mCONCEPTOS_P.Item("19").Total = mCONCEPTOS_P.Item("19").Cap2 * .SueldoDiario * gPARAMS02.PrimaDominical
                        mPorsentaje = IIf(mCONCEPTOS_P.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' With Cap2 2, SueldoDiario 2000, PrimaDominical 0.25 and a rate of 200,
                        ' the premium is 1000 against a cap of 400. That gives 400 exempt and 600
                        ' taxable. EX19 is overwritten here rather than accumulated.
                        If mCONCEPTOS_P.Item("19").Total > mPorsentaje * mCONCEPTOS_P.Item("19").Cap2 Then
                            mCONCEPTOS_P.Item("EX19").Total() = mPorsentaje * mCONCEPTOS_P.Item("19").Cap2
                            mCONCEPTOS_P.Item("19").Exento = mPorsentaje * mCONCEPTOS_P.Item("19").Cap2
                            mCONCEPTOS_P.Item("19").Gravado = mCONCEPTOS_P.Item("19").Total - mCONCEPTOS_P.Item("19").Exento
                        Else
                            mCONCEPTOS_P.Item("EX19").Total() = mCONCEPTOS_P.Item("19").Total
                            mCONCEPTOS_P.Item("19").Exento = mCONCEPTOS_P.Item("19").Total
                            mCONCEPTOS_P.Item("19").Gravado = mCONCEPTOS_P.Item("19").Total - mCONCEPTOS_P.Item("19").Exento
                        End If

                    ElseIf mCONCEPTOS_P.Item("19").Cap1 <> 0 Then
                        ''--->NO APLICA PAGO a QUIENES SON TIPOS DE TRABAJADOR, DEPARTAMENTOS O PUESTOS EXCLUIDOS
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & .TipoTrabajador.Trim & ",") <> 0 Then
                            ' Each exclusion list is searched for the key wrapped in commas, so a
                            ' key matches only when the list string has a comma on both sides of
                            ' it, including the first and last entries.
                            mCONCEPTOS_P.Item("19").Capturado = False
                        ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & .ClaveDepartamento.Trim & ",") <> 0 Then
                            mCONCEPTOS_P.Item("19").Capturado = False
                        ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & .ClavePuesto.Trim & ",") <> 0 Then
                            mCONCEPTOS_P.Item("19").Capturado = False
                        ' Workers whose first or second rest day is "DOMINGO" get no premium. As
                        ' with the exclusion lists, only Capturado is cleared, and Total, Exento
                        ' and EX19 keep their earlier values.
                        ElseIf .Descanso1.Trim = "DOMINGO" Or .Descanso2.Trim = "DOMINGO" Then
                            mCONCEPTOS_P.Item("19").Capturado = False
                        Else

                            ' The Cap1 path uses the same formula and the same per-day cap as the
                            ' Cap2 path.
                            mCONCEPTOS_P.Item("19").Total = mCONCEPTOS_P.Item("19").Cap1 * .SueldoDiario * gPARAMS02.PrimaDominical
                            mPorsentaje = IIf(mCONCEPTOS_P.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            If mCONCEPTOS_P.Item("19").Total > mPorsentaje * mCONCEPTOS_P.Item("19").Cap1 Then
                                mCONCEPTOS_P.Item("EX19").Total() = mPorsentaje * mCONCEPTOS_P.Item("19").Cap1
                                mCONCEPTOS_P.Item("19").Exento = mPorsentaje * mCONCEPTOS_P.Item("19").Cap1
                                mCONCEPTOS_P.Item("19").Gravado = mCONCEPTOS_P.Item("19").Total - mCONCEPTOS_P.Item("19").Exento
                            Else
                                mCONCEPTOS_P.Item("EX19").Total() = mCONCEPTOS_P.Item("19").Total
                                mCONCEPTOS_P.Item("19").Exento = mCONCEPTOS_P.Item("19").Total
                                mCONCEPTOS_P.Item("19").Gravado = mCONCEPTOS_P.Item("19").Total - mCONCEPTOS_P.Item("19").Exento
                            End If

                        End If

                    End If

                End If

            End With

            Return Nothing

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is Cap1 vacation days times SueldoDiario, or else a direct amount from Cap2 or Cap3.
    ''' If all three are zero, Total is SueldoDiario times DVAC.Total. The result is added to PGR1
    ''' and is fully taxable.
    ''' </summary>
    Overridable Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR

                Dim mCONCEPTOS_P As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If mCONCEPTOS_P.Item("20").Cap1 <> 0 Then

                    mCONCEPTOS_P.Item("20").Total = mCONCEPTOS_P.Item("20").Cap1 * .SueldoDiario
                    ' The captured days are copied into DVAC.Cap1, so code that reads DVAC sees
                    ' the days entered on concept 20.
                    mCONCEPTOS_P.Item("DVAC").Cap1 = mCONCEPTOS_P.Item("20").Cap1

                ElseIf mCONCEPTOS_P.Item("20").Cap2 <> 0 Then

                    mCONCEPTOS_P.Item("20").Total = mCONCEPTOS_P.Item("20").Cap2

                ElseIf mCONCEPTOS_P.Item("20").Cap3 <> 0 Then

                    mCONCEPTOS_P.Item("20").Total = mCONCEPTOS_P.Item("20").Cap3

                ElseIf mCONCEPTOS_P.Item("DVAC").Total > 0 Then
                    ' Uses whatever DVAC.Total holds at the time of the call. If DVAC.Total is not
                    ' positive, Total keeps its incoming value.
                    mCONCEPTOS_P.Item("20").Total = .SueldoDiario * mCONCEPTOS_P.Item("DVAC").Total
                End If

                mCONCEPTOS_P.Item("PGR1").Total += mCONCEPTOS_P.Item("20").Total

                mCONCEPTOS_P.Item("20").Exento = 0
                mCONCEPTOS_P.Item("20").Gravado = mCONCEPTOS_P.Item("20").Total - mCONCEPTOS_P.Item("20").Exento


            End With
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unused vacation is paid at SueldoDiario per day. The days come from Cap1 when the concept is
    ''' captured, and from DVAC.Total otherwise. The result is added to PGR1 as fully taxable.
    ''' </summary>
    Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS


                ' A captured entry with Cap1 of zero still writes DVAC.Cap1, which sets it to 0.
                If .Item("20A").Capturado Then

                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                End If

                .Item("PGR1").Total += .Item("20A").Total

                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses how the vacation premium is computed from gPARAMS02.TipoPrimaVacacional: "P", "A" or
    ''' "C". Any other value leaves concept 21 untouched. The two With blocks have no members used
    ''' inside them.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try


            With mCONCEPTOS

                With mTRABAJADOR


                    'AQUI EVALUAR SI ES PROPOR, ANIV O CAPUT
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If

                End With
            End With


            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The premium is 25% of the vacation pay, or a captured days value, amount or percentage. Its
    ''' exempt part is limited to 15 daily rates per year. When an annual collection is given, the
    ''' portion already used in EX21.AcumuladoAnual is taken off that limit.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                Dim mTopeExento As Double
                Dim mConExentoP As CLS_CONCEPTO
                Dim mTopeExentoSaldo As Double
                ' With a rate of 200, the yearly exempt limit is 3000.
                mTopeExento = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                If .Item("21").Capturado Then

                    If .Item("21").Cap1 <> 0 Then

                        ' Cap1 is read as days, paid at a quarter of SueldoDiario each.
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * 0.25

                    ElseIf .Item("21").Cap2 <> 0 Then

                        .Item("21").Total = .Item("21").Cap2

                    ElseIf .Item("21").Cap3 <> 0 Then

                        'SE TOMA EL PORCENTAJE CAPTURADO Y SE MULTIPLICA POR LOS MONTOS DE VACACIONES Y VAC NO DISFUTADAS
                        'SOLO LOS DEDE COINCIDIR EN EL MISMO ANIO
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)

                    Else

                        .Item("21").Total = 0

                    End If
                Else

                    ' Without a capture, the premium is 25% of the totals already in concepts 20
                    ' and 20A. Those amounts are only included here if they were computed before
                    ' this call.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * 0.25

                End If

                ' EX21 is reset on every call. When Total is not positive, Exento and Gravado of
                ' 21 keep their earlier values.
                .Item("EX21").Total = 0

                If .Item("21").Total > 0 Then


                    If mCONCEPTOSANUALES IsNot Nothing Then
                        mConExentoP = mCONCEPTOSANUALES.Item("EX21")
                        '0CUANDO ES EL INICIO DE AÑO
                        If mPERIODO.IsAnioInicio Then
                            ' At the start of the year, the full limit is available again.
                            mTopeExentoSaldo = mTopeExento
                        Else
                            ' When the limit and the annual accumulation print as the same text,
                            ' nothing remains, even if the two Double values differ slightly.
                            If mTopeExento.ToString = mConExentoP.AcumuladoAnual.ToString Then
                                mTopeExentoSaldo = 0
                            Else
                                mTopeExentoSaldo = mTopeExento - mConExentoP.AcumuladoAnual
                            End If
                        End If

                        ' An annual accumulation above the limit would make the remainder
                        ' negative, so it is floored at 0.
                        If mTopeExentoSaldo < 0 Then
                            mTopeExentoSaldo = 0
                        End If

                        ' The exempt part is the smaller of the remainder and Total. With a limit
                        ' of 3000, 2000 already used and a Total of 1500, the remainder is 1000,
                        ' so 1000 is exempt and 500 is taxable.
                        If mTopeExentoSaldo > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf mTopeExentoSaldo > 0 Then
                            .Item("EX21").Total = mTopeExentoSaldo
                            .Item("21").Exento = mTopeExentoSaldo
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If


                    Else

                        ' Without annual data, the whole limit is applied to this single payment,
                        ' and the exempt part is the smaller of the two.
                        If (mTopeExento > .Item("21").Total) And (.Item("21").Total > 0) Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = mTopeExento
                            .Item("21").Exento = mTopeExento
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    End If

                End If
            End With


            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

End Class
