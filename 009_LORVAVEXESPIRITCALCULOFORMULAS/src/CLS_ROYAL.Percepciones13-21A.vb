' Computes the period amounts for payroll perception concepts 13 through 21A and splits each total
' into an exempt part (Exento) and a taxed part (Gravado = Total − Exento). Each function reads
' the concept's captured values Cap1, Cap2 and Cap3 and its Capturado flag from the shared concept
' collection, using the code as the key. It writes Total, Exento and Gravado back into that
' concept and adds amounts into accumulator concepts such as PGR1, EXEN, EX17, EX19 and EX21.
' Exempt limits come from the global gPARAMS02, based on either the UMA daily value or the minimum
' wage. Because accumulators are increased with +=, each function must run once per collection,
' and 20 and 20A must run before the proportional vacation premium that reads them.
Imports System.Windows.Forms

Partial Public Class CLS_ROYAL
    Implements I_FORMULARIO


    '//CUANDO VIENE EN LA NOMINA EN 0 SE CALCULA
    '//SI VIENE CAPTURADO SE RESPETA EL IMPORTE CAPTURADO
    '//SIN TOPES EXENTOS SE GRAVA T0D0


    '//CUANDO VIENE EN LA NOMINA EN 0 SE CALCULA
    '//SI VIENE CAPTURADO SE RESPETA EL IMPORTE CAPTURADO
    '//SIN TOPES EXENTOS SE GRAVA T0D0

    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' The first nonzero captured value wins, in the order Cap1, then Cap2, then Cap3. For
        ' example, Cap1=0, Cap2=1500 and Cap3=200 give a Total of 1500. When all three are zero,
        ' Total keeps whatever value it already had.
        Try

            With mCONCEPTOS
                If .Item("13").Cap1 <> 0 Then
                    .Item("13").Total = .Item("13").Cap1
                ElseIf .Item("13").Cap2 <> 0 Then
                    .Item("13").Total = .Item("13").Cap2
                ElseIf .Item("13").Cap3 <> 0 Then
                    .Item("13").Total = .Item("13").Cap3
                End If


                ' Whatever Total holds is added to the PGR1 running total. Exento is forced to 0,
                ' so the whole amount is taxed and Gravado equals Total.
                .Item("PGR1").Total += .Item("13").Total
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento

            End With


        Catch ex As Exception
            ' Any exception is only shown to the user, and the function then returns normally.
            ' Updates made to the collection before the failure stay in place.
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Uses the same Cap1→Cap2→Cap3 priority, PGR1 accumulation and fully taxed split as concept
    ''' 13, applied to concept 13A.
    ''' </summary>
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("13A").Cap1 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap1
                ElseIf .Item("13A").Cap2 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap2
                ElseIf .Item("13A").Cap3 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap3
                End If


                ' This adds Total to PGR1 even when no captured value was found, so a Total left
                ' over in 13A is counted as well.
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Cap1 holds a salary part and Cap2 an aguinaldo part, and the two are routed differently. For
    ''' example, Cap1=800 and Cap2=300 give Total 1100, add 800 to PGR1 and 300 to EXEN, and set
    ''' Exento=300 and Gravado=800.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            With mCONCEPTOS

                ' Both locals start at 0, so a part that was not captured adds nothing to Total or
                ' to either accumulator.
                Dim sueldo As Double
                Dim aguinaldo As Double

                If .Item("14").Cap1 <> 0 Then
                    sueldo = .Item("14").Cap1
                End If

                If .Item("14").Cap2 <> 0 Then
                    aguinaldo = .Item("14").Cap2
                End If

                .Item("14").Total = sueldo + aguinaldo

                .Item("PGR1").Total += sueldo
                .Item("EXEN").Total += aguinaldo

                .Item("14").Exento = aguinaldo
                .Item("14").Gravado = sueldo


            End With


        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The amount is days times twice the daily salary. For example, Cap1=2 and SueldoDiario=400
    ''' give 2 × 800 = 1600.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            With mCONCEPTOS

                ' For a captured concept with Cap1 zero, Cap2 is taken directly as the amount. For
                ' a concept that is not captured, Cap1 is still used as the day count, so a zero
                ' Cap1 gives a Total of 0.
                If .Item("15").Capturado = True Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = .Item("15").Cap2
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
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
    ''' Follows the same priority rule as concept 13: the first nonzero of Cap1, Cap2 or Cap3
    ''' becomes Total, and the whole amount is added to PGR1 and taxed.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                      ByVal mPERIODO As CLS_PERIODO, _
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' The text "SI" in AplicaUma selects the UMA daily value as the base, and any
                ' other value selects the minimum wage. IIf evaluates both arguments and returns
                ' an Object, which is converted to Double here.
                Dim SalarioExento As Double = IIf(.Item("17B").AplicaUma = "SI", _
                                                     gPARAMS02.UMA_Diario, _
                                                     gPARAMS02.SalarioMinimoDf)

                ' Only a captured concept takes Cap1 as Total and adds it to PGR1. When the
                ' concept is not captured, Total keeps its prior value, and the exempt split below
                ' is still computed from it.
                If .Item("17B").Capturado = True Then

                    .Item("17B").Total = .Item("17B").Cap1
                    .Item("PGR1").Total += .Item("17B").Total

                End If


                ' Both parts are reset before the early exit, so a zero Total leaves Exento and
                ' Gravado at 0.
                .Item("17B").Exento = 0
                .Item("17B").Gravado = 0

                ' Exit Try skips the rest of the block and leaves the function without touching
                ' EX17.
                If .Item("17B").Total = 0 Then
                    Exit Try
                End If

                ' Cap1 is compared with 2 to pick the exempt ceiling: 5 times the base below 2,
                ' otherwise 10 times the base. The exempt amount is half of Total, limited by that
                ' ceiling. For example, with Cap1=Total=1600 and a base of 100, the ceiling is
                ' 1000 and half the total is 800, so Exento=800 and Gravado=800.
                If .Item("17B").Cap1 < 2 Then
                    If .Item("17B").Total / 2 > (SalarioExento * 5) Then
                        .Item("17B").Exento = (SalarioExento * 5)
                    Else
                        .Item("17B").Exento = .Item("17B").Total / 2
                    End If
                Else
                    If .Item("17B").Total / 2 > (SalarioExento * 10) Then
                        .Item("17B").Exento = (SalarioExento * 10)
                    Else
                        .Item("17B").Exento = .Item("17B").Total / 2
                    End If
                End If


                ' The computed exempt amount is added into EX17.
                .Item("EX17").Total += .Item("17B").Exento

                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable, so a derived class can replace this calculation.
    ''' </summary>
    Public Overridable Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim SalarioExento As Double

        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    ' Or does not short-circuit, so all three conditions are evaluated. The method
                    ' does nothing unless a day count was captured or the Capturado flag is set.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then

                        ' A nonzero Cap2 takes priority and skips the exclusion checks that apply
                        ' to the Cap1 path below.
                        If .Item("19").Cap2 <> 0 Then

                            ' Total is days × daily salary × the PrimaDominical factor, and the
                            ' exempt limit is base × days. For example, Cap2=2, SueldoDiario=500
                            ' and PrimaDominical=0.25 give a Total of 250. With a base of 100 the
                            ' limit is 200, so Exento=200 and Gravado=50. EX19 is overwritten
                            ' here, not added to.
                            .Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                            SalarioExento = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            If .Item("19").Total > (SalarioExento * .Item("19").Cap2) Then
                                .Item("EX19").Total = (SalarioExento * .Item("19").Cap2)
                                .Item("19").Exento = (SalarioExento * .Item("19").Cap2)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If

                        ElseIf .Item("19").Cap1 <> 0 Then

                            ' Each exclusion list is a comma-delimited string, and the key is
                            ' wrapped in commas so that only a whole entry matches. The first and
                            ' last entries match only if the list itself starts and ends with a
                            ' comma. A match clears Capturado and exits, leaving Total, Exento and
                            ' EX19 unchanged.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Try
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Try
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Try
                            End If

                            ' A worker whose first or second rest day is "DOMINGO" is excluded in
                            ' the same way.
                            If (mTRABAJADOR.Descanso1.Trim = "DOMINGO") Or (mTRABAJADOR.Descanso2.Trim = "DOMINGO") Then
                                .Item("19").Capturado = False
                                Exit Try
                            End If


                            ' Uses the same formula and exempt limit as the Cap2 branch, with Cap1
                            ' as the number of days.
                            .Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                            SalarioExento = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            If .Item("19").Total > (SalarioExento * .Item("19").Cap1) Then
                                .Item("EX19").Total = (SalarioExento * .Item("19").Cap1)
                                .Item("19").Exento = (SalarioExento * .Item("19").Cap1)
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
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    ' For a captured concept, Cap1 days are paid at the daily salary and also
                    ' copied into DVAC.Cap1; if Cap1 is zero, Cap2 is taken as the amount. For a
                    ' concept that is not captured, the day count comes from DVAC.Total, and only
                    ' a positive value replaces Total.
                    If .Item("20").Capturado = True Then

                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        End If
                    End If

                    ' The whole amount is taxed. Exento is 0, so Gravado equals Total.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function


    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' In the captured case with Cap1 zero, Total is set to 0 and DVAC.Cap1 is also set
                ' to 0, since it copies Cap1.
                If .Item("20A").Capturado = True Then

                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If

                Else

                    ' In the case that is not captured, the DVAC.Total day count is used without a
                    ' positivity check, so a zero count gives a Total of 0.
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total

                End If

                ' Added to PGR1 and fully taxed, like concept 13.
                .Item("PGR1").Total += .Item("20A").Total
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function

    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)


        Try

            With mCONCEPTOS

                ' The yearly exempt limit is 15 times the base. What has already been exempted
                ' this year in EX21 from the annual collection is subtracted, and the result is
                ' floored at 0.
                Dim tmpExentoPrimaVac As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                tmpExentoPrimaVac -= mCONCEPTOSANUALES.Item("EX21").AcumuladoAnual
                If tmpExentoPrimaVac < 0 Then
                    tmpExentoPrimaVac = 0
                End If

                ' A captured premium uses only Cap2 as the amount. Cap1 and Cap3 are ignored on
                ' this path.
                If .Item("21").Capturado = True Then

                    'VIENE CAPTURADA LA PRIMA VACACIONAL
                    If .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    Else
                        .Item("21").Total = 0
                    End If

                    ' EX21 is reset first, so a Total that is not positive leaves EX21 at 0 and
                    ' does not touch Exento or Gravado.
                    .Item("EX21").Total = 0

                    If .Item("21").Total > 0 Then

                        ' For example, a base of 100 gives a limit of 1500. If 1200 has already
                        ' been accumulated, 300 remains, so a Total of 500 yields Exento=300 and
                        ' Gravado=200.
                        If (tmpExentoPrimaVac > .Item("21").Total) Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = tmpExentoPrimaVac
                            .Item("21").Exento = tmpExentoPrimaVac
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    End If

                Else

                    ' A premium that is not captured is computed by one of the two helpers below,
                    ' depending on TipoPrimaVacacional: "P" for proportional or "A" for
                    ' anniversary. Any other value computes nothing.
                    If gPARAMS02.TipoPrimaVacacional = "P" Then

                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, _
                                       mPERIODO, _
                                       mCONCEPTOS, _
                                       mCONCEPTOSANUALES)

                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then

                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, _
                                       mPERIODO, _
                                       mCONCEPTOS, _
                                       mCONCEPTOSANUALES)

                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim ExentoDisponible As Double


        Try

            With mCONCEPTOS

                ' This is the full yearly limit. The amount already used is subtracted only in the
                ' annual-collection branch below.
                Dim tmpExentoPrimaVac As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                If .Item("21").Capturado = True Then

                    'VIENE CAPTURADA LA PRIMA VACACIONAL
                    If .Item("21").Cap1 <> 0 Then
                        ' Cap1 is a day count paid at 25% of the daily salary, Cap2 is a fixed
                        ' amount, and Cap3 is a percentage of the vacation pay in concepts 20 and
                        ' 20A.
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * 0.25
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If


                Else

                    ' The premium is 25% of the period's vacation pay, so 20 and 20A must already
                    ' be computed. For example, a 20 Total of 2000 and a 20A Total of 0 give 500.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * 0.25

                End If

                If Not mCONCEPTOSANUALES Is Nothing Then

                    With mCONCEPTOSANUALES.Item("EX21")

                        ' At the start of the year the whole limit is available. If the annual
                        ' accumulated amount equals the limit when both are compared as text,
                        ' nothing is left. Otherwise the difference is left, floored at 0.
                        If mPERIODO.IsAnioInicio Then
                            ExentoDisponible = tmpExentoPrimaVac

                        ElseIf tmpExentoPrimaVac.ToString() = .AcumuladoAnual.ToString() Then
                            ExentoDisponible = 0

                        Else
                            ExentoDisponible = tmpExentoPrimaVac - .AcumuladoAnual
                        End If

                        If ExentoDisponible < 0 Then
                            ExentoDisponible = 0
                        End If

                        ' There are three outcomes. When more exempt room remains than the Total,
                        ' the whole premium is exempt. When some room remains, it is used up and
                        ' the rest is taxed. When no room remains, the whole premium is taxed.
                        If ExentoDisponible > mCONCEPTOS.Item("21").Total Then
                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                        ElseIf ExentoDisponible > 0 Then
                            mCONCEPTOS.Item("EX21").Total = ExentoDisponible
                            mCONCEPTOS.Item("21").Exento = ExentoDisponible
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                        Else
                            mCONCEPTOS.Item("EX21").Total = 0
                            mCONCEPTOS.Item("21").Exento = 0
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                        End If

                    End With

                Else

                    ' Without annual data, the full yearly limit is applied to this period alone.
                    If tmpExentoPrimaVac < .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = tmpExentoPrimaVac
                        .Item("21").Exento = tmpExentoPrimaVac
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                End If
                ' This runs on every path, adding this period's EX21 into EXEN.
                .Item("EXEN").Total += .Item("EX21").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function


    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim dias_vacaciones As Integer = 0
        Dim porcentaje_prima As Integer = 0
        Dim antiguedad As Double
        Dim FIngreso As DateTime

        Dim ExentoDisponible As Double
        Dim DiaMesIngreso As String
        Dim FechaInicio As DateTime
        Dim FechaFinal As DateTime
        Dim bPeriodoAplicaOtorgaAguinaldo As Boolean = False


        Try

            With mCONCEPTOS

                Dim tmpExentoPrimaVac As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' A FechaIngreso equal to Nothing means the DateTime default value, and in that
                ' case FechaAlta is used instead.
                FIngreso = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                ' A 29 February hire date is moved to 28 February in a year that is not a leap
                ' year, so the anniversary string built next names a real date.
                If Not mPERIODO.IsBisiesto And FIngreso.Day.ToString = "29" And FIngreso.Month.ToString = "2" Then
                    FIngreso = FIngreso.AddDays(-1)
                End If

                ' The anniversary in the period's year is built as day/month/year text. CDate
                ' later parses it using the current culture's date order.
                DiaMesIngreso = FIngreso.Day.ToString & "/" & FIngreso.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim

                ' Frequency "PA" uses the period's own dates, and every period qualifies. "IM" and
                ' "FM" use the whole month MesAcumula, but qualify only in the month's first
                ' period or last period respectively. Any other frequency leaves the flag False,
                ' so no premium is computed.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    FechaInicio = mPERIODO.FechaInicial
                    FechaFinal = mPERIODO.FechaFinal
                    bPeriodoAplicaOtorgaAguinaldo = True
                End If

                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    FechaInicio = CDate("1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                    FechaFinal = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        bPeriodoAplicaOtorgaAguinaldo = True
                    End If
                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        bPeriodoAplicaOtorgaAguinaldo = True
                    End If
                End If

                ' The premium is paid only when the hire date is before the window start and the
                ' anniversary falls inside the window. For example, a hire date of 15/3/2018 and a
                ' window of 1/3/2024–31/3/2024 qualify through the 15/3/2024 anniversary.
                If bPeriodoAplicaOtorgaAguinaldo = True And FIngreso < FechaInicio And FechaInicio <= CDate(DiaMesIngreso) And FechaFinal >= CDate(DiaMesIngreso) Then

                    ' Seniority is the number of whole 365-day years from hire to two months
                    ' before the period start, plus 1. For example, 15/3/2018 to 1/1/2024 is 2118
                    ' days, which is 5.8 years; that truncates to 5 and gives 6.
                    antiguedad = DateDiff(DateInterval.Day, FIngreso, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                    antiguedad = Decimal.Truncate(antiguedad)
                    antiguedad += 1

                    Dim rowstbl() As System.Data.DataRow

                    ' The days and percentage are looked up by worker type and seniority, with
                    ' single quotes doubled in the type. When no row matches, both stay 0 and the
                    ' premium is 0.
                    rowstbl = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & antiguedad & "'")

                    If rowstbl.Length > 0 Then

                        dias_vacaciones = rowstbl(0).Item("dias_vacaciones")
                        porcentaje_prima = rowstbl(0).Item("porcentaje_prima")

                    End If

                    ' For example, 12 days × 400 × 25/100 gives 1200.
                    .Item("21").Total = (dias_vacaciones * mTRABAJADOR.SueldoDiario) * (porcentaje_prima / 100)

                    ' The exempt split follows the same remaining-room rule as the proportional
                    ' method, including the text comparison against the annual accumulated amount.
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        With mCONCEPTOSANUALES.Item("EX21")

                            If mPERIODO.IsAnioInicio Then
                                ExentoDisponible = tmpExentoPrimaVac

                            ElseIf tmpExentoPrimaVac.ToString.Trim = .AcumuladoAnual.ToString.Trim Then
                                ExentoDisponible = 0

                            Else
                                ExentoDisponible = tmpExentoPrimaVac - .AcumuladoAnual
                            End If

                            If ExentoDisponible < 0 Then
                                ExentoDisponible = 0
                            End If

                            If ExentoDisponible > mCONCEPTOS.Item("21").Total Then
                                mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                            ElseIf ExentoDisponible > 0 Then
                                mCONCEPTOS.Item("EX21").Total = ExentoDisponible
                                mCONCEPTOS.Item("21").Exento = ExentoDisponible
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                            ElseIf ExentoDisponible = 0 Then
                                mCONCEPTOS.Item("EX21").Total = 0
                                mCONCEPTOS.Item("21").Exento = 0
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                            End If

                        End With

                    Else

                        ' Without annual data, the full yearly limit is applied to this period
                        ' alone.
                        If tmpExentoPrimaVac < .Item("21").Total And .Item("21").Total > 0 Then
                            .Item("EX21").Total = tmpExentoPrimaVac
                            .Item("21").Exento = tmpExentoPrimaVac
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    End If

                End If
                ' This line sits outside the anniversary check, so when that check fails it adds
                ' whatever EX21 already holds into EXEN.
                .Item("EXEN").Total += .Item("EX21").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function


    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            With mCONCEPTOS


                ' When both are nonzero, Cap1 days are paid at the daily salary times Cap2
                ' percent. For example, 6 × 500 × 25/100 gives 750. Otherwise a nonzero Cap3 is
                ' taken as the amount. If the concept is not captured or matches neither case,
                ' Total keeps its prior value.
                If .Item("21A").Capturado = True Then

                    If .Item("21A").Cap1 <> 0 AndAlso .Item("21A").Cap2 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21A").Cap2 / 100)
                    ElseIf .Item("21A").Cap3 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap3
                    End If
                End If


                ' The amount is added to PGR1 and fully taxed, with Exento set to 0.
                .Item("PGR1").Total += .Item("21A").Total

                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

End Class
