' Computes the settlement-only concepts and then runs the whole settlement calculation in a fixed
' order. The concepts are extra-hour pay split into exempt and taxable parts, retirement
' gratification, indemnization, seniority premium, savings-fund liquidation and the settlement
' tax. Each step reads and writes Total, Cap1, Exento and Gravado on entries of the concept
' collection. Several steps add their taxable share into PGR1 with +=, so the tax step has to come
' after them. ProcesarCalculoFiniquito is the entry point and mixes the methods defined here with
' inherited ones. Every method here catches its own exceptions and shows a message box, so a
' failing step leaves its concepts partly written and the sequence goes on; only the driver
' rethrows.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' This is the settlement (finiquito) variant of CLS_RALMEDOR. Every step reads and writes
''' concept totals in mCONCEPTOS keyed by concept code, so later steps depend on earlier ones.
''' </summary>
Public Class CLS_RALMEDOR_fin
    Inherits CLS_RALMEDOR



    ''' <summary>
    ''' Prices concepts 10, 11, 17 and 18 and splits each into exempt and taxable parts. Concepts
    ''' 10, 17 and 18 share one exempt cap, used in that order: EX10 and EX17 record how much of the
    ''' cap is already taken, and 17 and 18 subtract that before claiming their own share. Each
    ''' taxable remainder is added into PGR1.
    ''' </summary>
    Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'OJO CON LA CLAVE ya que tambien se usa para aguinaldo


            With mCONCEPTOS
                Dim cTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
                ' Concepts 10, 11 and EX10 are zeroed so a rerun does not add onto old totals.
                ' EX10 must be current before the 17 and 18 blocks read it.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' The multiplier comes from concept 10's Cap1 and is reused for the caps of 17 and
                ' 18. For example, Cap1 = 6 gives 1 and Cap1 = 12 gives 2, which doubles the cap.
                Dim dias As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)

                '=========================== CONCEPTO DE HORAS EXTRAS LIBRES ========================
                If .Item("10").Capturado Then

                    ' Cap1 is priced at the hourly rate SueldoDiario / 8, doubled. For example,
                    ' SueldoDiario 400 and Cap1 3 give 50 * 2 * 3 = 300. If Cap1 and Cap2 are both
                    ' set, or both zero, neither branch runs and Total stays at the 0 from the
                    ' reset.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = cTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If


                    ' Cap2 is taken as a ready amount, used only when no hours were captured.
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' The concept's Exento_UMA flag picks the base: gPARAMS02.UMA_Diario when set,
                    ' SalarioMinimoDf otherwise.
                    Dim BASE_EX As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The cap is the base times 5 times dias. For example, a base of 100 with dias
                    ' = 2 gives 1000.
                    Dim Exento As Double = BASE_EX * 5 * dias

                    ' When the daily wage is at or below the base, the whole amount is exempt,
                    ' Gravado ends at 0 and nothing is added to PGR1.
                    If cTRABAJADOR.SueldoDiario <= BASE_EX Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Half the amount is exempt up to the cap, and the rest goes to PGR1. With
                        ' Total 300 and cap 500, 150 is exempt and 150 is taxed. With Total 1200
                        ' and cap 500, 500 is exempt and 700 is added to PGR1.
                        If (.Item("10").Total / 2) <= Exento Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            ' PGR1 is only added to here, never reset, so it keeps whatever
                            ' earlier steps put there.
                            .Item("PGR1").Total += (.Item("10").Total / 2)
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = Exento

                            .Item("PGR1").Total += (.Item("10").Total - Exento)

                            .Item("10").Exento = Exento
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If



                '=========================== CONCEPTO DE HORAS DOBLES ========================
                If .Item("11").Capturado Then

                    ' Hours are priced at three times the hourly rate and are fully taxable. For
                    ' example, SueldoDiario 400 and Cap1 2 give 50 * 3 * 2 = 300, all of it added
                    ' to PGR1. There is no Cap2 path for this concept.
                    .Item("11").Total = cTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total

                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If




                '=========================== CONCEPTO DE HORAS EXTRAS DOMINGO ========================
                If .Item("17").Capturado Then

                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Unlike concept 10, Cap1 is multiplied by the full daily wage, doubled.
                        ' For example, 400 * 2 * 1 = 800. If neither branch applies, Total keeps
                        ' its previous value, because concept 17 is not reset above.
                        .Item("17").Total = cTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If


                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    Dim BASE_EX As Double = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim Exento As Double = BASE_EX * 5 * dias

                    If cTRABAJADOR.SueldoDiario <= BASE_EX Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Concept 17 gets only the part of the cap that concept 10 left. For
                        ' example, with cap 500 and EX10 150, a Total of 400 gives 200 + 150 =
                        ' 350, which fits, so 200 is exempt. A Total of 800 gives 400 + 150 > 500,
                        ' so EX17 = 350 and 450 is added to PGR1.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= Exento Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' What remains of the cap after EX10 becomes the exempt part, and
                            ' everything above it is taxed.
                            .Item("EX17").Total = (Exento - .Item("EX10").Total)
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = Exento - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If


                '=========================== CONCEPTO DE HORAS EXTRAS NO EXENTAS ========================
                If .Item("18").Capturado Then

                    ' Same pricing as concept 17: Cap1 times the doubled daily wage, or Cap2 as an
                    ' amount. Total is not reset beforehand either.
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = cTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If


                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    Dim BASE_EX As Double = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim Exento As Double = BASE_EX * 5 * dias

                    If cTRABAJADOR.SueldoDiario <= BASE_EX Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else

                        ' Concept 18 claims what is left after both EX10 and EX17. For example,
                        ' with cap 500, EX10 150 and EX17 200, a Total of 200 needs 100 + 350 =
                        ' 450, which fits, so EX18 = 100.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= Exento Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                        Else
                            ' The exempt part is the cap minus what 10 and 17 already used. It can
                            ' reach zero or below when those two took the whole cap.
                            .Item("EX18").Total = (Exento - .Item("EX10").Total - .Item("EX17").Total)
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = Exento - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                        End If
                        ' When nothing of the cap is left, EX18 is set to 0.01 instead of zero or
                        ' a negative value. Concept 18's own Exento and Gravado keep the values
                        ' computed above.
                        If .Item("EX18").Total <= 0 Then
                            .Item("EX18").Total = 0.01
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 32 either from captured values or, when nothing was captured, from the
    ''' settlement record. Captured values are checked in order, and the first nonzero one wins:
    ''' Cap1 as days times SueldoDiario, then Cap2 or Cap3 as an amount. From the settlement, an
    ''' amount beats months, and months beat days. Cap1 is filled in with the equivalent day count.
    ''' If every settlement field is zero, Total is left as it was.
    ''' </summary>
    Function p_32_GratificacionRetiro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                ' dd holds the same key as the literal "32" used on the Capturado check.
                Dim dd = "32"
                '=========================== CONCEPTO DE: "32" ========================
                If .Item("32").Capturado Then
                    If .Item(dd).Cap1 <> 0 Then
                        .Item(dd).Total = .Item(dd).Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item(dd).Cap2 <> 0 Then
                        .Item(dd).Total = .Item(dd).Cap2
                    ElseIf .Item(dd).Cap3 <> 0 Then
                        .Item(dd).Total = .Item(dd).Cap3
                    Else
                        .Item(dd).Total = 0
                    End If
                Else
                    If mFINIQUITO.IndemnizacionMonto <> 0 Then
                        ' The day count is worked back from the amount. For example, 12000 / 400 =
                        ' 30.
                        .Item(dd).Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                        .Item(dd).Total = mFINIQUITO.IndemnizacionMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months are counted as 30 days each. For example, 3 months at
                        ' SueldoDiario 400 give Cap1 90 and Total 36000.
                        .Item(dd).Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Item(dd).Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Item(dd).Cap1 = mFINIQUITO.IndeminizacionDias
                        .Item(dd).Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_32_GratificacionRetiro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same precedence and back-filling as concept 32, but concept 32A is fed from the Antiguedad
    ''' fields of the settlement record. For example, AntiguedadDias 20 at SueldoDiario 400 gives
    ''' Cap1 20 and Total 8000. With all three fields at zero, Total is untouched.
    ''' </summary>
    Function p_32A_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim dd = "32A"
                '=========================== CONCEPTO DE: "32A" ========================
                If .Item("32A").Capturado Then

                    If .Item(dd).Cap1 <> 0 Then
                        .Item(dd).Total = .Item(dd).Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item(dd).Cap2 <> 0 Then
                        .Item(dd).Total = .Item(dd).Cap2
                    ElseIf .Item(dd).Cap3 <> 0 Then
                        .Item(dd).Total = .Item(dd).Cap3
                    Else
                        .Item(dd).Total = 0
                    End If
                Else
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Item(dd).Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Item(dd).Total = mFINIQUITO.AntiguedadMonto

                    ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                        .Item(dd).Cap1 = mFINIQUITO.AntiguedadMeses * 30
                        .Item(dd).Total = (mFINIQUITO.AntiguedadMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Item(dd).Cap1 = mFINIQUITO.AntiguedadDias
                        .Item(dd).Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_32A_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices concept 33 with the daily wage capped at twice the value from GetSalarioMinimo_. A
    ''' captured Cap1 is multiplied by the capped wage, and Cap2 or Cap3 are used as amounts.
    ''' Otherwise the total is the capped wage times mFINIQUITO.PrimaAntiguedad times
    ''' mTRABAJADOR.Antiguedad, and Cap1 records PrimaAntiguedad. For example, a minimum of 200 and
    ''' SueldoDiario 500 cap the wage at 400; with PrimaAntiguedad 12 and Antiguedad 5 this gives
    ''' 24000.
    ''' </summary>
    Function p_33_PrimaAntiguedad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim c = .Item("33")

                ' Fetched once and used in both the captured and the derived branch.
                Dim salarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                '=========================== CONCEPTO DE: "33" ========================
                If c.Capturado Then

                    If c.Cap1 <> 0 Then
                        ' The cap only applies when the wage is strictly above twice the minimum.
                        ' A wage exactly at 2x is used as it is.
                        If mTRABAJADOR.SueldoDiario > (salarioMinimo * 2) Then
                            c.Total = c.Cap1 * (salarioMinimo * 2)
                        Else
                            c.Total = c.Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf c.Cap2 <> 0 Then
                        c.Total = c.Cap2
                    ElseIf c.Cap3 <> 0 Then
                        c.Total = c.Cap3
                    Else
                        c.Total = 0
                    End If
                Else
                    If mTRABAJADOR.SueldoDiario > (salarioMinimo * 2) Then


                        c.Cap1 = mFINIQUITO.PrimaAntiguedad

                        c.Total = (salarioMinimo * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    Else

                        c.Cap1 = mFINIQUITO.PrimaAntiguedad

                        c.Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad

                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_33_PrimaAntiguedad : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fills concept 49Y. Captured Cap1, Cap2 or Cap3 are taken as plain amounts, the first nonzero
    ''' one winning; Cap1 is not multiplied by the wage here. Without a capture, the total is the
    ''' balance of saldo "64".
    ''' </summary>
    Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                '=========================== CONCEPTO DE: 49Y ========================
                If .Item("49Y").Capturado Then

                    If .Item("49Y").Cap1 <> 0 Then
                        .Item("49Y").Total = .Item("49Y").Cap1
                    ElseIf .Item("49Y").Cap2 <> 0 Then
                        .Item("49Y").Total = .Item("49Y").Cap2
                    ElseIf .Item("49Y").Cap3 <> 0 Then
                        .Item("49Y").Total = .Item("49Y").Cap3
                    Else
                        .Item("49Y").Total = 0
                    End If
                Else
                    ' If saldo "64" is absent, Total keeps its previous value.
                    If mSALDOS.Item("64") IsNot Nothing Then
                        .Item("49Y").Total = mSALDOS.Item("64").Saldo
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 49Z only from captured amounts, in Cap1, Cap2, Cap3 order. When nothing is
    ''' captured, Total is not touched.
    ''' </summary>
    Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                '=========================== CONCEPTO DE: 49Z ========================
                If .Item("49Z").Capturado Then

                    If .Item("49Z").Cap1 <> 0 Then
                        .Item("49Z").Total = .Item("49Z").Cap1
                    ElseIf .Item("49Z").Cap2 <> 0 Then
                        .Item("49Z").Total = .Item("49Z").Cap2
                    ElseIf .Item("49Z").Cap3 <> 0 Then
                        .Item("49Z").Total = .Item("49Z").Cap3
                    Else
                        .Item("49Z").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the settlement tax on the month's accumulated taxable income. The tax comes from
    ''' table 113 and the credit from table 115, each minus what was already accumulated in
    ''' mANUALES. A positive difference becomes concept 51, and a negative tax goes to concept 800.
    ''' Captured values on IMP1, CRED, 51 and 51A override the computed ones at each stage, so later
    ''' stages use the override.
    ''' </summary>
    Overridable Function d_51_ISPT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS


                ' These are zeroed before recomputing. Concept 800 is not among them, so it keeps
                ' an earlier value whenever IMP1 comes out non-negative.
                .Item("IMP1").Total = 0
                .Item("CRED").Total = 0
                .Item("SUBS").Total = 0
                .Item("SUBN").Total = 0

                Dim excedente, TotalImpuesto, LimiteInferior, CuotaFija, PorcentajeExcedente As Double
                Dim TablaSubsidio115 As Double


                ' For example, a current PGR1 of 4000 plus an accumulated 6000 gives a base of
                ' 10000.
                Dim AcumGravad As Double = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual


                ' A captured PGR1 Cap1 replaces both the current total and the whole base, so the
                ' accumulated part is dropped.
                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    AcumGravad = .Item("PGR1").Cap1
                End If


                Dim SubsidioISPT113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(AcumGravad)
                Dim SubsidioISPT114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(AcumGravad)
                Dim SubsidioISPT115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(AcumGravad)

                LimiteInferior = SubsidioISPT113.LimiteInferior
                CuotaFija = SubsidioISPT113.CuotaFija
                PorcentajeExcedente = SubsidioISPT113.Excedente / 100

                ' For example, a base of 10000, LimiteInferior 8000 and Excedente 20 give 2000 *
                ' 0.20 = 400. Adding CuotaFija 600 gives a tax of 1000.
                excedente = (AcumGravad - LimiteInferior) * PorcentajeExcedente
                TotalImpuesto = excedente + (CuotaFija)


                ' Only the part not yet withheld this month is charged. For example, 1000 - 300 =
                ' 700.
                .Item("IMP1").Total = TotalImpuesto - mANUALES.Item("IMP1").AcumuladoMensual

                If .Item("IMP1").Capturado Then .Item("IMP1").Total = .Item("IMP1").Cap1


                TablaSubsidio115 = SubsidioISPT115.CuotaFija


                ' The credit is the CuotaFija of table 115 minus the credit already accumulated in
                ' mANUALES.
                .Item("CRED").Total = TablaSubsidio115 - mANUALES.Item("CRED").AcumuladoMensual

                If .Item("CRED").Capturado Then .Item("CRED").Total = .Item("CRED").Cap1


                ' For example, IMP1 700 and CRED 200 give 51 = 500. With CRED 900 the difference
                ' is -200, so 51 = 0. Both branches leave 51A at 0.
                Dim DIFERENCIA As Double = .Item("IMP1").Total - .Item("CRED").Total

                If DIFERENCIA > 0 Then
                    .Item("51").Total = DIFERENCIA
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = 0
                End If


                ' A negative IMP1 is moved to concept 800 as a positive amount. For example, -150
                ' becomes 150, and 51 and 51A are zeroed.
                If .Item("IMP1").Total < 0 Then
                    .Item("800").Total = .Item("IMP1").Total * -1
                    .Item("51").Total = 0
                    .Item("51A").Total = 0
                End If


                ' These final captured overrides win over everything computed above, including the
                ' negative-tax case.
                If .Item("51").Capturado Then .Item("51").Total = .Item("51").Cap1
                If .Item("51A").Capturado Then .Item("51A").Total = .Item("51A").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_FIN_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Wraps the inherited EXENTOS_INDEMNIZACION_G_ so that a failure shows a message instead of
    ''' reaching the driver. The driver calls it right after concepts 32, 32A, 32B and 33.
    ''' </summary>
    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Runs the full settlement: day counters, then perceptions, the indemnization exemption, the
    ''' perception, exempt and PGR1 aggregates, balance-driven deductions, savings-fund liquidation,
    ''' the tax, the remaining deductions, provisions, totals and rounding. The order carries data,
    ''' since steps like the tax read PGR1 values added by earlier steps. Any exception that reaches
    ''' here is shown and then rethrown.
    ''' </summary>
    Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mFINIQUITO As CLS_FINIQUITO, LiqPrestamos As Boolean)
        Try


            c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_BonificacionAnual(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' The settlement version of the extra-hours step runs here, before the tax step, so
            ' that its additions to PGR1 are in place when PGR1 is read.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS) ' para finiquito
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)  'PARA FINIQUITOS
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Concepts 32, 32A and 33 take the settlement record so they can be derived when
            ' nothing was captured.
            p_32_GratificacionRetiro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PrimaAntiguedad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO) 'PARA FINIQUITOS
            ' Placed after the four settlement payments 32, 32A, 32B and 33.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'SE REQUIERE PARA EL EXENTO DE NOMINA

            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The caller's LiqPrestamos flag is passed through unchanged, together with the
            ' literal "F".
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' The savings liquidation runs after the balance-driven deductions and before the tax
            ' step.
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            ' The tax runs after the PGR1 aggregate, so it reads the final PGR1 total.
            d_51_ISPT_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56B_INFONAVIT_PENDIENTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56C_CREDITO_INFONAVIT(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_68_DESC_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Perceptions are totalled again, after every step that can change them.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("CLS_RALMEDOR_fin.ProcesarCalculoFiniquito : " & ex.Message)
            ' Rethrowing keeps the original stack trace and stops the caller from using a
            ' half-computed settlement.
            Throw
        End Try

    End Sub

End Class
