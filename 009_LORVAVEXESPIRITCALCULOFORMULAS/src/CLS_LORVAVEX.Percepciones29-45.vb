' Calculates, for one worker and one period, the amount, exempt part and taxed part of a series of
' payroll concepts kept in a concept collection keyed by code strings such as "29", "42" or
' "EX30". Each method takes the total from captured values (the first nonzero of Cap1, Cap2, Cap3)
' or from a formula over day counts held as other concepts' totals ("DVIG", "DAUS", "DPEND"…), the
' worker's daily salary and rates in gPARAMS02. Several methods add their taxed remainder into
' shared accumulator concepts ("PGR1", "PGR2", "PSGR") with +=, so each should run once per
' calculation. p_44 and p_44A read the total of "42", and p_44Z sums and then zeroes "44", "44A"
' and "28", so call order matters: 42, then 44, then 44A, then 44Z.
Partial Public Class CLS_LORVAVEX
    Implements I_FORMULARIO
    ''' <summary>
    ''' Concept "29" is fully taxed and its total is added to PGR1. When all three captured values
    ''' are zero, Total keeps whatever value it already held.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 has priority, then Cap2, then Cap3. For example, Cap1 = 0, Cap2 = 500 and
                ' Cap3 = 800 give Total 500.
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                ' PGR1 is a running total shared with other concepts, so calling this method twice
                ' adds the amount twice.
                .Item("PGR1").Total += .Item("29").Total

                ' Exento is forced to zero, so Gravado equals Total.
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With

            Exit Function
        Catch ex As Exception
            ' Any exception, such as a missing key in the collection, is shown in a message box
            ' and is not rethrown. Values already written before the failure stay in the
            ' collection.
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overridable, so a derived class can replace this calculation. The total is capped for
    ''' exemption by 30 days of UMA or minimum wage, less the exempt amount already accumulated for
    ''' the year in mANUALES "EX30". The taxed excess goes into PGR2, and the exempt part is written
    ''' both to "30".Exento and to concept "EX30".
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("30").Capturado = True Then
                    If .Item("30").Cap1 <> 0 Then
                        ' On the captured path Cap1 is a number of days priced at the daily
                        ' salary, while Cap2 is taken as an amount. For example, Cap1 = 15 and
                        ' SueldoDiario = 400 give 6000. When the concept is not captured, Cap1 is
                        ' priced the same way.
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                ' The Exento_UMA flag chooses the daily base. With UMA_Diario = 100 the yearly
                ' exempt cap is 3000. IIf evaluates both branches before choosing.
                Dim MontoExento As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                ' Subtracting AcumuladoAnual makes the 30-day cap apply across all payments in the
                ' year. If 1000 was already exempted, 2000 remains.
                MontoExento -= mANUALES.Item("EX30").AcumuladoAnual

                ' The value is floored at zero, for the case where earlier payments already used
                ' more than the cap.
                MontoExento = IIf(MontoExento < 0, 0, MontoExento)
                If MontoExento = 0 Then MontoExento = 0

                ' Trace with remaining cap 2000: a Total of 6000 gives EX30 = Exento = 2000,
                ' Gravado 4000 and PGR2 += 4000. A Total of 1500 takes the else branch and is
                ' fully exempt.
                If .Item("30").Total > MontoExento Then
                    .Item("EX30").Total = MontoExento
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = MontoExento
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' When the whole amount fits under the cap, the difference added to PGR2 is
                    ' zero.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same exempt/taxed split as p_30, but with a 15-day cap and no subtraction of
    ''' accumulated amounts. When the concept is not captured, Total is left as it was before the
    ''' call.
    ''' </summary>
    Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only the captured path assigns Total. If Capturado is False, the split below
                ' works on the existing Total.
                If .Item("31").Capturado = True Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                End If

                ' With UMA_Diario = 100 the cap is 1500. A Total of 2000 then yields Exento 1500,
                ' Gravado 500 and PGR2 += 500.
                Dim MontoExento As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                If .Item("31").Total > MontoExento Then
                    .Item("EX31").Total = MontoExento
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = MontoExento
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The premium comes from captured values or from a category-dependent rate in gPARAMS02
    ''' prorated by days. Only the computed value is capped at the daily value times the "DNOM"
    ''' days, and the whole premium is taxed.
    ''' </summary>
    Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' An AplicaUma of exactly "SI" selects UMA_Diario; any other text selects
            ' SalarioMinimoDf.
            Dim mValor_UMA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mValor_UMA20 As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mDiasNomina As Double = mCONCEPTOS.Item("DNOM").Total
            ' The cap is the daily value times the payroll days, for example 100 × 15 = 1500.
            Dim mLimiteExento As Double = mValor_UMA * mDiasNomina
            With mCONCEPTOS.Item("40")

                ' Captured amounts bypass the mLimiteExento cap, because that cap sits inside the
                ' non-captured branch.
                If .Capturado = True Then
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
                    ' Category "C" uses the Cp/Cc parameters and any other category uses Sp/Sc. In
                    ' both cases the positive rate ending in p wins over the one ending in c. When
                    ' both are zero, Total keeps its prior value.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            ' The paid days are DVIG − DAUS + DPEND. For example, a value of 100,
                            ' a rate of 0.1, DVIG 15, DAUS 2 and DPEND 0 give 100 × 0.1 × 13 =
                            ' 130.
                            .Total = mValor_UMA * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            ' For category "C" the fixed amount is used as is, with no proration
                            ' by days.
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = mValor_UMA * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            ' Sc is treated as a 15-day amount and prorated by day. For example,
                            ' Sc = 300 with 13 paid days gives 300 / 15 × 13 = 260.
                            .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                        End If
                    End If
                    ' Because the test is >=, a total equal to the cap is simply reassigned. For
                    ' example, 2000 against a cap of 1500 becomes 1500.
                    If .Total >= mLimiteExento Then .Total = mLimiteExento
                End If


                ' No accumulator concept is updated here, unlike in p_29, p_30 and p_31.
                .Exento = 0
                .Gravado = .Total - .Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors p_40 for concept "41" using the PremioAsistencia parameters, including the same
    ''' "DNOM" cap on computed values and full taxation.
    ''' </summary>
    Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mValor_UMA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mValor_UMA20 As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mDiasNomina As Double = mCONCEPTOS.Item("DNOM").Total
            Dim mLimiteExento As Double = mValor_UMA * mDiasNomina
            With mCONCEPTOS.Item("41")


                If .Capturado = True Then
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
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            .Total = mValor_UMA * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        ' Outside category "C" the order is reversed from p_40. When both Sc and
                        ' Sp are positive, the prorated Sc amount is used here.
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = mValor_UMA * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                        End If
                    End If

                    ' The cap is only reached on the non-captured path, as in p_40.
                    If .Total >= mLimiteExento Then .Total = mLimiteExento
                End If


                ' The whole amount is taxed, and no accumulator is touched.
                .Exento = 0
                .Gravado = .Total - .Exento


            End With


        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The savings-fund amount comes from Cap1 or from base days × daily salary × rate. It is
    ''' capped by a prorated limit, and the exempt part is limited by the remaining monthly
    ''' exemption. The method then writes "42", "EX42" and adds the taxed part to "PSGR". When
    ''' MOD_CALCULO is "F", vacation days are dropped, and the whole concept is zeroed unless it is
    ''' flagged IsFiniquito.
    ''' </summary>
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Try

            ' Within the innermost With, every leading-dot reference such as .Item resolves to
            ' mCONCEPTOS. The outer With blocks are shadowed for .Item.
            With mPERIODO

                With mTRABAJADOR
                    With mANUALES
                        With mCONCEPTOS

                            Dim mValor_UMA20 As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            Dim mExentoMensual As Double
                            Dim mDiasVacaciones As Double
                            ' The exempt base uses the Exento_UMA flag, while the limit above uses
                            ' the AplicaUma text. The two choices are independent.
                            Dim mExentoUMA As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim mDiasBase As Double
                            mDiasVacaciones = .Item("DVAC").Total


                            ' In "F" mode vacation days count neither toward the limit nor toward
                            ' the base days.
                            If MOD_CALCULO = "F" Then mDiasVacaciones = 0

                            Dim mDiasCotizados As Double
                            Dim NoPagados As Double
                            Dim PorcentajeFondoAhorro As Double
                            Dim MontoFondoAhorro As Double

                            Dim mLimite As Double

                            ' With a daily value of 100 the monthly figure is 100 × 30 × 10 × 0.13
                            ' = 3900. The next line turns it into 130 per day and multiplies by
                            ' DNOM + vacation + SEPD + DPEND + DIASO days, so 15 days give 1950.
                            mLimite = (mValor_UMA20 * 30) * 10 * 0.13
                            mLimite = (mLimite / 30) * (.Item("DNOM").Total + mDiasVacaciones + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                            ' This uses the same formula on the exempt base. The monthly exempt
                            ' amount already accumulated in "EX42" is then subtracted and the
                            ' result floored at zero; for example, 3900 − 1000 = 2900.
                            mExentoMensual = (mExentoUMA * 30) * 10 * 0.13

                            mExentoMensual -= mANUALES.Item("EX42").AcumuladoMensual

                            mExentoMensual = IIf(mExentoMensual <= 0, 0, mExentoMensual)


                            If mPERIODO.Dias = 1 Then
                            End If
                            ' The captured path reads only Cap1 and does not apply mLimite; only
                            ' the monthly exempt cap limits it.
                            If mCONCEPTOS.Item("42").Capturado Then
                                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                    MontoFondoAhorro = mCONCEPTOS.Item("42").Total
                                Else
                                    MontoFondoAhorro = 0
                                    mCONCEPTOS.Item("42").Total = MontoFondoAhorro
                                End If
                                ' And evaluates both operands. In "F" mode a concept not flagged
                                ' IsFiniquito is cleared and marked as not captured, so everything
                                ' that follows works with zero.
                                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                                    MontoFondoAhorro = 0
                                    mCONCEPTOS.Item("42").Cap1 = MontoFondoAhorro
                                    mCONCEPTOS.Item("42").Cap2 = MontoFondoAhorro
                                    mCONCEPTOS.Item("42").Cap3 = MontoFondoAhorro
                                    mCONCEPTOS.Item("42").Total = MontoFondoAhorro
                                    mCONCEPTOS.Item("42").Capturado = False
                                End If
                                ' Exento is the smaller of the amount and the remaining monthly
                                ' exemption.
                                If MontoFondoAhorro > mExentoMensual Then
                                    .Item("42").Exento = mExentoMensual
                                Else
                                    .Item("42").Exento = MontoFondoAhorro
                                End If

                            Else


                                ' The comma-wrapped key is searched in a comma-separated list.
                                ' Entries only match if the list also has leading and trailing
                                ' commas: ",10,20," matches "10", but "10,20" does not. An early
                                ' exit leaves "42", "EX42" and "PSGR" untouched.
                                If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                                'D I A S     D E    B A S E 
                                mDiasBase = .Item("DVIG").Total + mDiasVacaciones + .Item("SEPD").Total + .Item("DPEND").Total

                                'D I A S     C O T I Z A D O S
                                mDiasCotizados = mDiasVacaciones + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total

                                'D I A S     N O     P A G A D O S
                                NoPagados = .Item("DAUS").Total - .Item("DIASO").Total

                                'D I A S     D E     B A S E   A C U M U L A D O S
                                mDiasBase = .Item("DVIG").Total + mDiasCotizados - NoPagados
                                ' mDiasBase ends as DVIG + (vacation + DIASC + DPEND + SEPD) −
                                ' (DAUS − DIASO). For example, DVIG 15, DAUS 3, DIASO 1 and the
                                ' rest 0 give 13. Negative results are clamped to zero.
                                If mDiasBase <= 0 Then mDiasBase = 0

                                ' Only the first character of TipoTrabajador is checked: "S"
                                ' selects FondoAhorroSp, and anything else selects FondoAhorroCp.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    PorcentajeFondoAhorro = gPARAMS02.FondoAhorroSp
                                Else
                                    PorcentajeFondoAhorro = gPARAMS02.FondoAhorroCp
                                End If

                                ' For example, 400 × 13 × 0.1 = 520.
                                MontoFondoAhorro = mTRABAJADOR.SueldoDiario * mDiasBase * PorcentajeFondoAhorro
                                ' On this path Cap1 holds the base days rather than an amount.
                                .Item("42").Cap1 = mDiasBase

                                ' This provisional Total is overwritten after the cap is applied.
                                .Item("42").Total = MontoFondoAhorro
                                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                                    MontoFondoAhorro = 0
                                    mCONCEPTOS.Item("42").Cap1 = MontoFondoAhorro
                                    mCONCEPTOS.Item("42").Cap2 = MontoFondoAhorro
                                    mCONCEPTOS.Item("42").Cap3 = MontoFondoAhorro
                                    mCONCEPTOS.Item("42").Total = MontoFondoAhorro
                                    mCONCEPTOS.Item("42").Capturado = False
                                End If


                                'Revisamos si el monto es mayor, se ajustara al limite por 10 salarios minimos
                                If MontoFondoAhorro > mLimite Then MontoFondoAhorro = mLimite
                                ' Exempt amount is taken after capping to mLimite. With 520
                                ' against a remaining exemption of 2900, the whole 520 is exempt.
                                If MontoFondoAhorro > mExentoMensual Then
                                    .Item("42").Exento = mExentoMensual
                                Else
                                    .Item("42").Exento = MontoFondoAhorro
                                End If

                            End If

                            ' On both paths Total becomes the final capped amount, EX42 mirrors
                            ' Exento, and PSGR grows by the taxed remainder.
                            .Item("42").Total = MontoFondoAhorro
                            .Item("EX42").Total = .Item("42").Exento
                            .Item("PSGR").Total += .Item("42").Total - .Item("EX42").Total

                        End With


                    End With


                End With

            End With


        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The returned worker savings are fully exempt. They come from the first nonzero captured
    ''' value, or from saldo "54" plus the current "42" total. EX44 is assigned with =, which resets
    ''' it, so this method must run before p_44A, which adds to EX44.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("44")
                If .Capturado = True Then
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
                    ' If saldo "54" is missing, Total and Exento keep their prior values before
                    ' "42" is added. For example, a saldo of 5000 and a "42" total of 520 give
                    ' 5520, all exempt.
                    If mSALDOS.Item("54") IsNot Nothing Then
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
    ''' Same as p_44 but for the company part, reading saldo "54A". The exempt amount is added to
    ''' EX44 on both paths, so after p_44 runs EX44 holds the combined exemption.
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("44A")
                If .Capturado = True Then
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
                    ' A captured amount is added to EX44, as on the calculated path.
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else

                    ' A missing "54A" saldo leaves Total and Exento at their prior values before
                    ' the "42" total is added.
                    If mSALDOS.Item("54A") IsNot Nothing Then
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
    ''' Combines "44", "44A" and "28" into "44Z" and then zeroes those three totals, so running it a
    ''' second time without capture yields 0. When the concept is captured but all three values are
    ''' zero, "44Z".Total keeps its prior value.
    ''' </summary>
    Function p_44Z_LIQFAEMPTRAB_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado = True Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' Only the Total fields are cleared; the Exento values and EX44 keep what p_44 and
                ' p_44A wrote.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0


                ' "44Z" carries neither an exempt nor a taxed part.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0


            End With

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Meal vouchers are paid in concept "45", with the exempt part kept in "49" and mirrored to
    ''' "EX49", and the taxed part added to PSGR. Calculated vouchers only exist for CategoriaFactor
    ''' "S"; any other category without a captured value leaves every concept untouched.
    ''' </summary>
    Function p_45_ValesDespensa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mANUALES

                        With mCONCEPTOS

                            Dim mDiasBase As Double
                            Dim mDiasBaseAcumulados As Double
                            Dim NoPagados As Double
                            Dim MontoValeDespensa As Double
                            mDiasBase = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                            NoPagados = .Item("DAUS").Total - .Item("DIASO").Total
                            ' For example, DVIG 15, DAUS 2 and the others 0 give 13 base days.
                            mDiasBase = mDiasBase - NoPagados

                            ' A worker hired inside the period gets calendar days from the hire
                            ' date to period end, counting both ends, and absences are ignored.
                            ' For example, hired on the 10th with the period ending on the 15th
                            ' gives 5 + 1 = 6 days.
                            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                                mDiasBase = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            End If

                            mDiasBaseAcumulados = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                            mDiasBaseAcumulados -= mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASO").AcumuladoMensual

                            Dim tDIASMES As Double = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                            Dim mValor_UMA As Double = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim mExentoUMA As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim mLimiteGravado As Double
                            Dim mExentoAcumulado As Double


                            Dim mPorcentajeValesDespensa As Double

                            ' The cap is the daily value times 15 plus DPEND days, for example 100
                            ' × 15 = 1500.
                            mLimiteGravado = mValor_UMA * (15 + mCONCEPTOS.Item("DPEND").Total)
                            mExentoAcumulado = mExentoUMA * 30


                            ' Exemption already used this month under "EX49" is subtracted from
                            ' the 30-day exempt amount, for example 3000 − 1000 = 2000, floored at
                            ' zero on the next step.
                            mExentoAcumulado -= mANUALES.Item("EX49").AcumuladoMensual


                            mExentoAcumulado = IIf(mExentoAcumulado <= 0, 0, mExentoAcumulado)

                            MontoValeDespensa = 0
                            ' Captured vouchers use Cap1 only, and mLimiteGravado is not applied
                            ' to them.
                            If mCONCEPTOS.Item("45").Capturado = True Then
                                MontoValeDespensa = mCONCEPTOS.Item("45").Cap1

                                If MontoValeDespensa > mExentoAcumulado Then
                                    .Item("49").Exento = mExentoAcumulado
                                Else
                                    .Item("49").Exento = MontoValeDespensa
                                End If

                            Else

                                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then ' Sindicalicales
                                    mPorcentajeValesDespensa = gPARAMS02.ValesDespensaSp

                                    ' For example, 400 × 13 × 0.1 = 520, which is under a cap of
                                    ' 1500. Against a remaining exemption of 2000 the whole 520 is
                                    ' exempt.
                                    MontoValeDespensa = (mTRABAJADOR.SueldoDiario * (mDiasBase) * mPorcentajeValesDespensa)

                                    If MontoValeDespensa > mLimiteGravado Then MontoValeDespensa = mLimiteGravado
                                    If MontoValeDespensa > mExentoAcumulado Then
                                        .Item("49").Exento = mExentoAcumulado
                                    Else
                                        .Item("49").Exento = MontoValeDespensa
                                    End If

                                End If

                            End If

                            ' Results are only written for a positive amount. A zero result leaves
                            ' "45", "49", "EX49" and PSGR as they were.
                            If MontoValeDespensa > 0 Then
                                .Item("45").Total = MontoValeDespensa
                                .Item("49").Total = .Item("49").Exento
                                .Item("EX49").Total = .Item("49").Exento
                                .Item("PSGR").Total += .Item("45").Total - .Item("49").Exento
                            End If

                        End With

                    End With
                End With
            End With
        Catch ex As Exception
            ' The message includes the worker's Clave to identify the failing record.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
