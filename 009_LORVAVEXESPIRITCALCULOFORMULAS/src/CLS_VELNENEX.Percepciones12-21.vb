' Calculates payroll perception concepts for one worker by reading and writing entries of a
' concept collection keyed by string codes. Each method takes captured inputs (Cap1, Cap2, Cap3
' and the Capturado flag) from its own entry and sets that entry's Total. It then splits the Total
' into Exento and Gravado and adds the amounts into shared accumulator entries such as PGR1, EXEN,
' EX17, EX19 and EX21. Some methods read entries that others write (DVIG, DVAC, "20", "20A"), so
' vacations must be computed before the percentage-based vacation premium. Accumulators grow with
' +=, so calling a method twice for the same worker adds its amount twice. Every method catches
' its own exceptions and shows the method name in a MessageBox, so a missing key stops that method
' after any updates it has already made.
Imports System.Windows.Forms

Partial Public Class CLS_VELNENEX
    Implements I_FORMULARIO


    'PASIVOS
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The first non-zero capture wins. For example, Cap1=0, Cap2=500 and Cap3=300 give
                ' a Total of 500. If all three are zero, Total keeps whatever value it already
                ' had.
                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf .Item("12").Cap2 <> 0 Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf .Item("12").Cap3 <> 0 Then
                    .Item("12").Total = .Item("12").Cap3
                End If
                ' Nothing is exempt here, so the whole Total goes into the PGR1 taxed accumulator,
                ' and Gravado ends up equal to Total.
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' This uses the same Cap1→Cap2→Cap3 precedence as concept 12. The full amount is
                ' taxed and added to PGR1.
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

    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' This follows the same precedence and fully taxed treatment as concepts 12 and
                ' 13, applied to entry "13A".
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

    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mPgravado As Double
        Dim MPEXENTO As Double
        Try
            With mCONCEPTOS
                mPgravado = 0
                MPEXENTO = 0
                ' Cap1 is taken as the taxed part and Cap2 as the exempt part, and Cap3 is
                ' ignored. For example, Cap1=1000 and Cap2=200 give a Total of 1200, add 1000 to
                ' PGR1 and add 200 to EXEN.
                If .Item("14").Cap1 <> 0 Then mPgravado = .Item("14").Cap1
                If .Item("14").Cap2 <> 0 Then MPEXENTO = .Item("14").Cap2
                .Item("14").Total = mPgravado + MPEXENTO
                .Item("PGR1").Total += mPgravado
                ' The exempt part goes straight into EXEN rather than into a concept-specific EX
                ' entry.
                .Item("EXEN").Total += MPEXENTO
                .Item("14").Exento = MPEXENTO
                .Item("14").Gravado = mPgravado
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 counts double shifts paid at twice the daily wage. For example, Cap1=2 with
                ' SueldoDiario=300 gives 2 × 600 = 1200. A captured entry with Cap1 of zero is
                ' forced to a Total of 0.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    ' An uncaptured entry uses the same formula, so Total follows Cap1 in both
                    ' branches.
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

    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' AplicaUma = "SI" selects UMA_Diario as the base; any other value selects
                    ' SalarioMinimoDf.
                    Dim mUMA As Double = IIf(.Item("16").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' This is the daily-wage threshold for the addition below. For example,
                    ' mUMA=100 gives (20 / 8.33) × 100 ≈ 240.10.
                    Dim mExceso As Double = ((mUMA * 0.2) / 8.33) * 100

                    'PARA TRABAJADORES SINDICALIZADOS
                    If .Item("16").Capturado Then
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Cap1
                        ElseIf .Item("16").Cap2 <> 0 Then
                            .Item("16").Total = .Item("16").Cap2
                        ElseIf .Item("16").Cap3 <> 0 Then
                            .Item("16").Total = .Item("16").Cap3
                        End If
                    End If

                    ' This applies only when TipoTrabajador (trimmed) starts with "S" and
                    ' SueldoDiario exceeds mExceso. It adds 20% of mUMA for each DVIG day; for
                    ' example, mUMA=100 and DVIG=15 add 300. When Cap1 is zero, the formula
                    ' replaces Total, including any amount just taken from Cap2 or Cap3.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" And mTRABAJADOR.SueldoDiario > mExceso Then
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Total + (mUMA * 0.2) * .Item("DVIG").Total
                        Else
                            .Item("16").Total = (mUMA * 0.2) * .Item("DVIG").Total
                        End If
                    End If
                    ' The whole result is taxed and goes into PGR1.
                    .Item("PGR1").Total += .Item("16").Total
                    .Item("16").Exento = 0
                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' As for concept 16, "SI" in AplicaUma chooses UMA_Diario; otherwise
                ' SalarioMinimoDf is used.
                Dim mUMA As Double = IIf(.Item("17B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Only a captured entry takes Cap1 as Total and adds to PGR1. Otherwise Total
                ' keeps its prior value, and PGR1 is not touched by this method.
                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                    .Item("PGR1").Total += .Item("17B").Total
                End If
                ' Both parts are reset first, so a zero Total leaves Exento and Gravado at zero.
                .Item("17B").Exento = 0
                .Item("17B").Gravado = 0
                If .Item("17B").Total <> 0 Then
                    'PARA EXENTOS
                    If .Item("17B").Cap1 < 2 Then
                        If .Item("17B").Total / 2 > mUMA * 5 Then
                            .Item("17B").Exento = mUMA * 5
                        Else
                            .Item("17B").Exento = .Item("17B").Total / 2
                        End If
                    Else
                        If .Item("17B").Total / 2 > mUMA * 10 Then
                            .Item("17B").Exento = mUMA * 10
                        Else
                            .Item("17B").Exento = .Item("17B").Total / 2
                        End If
                    End If
                    ' The exempt amount is added into the shared EX17 accumulator.
                    .Item("EX17").Total += .Item("17B").Exento
                    .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mValor As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The method does anything only if a day count is in Cap1 or Cap2, or the
                    ' entry is captured. A captured entry with both counts zero computes nothing.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        ' A Cap2 count bypasses the exclusion checks below. Total is Cap2 ×
                        ' SueldoDiario × PrimaDominical, and the exempt cap is mValor for each
                        ' Cap2 unit.
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ' Exento_UMA set to True selects UMA_Diario as the per-day cap;
                            ' otherwise SalarioMinimoDf is used.
                            mValor = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' For example, Cap2=2 and mValor=100 give a cap of 200. A Total of 200
                            ' is not greater than the cap, so it is fully exempt. EX19 is assigned
                            ' rather than added to, and this method puts nothing into PGR1.
                            If .Item("19").Total > mValor * .Item("19").Cap2 Then
                                .Item("EX19").Total = mValor * .Item("19").Cap2
                                .Item("19").Exento = mValor * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then
                            'Aquí revisamos que realmente se aplique el concepto, ahora está validado por tipo, depto y por puesto, el 29-Junio-2009
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," + mTRABAJADOR.TipoTrabajador.Trim + ",") <> 0 Then
                                ' An excluded worker only has Capturado cleared. Exit Try leaves
                                ' Total, Exento, Gravado and EX19 as they were.
                                .Item("19").Capturado = False
                                Exit Try
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," + mTRABAJADOR.ClaveDepartamento.Trim + ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Try
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," + mTRABAJADOR.ClavePuesto.Trim + ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Try
                            End If

                            ' A worker whose first or second rest day is "DOMINGO" is excluded in
                            ' the same way.
                            If (mTRABAJADOR.Descanso1.Trim = "DOMINGO") Or (mTRABAJADOR.Descanso2.Trim = "DOMINGO") Then
                                .Item("19").Capturado = False
                                Exit Try
                            End If

                            ' This is the same calculation as the Cap2 branch, using Cap1 days and
                            ' a cap of mValor for each Cap1 day.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            mValor = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > mValor * .Item("19").Cap1 Then
                                .Item("EX19").Total = mValor * .Item("19").Cap1
                                .Item("19").Exento = mValor * .Item("19").Cap1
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

    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Cap1 is a day count priced at the daily wage, and it is copied into
                    ' DVAC.Cap1. Cap2 and Cap3 are direct amounts. With no capture, the method
                    ' falls back to DVAC.Total days. For example, Cap1=6 with SueldoDiario=350
                    ' gives 2100. If nothing applies, Total keeps its prior value.
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3
                    ElseIf .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    End If
                    ' Vacation pay is fully taxed and goes into PGR1. The Total of entry "20" is
                    ' also read later by the proportional premium.
                    .Item("PGR1").Total += .Item("20").Total
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured entry copies Cap1 into DVAC.Cap1 even when it is zero, which
                ' overwrites what p_20 stored there. The later of the two calls decides the final
                ' value.
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    ' An uncaptured entry is priced as DVAC.Total days × SueldoDiario. A zero DVAC
                    ' gives a Total of 0.
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                End If
                .Item("PGR1").Total += .Item("20A").Total
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function


    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' "P" dispatches to the proportional calculation and "A" to the anniversary one.
                ' Any other value computes nothing. Each called method catches its own exceptions.
                If gPARAMS02.TipoPrimaVacacional = "P" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mConceptoacum As CLS_CONCEPTO
                Dim mExentoAnual As Double
                ' The annual exemption ceiling is 15 days of either UMA_Diario or SalarioMinimoDf,
                ' depending on Exento_UMA. For example, a base of 100 gives 1500.
                Dim mTopeExento As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' A captured entry takes Cap1 days at 25% of the daily wage, a Cap2 amount, or a
                ' Cap3 percentage of the Totals of entries "20" and "20A". With no capture the
                ' result is 0. An uncaptured entry takes 25% of those two Totals, so both must
                ' already be computed; for example, 2100 + 0 gives 525.
                If .Item("21").Capturado Then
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
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * 0.25
                End If
                ' EX21 is reset on every call, so when Total is not positive, the addition to EXEN
                ' at the end adds 0.
                .Item("EX21").Total = 0
                If .Item("21").Total > 0 Then
                    ' When annual totals are available, the remaining exemption is the ceiling
                    ' minus EX21's AcumuladoAnual. In the year's first period, the full ceiling
                    ' applies.
                    If mCONCEPTOSANUALES IsNot Nothing Then
                        mConceptoacum = mCONCEPTOSANUALES.Item("EX21")
                        'calcula lo acumulado
                        If mPERIODO.IsAnioInicio Then
                            mExentoAnual = mTopeExento
                        ElseIf mTopeExento.ToString = mConceptoacum.AcumuladoAnual.ToString Then
                            mExentoAnual = 0
                        Else
                            mExentoAnual = mTopeExento - mConceptoacum.AcumuladoAnual
                        End If
                        If mExentoAnual < 0 Then mExentoAnual = 0
                        ' For example, a ceiling of 1500 with 1200 accumulated leaves 300. A Total
                        ' of 525 then gives Exento 300 and Gravado 225. Only this partial branch
                        ' adds the taxed remainder into PGR1.
                        If mExentoAnual > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf mExentoAnual > 0 Then
                            .Item("EX21").Total = mExentoAnual
                            .Item("PGR1").Total += (.Item("21").Total - mExentoAnual)
                            .Item("21").Exento = mExentoAnual
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    Else
                        ' Without annual data, each call may exempt up to the full ceiling,
                        ' regardless of earlier periods.
                        If mTopeExento < .Item("21").Total And .Item("21").Total > 0 Then
                            .Item("EX21").Total = mTopeExento
                            .Item("21").Exento = mTopeExento
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Both values default to 0, so when no table row matches, the premium Total becomes 0.
        Dim mAntiguedad As Integer = 0
        Dim mPorcPrima As Integer = 0
        Try
            With mCONCEPTOS
                Dim mExentoAnual As Double
                Dim mTopeExento As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                Dim FechaPeriodo As Date
                Dim Antiguedad As Double
                Dim mTablaPerido As DataRow()
                Dim mConceptoacum As CLS_CONCEPTO
                Dim sFechaAniversario As String
                Dim FechaInicialPeriodoInicialVacaciones As Date
                Dim FechaInicialPeriodoFinalVacaciones As Date
                Dim bAplicaPeriodo As Boolean = False
                'INTEGRACION 2025
                'Manejo de bisiesto en la fecha inicio laboral, si el periodo no es bisiesto, entonces se cambia el 29 por el 28 de febrero
                FechaPeriodo = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                If mPERIODO.IsBisiesto = False And FechaPeriodo.Day.ToString = "29" And FechaPeriodo.Month.ToString = "2" Then 'si no es bisiesto la fecha periodo, entonces mueve la fecha de ingreso al 28
                    FechaPeriodo = FechaPeriodo.AddDays(-1)
                End If
                ' The anniversary is built as a day/month/year string in the period's Ejercicio.
                ' It is converted to a Date when compared on the condition line, so it parses
                ' correctly only under a culture that reads the day first.
                sFechaAniversario = FechaPeriodo.Day.ToString & "/" & FechaPeriodo.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim
                ' "PA" uses the payroll period's own start and end dates, and every such period is
                ' eligible.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    FechaInicialPeriodoInicialVacaciones = mPERIODO.FechaInicial
                    FechaInicialPeriodoFinalVacaciones = mPERIODO.FechaFinal
                    bAplicaPeriodo = True
                End If
                ' "IM" and "FM" use the whole accumulation month, from day 1 to Dias_Mes. Only the
                ' month's first period (IM) or last period (FM) is eligible. Any other frequency
                ' computes nothing.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    FechaInicialPeriodoInicialVacaciones = CDate("1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                    FechaInicialPeriodoFinalVacaciones = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then bAplicaPeriodo = True
                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then bAplicaPeriodo = True
                End If
                ' The worker must have started before the window, and this year's anniversary must
                ' fall inside the window. Otherwise entry "21" is left untouched. EX21 is also not
                ' reset, so its existing value still goes to EXEN at the end.
                If bAplicaPeriodo = True And FechaPeriodo < FechaInicialPeriodoInicialVacaciones And FechaInicialPeriodoInicialVacaciones <= sFechaAniversario And FechaInicialPeriodoFinalVacaciones >= sFechaAniversario Then
                    ' Years of service are the days from the start date to two months before the
                    ' period start, divided by 365, truncated, plus one. For example, 2483 days
                    ' give 6.80, truncated to 6, which becomes 7.
                    Antiguedad = DateDiff(DateInterval.Day, FechaPeriodo, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                    Antiguedad = Decimal.Truncate(Antiguedad)
                    Antiguedad += 1
                    ' The worker type is quoted with single quotes doubled for the Select filter.
                    ' The first matching row gives the vacation days and the premium percentage
                    ' for that year of service.
                    mTablaPerido = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & Antiguedad & "'")
                    If mTablaPerido.Length > 0 Then
                        mAntiguedad = mTablaPerido(0)("dias_vacaciones")
                        mPorcPrima = mTablaPerido(0)("porcentaje_prima")
                    End If
                    ' For example, 12 days × SueldoDiario 400 × 25 / 100 gives 1200.
                    .Item("21").Total = mAntiguedad * mTRABAJADOR.SueldoDiario * (mPorcPrima / 100)
                    ' The annual exemption logic matches the proportional method, except that none
                    ' of its branches adds anything to PGR1.
                    If mCONCEPTOSANUALES IsNot Nothing Then
                        mConceptoacum = mCONCEPTOSANUALES.Item("EX21")
                        'calcula lo acumulado
                        If mPERIODO.IsAnioInicio Then
                            mExentoAnual = mTopeExento
                        ElseIf mTopeExento.ToString.Trim = mConceptoacum.AcumuladoAnual.ToString.Trim Then
                            mExentoAnual = 0
                        Else
                            mExentoAnual = mTopeExento - mConceptoacum.AcumuladoAnual
                        End If
                        If mExentoAnual < 0 Then mExentoAnual = 0
                        If mExentoAnual > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf mExentoAnual > 0 Then
                            .Item("EX21").Total = mExentoAnual
                            .Item("21").Exento = mExentoAnual
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf mExentoAnual = 0 Then
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    Else
                        If mTopeExento < .Item("21").Total And .Item("21").Total > 0 Then
                            .Item("EX21").Total = mTopeExento
                            .Item("21").Exento = mTopeExento
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If
                ' EXEN receives EX21 whether or not a premium was computed during this call.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function


End Class
