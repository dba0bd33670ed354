' Computes payroll perception amounts for a worker. Each method reads the captured inputs Cap1 to
' Cap3 of one concept in the shared concept collection and writes that concept's Total, Exento and
' Gravado. Many methods also add their result into aggregate concepts such as "PGR1", "EXEN" and
' "EX17" with +=, so running one twice in a calculation adds its amount twice. Exempt limits come
' from the global gPARAMS02 parameters, using UMA_Diario or SalarioMinimoDf according to a
' per-concept flag. p_21_PRIMA_VACACIONAL_ hands non-captured amounts to a proportional or an
' anniversary variant, and both variants read the annual collection to subtract exemption already
' used this year.
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS.TOTAL
Imports LORVAVEX.ESPIRIT.CALCULO.Conceptos
Imports LORVAVEX.ESPIRIT.CALCULO.CONTROLES
Imports LORVAVEX.ESPIRIT.CALCULO.PARAMETROS

Partial Public Class CLS_WELDETEC
    Implements I_FORMULARIO


    ''' <summary>
    ''' When the concept is captured, Total is the first nonzero of Cap1, Cap2 and Cap3; otherwise
    ''' Total is forced to 0. For example, Cap1=0, Cap2=500 and Cap3=300 give Total 500. The whole
    ''' amount is gravado.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13").Capturado Then
                    If .Item("13").Cap1 <> 0 Then
                        .Item("13").Total = .Item("13").Cap1
                    ElseIf .Item("13").Cap2 <> 0 Then
                        .Item("13").Total = .Item("13").Cap2
                    ElseIf .Item("13").Cap3 <> 0 Then
                        .Item("13").Total = .Item("13").Cap3
                    End If
                Else
                    .Item("13").Total = 0
                End If
                ' Adds to PGR1 after Total is settled; PGR1 is never reset here, so it keeps a
                ' running sum across the methods that feed it.
                .Item("PGR1").Total += .Item("13").Total
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            End With
        Catch ex As Exception
            ' The exception is shown and swallowed, so the caller goes on with whatever fields
            ' were already written.
            MessageBox.Show("p_13_GRATIFICACIONES_() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uses the same first-nonzero rule as concept 13 but skips the Capturado check. If all three
    ''' caps are zero, Total keeps the value it already held.
    ''' </summary>
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is the gravado part and Cap2 the exempt part, and Total is their sum. For example,
    ''' Cap1=1000 and Cap2=200 give Total 1200, add 1000 to PGR1 and add 200 to EXEN.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Both locals start at 0, so a cap left at zero contributes nothing to either
                ' side.
                Dim Exento As Double
                Dim Gravado As Double

                If .Item("14").Cap1 <> 0 Then
                    Gravado = .Item("14").Cap1
                End If
                If .Item("14").Cap2 <> 0 Then
                    Exento = .Item("14").Cap2
                End If
                .Item("14").Total = Gravado + Exento
                .Item("PGR1").Total += Gravado
                .Item("EXEN").Total += Exento
                .Item("14").Exento = Exento
                .Item("14").Gravado = Gravado
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 counts days, each paid at twice SueldoDiario; for example, Cap1=3 and SueldoDiario=400
    ''' give 3 * 800 = 2400. When the concept is captured with Cap1 zero, Cap2 is taken as a direct
    ''' amount.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then

                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = .Item("15").Cap2
                    End If
                Else
                    ' The non-captured path uses the same day formula, so Cap1 = 0 yields Total 0.
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero rule as 13A with no Capturado check. If all caps are zero, Total
    ''' is left unchanged.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_16_COMPENSACIONES_() : " + ex.Message)
        End Try
    End Function

    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Daily base for the exempt limit. AplicaUma must be exactly "SI" to use
                ' UMA_Diario; any other value uses SalarioMinimoDf.
                Dim mUMA As Double = IIf(.Item("17B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If
                ' Both are cleared first, so a zero Total ends with Exento and Gravado at 0 and
                ' adds nothing to EX17.
                .Item("17B").Exento = 0
                .Item("17B").Gravado = 0

                ' Half of Total is exempt, capped at 5 base days when Cap1 < 2 and at 10
                ' otherwise. For example, with Total 3000, Cap1 1 and a base of 100, the half is
                ' 1500, which exceeds 500, so Exento is 500 and Gravado is 2500.
                If .Item("17B").Total <> 0 Then
                    If .Item("17B").Cap1 < 2 Then
                        If (.Item("17B").Total / 2) > (mUMA * 5) Then
                            .Item("17B").Exento = mUMA * 5
                        Else
                            .Item("17B").Exento = (.Item("17B").Total / 2)
                        End If
                    Else
                        If (.Item("17B").Total / 2) > (mUMA * 10) Then
                            .Item("17B").Exento = mUMA * 10
                        Else
                            .Item("17B").Exento = .Item("17B").Total / 2
                        End If
                    End If

                    ' Accumulates this exempt amount into EX17 with +=.
                    .Item("EX17").Total += .Item("17B").Exento
                    .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " + ex.Message)
        End Try
    End Function

    Public Overridable Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The concept is skipped entirely when both caps are zero and it is not captured.
                ' Otherwise Cap2 takes priority over Cap1.
                If .Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And .Item("19").Capturado = False Then
                Else
                    If .Item("19").Cap2 <> 0 Then
                        ' Total is days * SueldoDiario * PrimaDominical. Exemption is one base
                        ' unit per day counted, capped at Total. For example, Cap2=2, SueldoDiario
                        ' 500 and PrimaDominical 0.25 give 250; with a base of 100 the limit is
                        ' 200, so Exento is 200 and Gravado is 50.
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim cExentoMenor As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > cExentoMenor * .Item("19").Cap2 Then
                            ' EX19 is assigned rather than accumulated, so it holds only this
                            ' calculation's exemption.
                            .Item("EX19").Total = cExentoMenor * .Item("19").Cap2
                            .Item("19").Exento = cExentoMenor * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' The exclusion lists are comma-delimited strings, and the key is wrapped
                        ' in commas so only a whole entry matches. The first and last entries
                        ' match only if the list itself starts and ends with a comma. A match
                        ' clears Capturado and exits without touching Total.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        ' A worker whose rest day is "DOMINGO" is excluded in the same way as the
                        ' list matches.
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        ' Uses the same formula and exemption rule as the Cap2 branch, with Cap1
                        ' as the day count.
                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim cExentoMenor As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > cExentoMenor * .Item("19").Cap1 Then
                            .Item("EX19").Total = cExentoMenor * .Item("19").Cap1
                            .Item("19").Exento = cExentoMenor * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + ex.Message)
        End Try
    End Function

    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When captured, Cap1 is a day count priced at SueldoDiario and is copied into
                ' DVAC.Cap1; with Cap1 zero, Cap2 is a direct amount. When not captured,
                ' DVAC.Total supplies the days.
                If .Item("20").Capturado Then
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    Else
                        .Item("20").Total = .Item("20").Cap2
                    End If
                Else
                    ' If DVAC.Total is not positive, Total keeps its previous value.
                    If .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    End If
                End If
                .Item("20").Exento = 0
                ' Vacations are fully gravado, and this method adds nothing to PGR1.
                .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " + ex.Message)
        End Try
    End Function

    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same pricing as concept 20, but when captured with Cap1 zero, Total becomes 0
                ' and the zero is still copied into DVAC.Cap1.
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    ' When not captured, DVAC.Total is used as the day count with no positivity
                    ' check.
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                End If
                .Item("PGR1").Total += .Item("20A").Total
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " + ex.Message)
        End Try
    End Function
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The remaining exemption is 15 base days minus EX21 already accumulated this
                ' year, floored at zero. For example, a base of 100 gives 1500, and 1200 already
                ' used leaves 300.
                Dim mExentoPrimaVacacional As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                mExentoPrimaVacacional -= mCONCEPTOSANUALES.Item("EX21").AcumuladoAnual
                If mExentoPrimaVacacional < 0 Then mExentoPrimaVacacional = 0

                If .Item("21").Capturado Then

                    ' The captured path uses only Cap2, as a direct amount.
                    If .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    Else
                        .Item("21").Total = 0
                    End If
                    ' EX21 is cleared first, so a zero Total leaves no exemption. Exento is set to
                    ' the smaller of the remaining exemption and Total; when the two are equal,
                    ' the else branch gives the same figure.
                    .Item("EX21").Total = 0
                    If .Item("21").Total > 0 Then

                        ' GENERA EXENTO 
                        If mExentoPrimaVacacional > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = mExentoPrimaVacacional
                            .Item("21").Exento = mExentoPrimaVacacional
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                        End If
                    End If

                ElseIf gPARAMS02.TipoPrimaVacacional = "P" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " + ex.Message)
        End Try
    End Function


    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mExentoPrimaVacacional As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                Dim mExentoPrimaVacacAcum As Double
                If .Item("21").Capturado Then

                    ' Captured options, in order: Cap1 days at 25% of SueldoDiario, Cap2 as an
                    ' amount, or Cap3 as a percentage of the vacation totals.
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

                    ' Takes 25% of the totals of concepts 20 and 20A, so those must be computed
                    ' first; for example, a 20 Total of 4000 and a 20A Total of 0 give 1000.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * 0.25
                End If


                If mCONCEPTOSANUALES IsNot Nothing Then
                    With mCONCEPTOSANUALES.Item("EX21")

                        ' In the first period of the year the full limit is available. Later
                        ' periods subtract the annual EX21 accumulation.
                        If mPERIODO.IsAnioInicio Then
                            mExentoPrimaVacacAcum = mExentoPrimaVacacional
                        Else
                            ' The values are compared as text, so an accumulation equal to the
                            ' limit gives exactly 0 instead of a tiny floating-point remainder.
                            If mExentoPrimaVacacional.ToString = .AcumuladoAnual.ToString() Then
                                mExentoPrimaVacacAcum = 0
                            Else
                                mExentoPrimaVacacAcum = mExentoPrimaVacacional - .AcumuladoAnual
                            End If
                        End If
                        If mExentoPrimaVacacAcum < 0 Then mExentoPrimaVacacAcum = 0
                    End With


                    ' Exento becomes the smaller of the remaining exemption and Total. When
                    ' nothing remains, the whole positive Total is gravado.
                    If mExentoPrimaVacacAcum > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf mExentoPrimaVacacAcum > 0 Then
                        .Item("EX21").Total = mExentoPrimaVacacAcum
                        .Item("21").Exento = mExentoPrimaVacacAcum
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf .Item("21").Total > 0 Then
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                ElseIf mExentoPrimaVacacional > .Item("21").Total And .Item("21").Total > 0 Then
                    .Item("EX21").Total = mExentoPrimaVacacional
                    .Item("21").Exento = mExentoPrimaVacacional
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                Else
                    .Item("EX21").Total = .Item("21").Total
                    .Item("21").Exento = .Item("21").Total
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                End If
                ' Whatever EX21 holds at this point is added to EXEN.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " + ex.Message)
        End Try
    End Function

    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mExentoPrimaVacacional As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                Dim mExentoPrimaVacacAcum As Double

                'LA HACEMOS COMO EN VACACIONES REGENERADAS' 
                Dim mAntiguedad As Double
                Dim mNumFactor As Integer = 0
                Dim mPorcPrimaVac As Integer = 0
                ' An unset FechaIngreso, the default date, falls back to FechaAlta.
                Dim mFechaIngreso As Date = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                ' In a non-leap year, a 29 February hire date moves to 28 February so the
                ' anniversary string below is a valid date.
                If mPERIODO.IsBisiesto = False And mFechaIngreso.Day.ToString() = "29" And mFechaIngreso.Month.ToString() = "2" Then
                    mFechaIngreso = mFechaIngreso.AddDays(-1)
                End If

                ' Built as day/month/year text and later parsed with CDate, so reading it as
                ' day-first depends on the current culture.
                Dim fechaANIV As String = mFechaIngreso.Day.ToString() & "/" & mFechaIngreso.Month.ToString() & "/" & mPERIODO.Ejercicio.ToString().Trim()


                Dim fechaDESDE As Date
                Dim fechaHASTA As Date
                Dim PrimaIntegrada As Boolean = False

                ' With "PA", the window is the payroll period itself, and the premium is always
                ' considered.
                If gPARAMS02.Frecuencia_PrimaVac.Trim() = "PA" Then
                    fechaDESDE = mPERIODO.FechaInicial
                    fechaHASTA = mPERIODO.FechaFinal
                    PrimaIntegrada = True
                End If

                ' With "IM" or "FM", the window is the whole accumulation month. The premium is
                ' paid only in the month's first period for "IM" or its last period for "FM".
                If gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                    fechaDESDE = "1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                    fechaHASTA = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Then
                        PrimaIntegrada = True
                    End If
                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                        PrimaIntegrada = True
                    End If
                End If

                ' Requires a hire date before the window and an anniversary inside it. For
                ' example, a hire on 15/3/2020 with Ejercicio 2024 and a window of 1/3 to 31/3
                ' gives the anniversary 15/3/2024.
                If PrimaIntegrada And mFechaIngreso < fechaDESDE And fechaDESDE <= CDate(fechaANIV) And fechaHASTA >= CDate(fechaANIV) Then

                    ' Seniority counts whole years from the hire date to two months before the
                    ' period start, plus one. For example, 15/3/2020 to 1/1/2024 is 1387 days, and
                    ' 1387 / 365 = 3.8, which truncates to 3, so the result is 4.
                    mAntiguedad = DateDiff(DateInterval.Day, mFechaIngreso, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                    mAntiguedad = Decimal.Truncate(mAntiguedad)
                    mAntiguedad += 1

                    ' Looks up the worker type and the seniority year, doubling single quotes in
                    ' the key for the filter. Only the first matching row is used. With no row,
                    ' both factors stay 0 and Total becomes 0.
                    Dim TIPO_INTEGRACION() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAntiguedad & "'")
                    If TIPO_INTEGRACION.Length > 0 Then
                        mNumFactor = TIPO_INTEGRACION(0)("dias_vacaciones")
                        mPorcPrimaVac = TIPO_INTEGRACION(0)("porcentaje_prima")
                    End If

                    ' For example, 12 days at 400 with a 25 percent premium gives 12 * 400 * 0.25
                    ' = 1200.
                    .Item("21").Total = mNumFactor * mTRABAJADOR.SueldoDiario * (mPorcPrimaVac / 100)

                    ' The exemption split follows the same rules as the proportional variant.
                    If mCONCEPTOSANUALES IsNot Nothing Then

                        With mCONCEPTOSANUALES.Item("EX21")


                            If mPERIODO.IsAnioInicio Then
                                mExentoPrimaVacacAcum = mExentoPrimaVacacional
                            Else
                                If mExentoPrimaVacacional.ToString.Trim() = .AcumuladoAnual.ToString().Trim() Then
                                    mExentoPrimaVacacAcum = 0
                                Else
                                    mExentoPrimaVacacAcum = mExentoPrimaVacacional - .AcumuladoAnual
                                End If
                            End If
                            If mExentoPrimaVacacAcum < 0 Then mExentoPrimaVacacAcum = 0
                        End With


                        If mExentoPrimaVacacAcum > .Item("21").Total Then

                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf mExentoPrimaVacacAcum > 0 Then
                            .Item("EX21").Total = mExentoPrimaVacacAcum
                            .Item("21").Exento = mExentoPrimaVacacAcum
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf mExentoPrimaVacacAcum = 0 And .Item("21").Total > 0 Then
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    ElseIf mExentoPrimaVacacional > .Item("21").Total And .Item("21").Total > 0 Then

                        .Item("EX21").Total = mExentoPrimaVacacional
                        .Item("21").Exento = mExentoPrimaVacacional
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' This runs whether or not the window matched, adding whatever EX21 currently
                ' holds to EXEN.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " + ex.Message)
        End Try
    End Function
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When captured, Cap1 days at SueldoDiario times Cap2 percent are used when both
                ' are nonzero, otherwise Cap3 as an amount. For example, Cap1=6, SueldoDiario 500
                ' and Cap2=25 give 750. When not captured, Total is left as it was.
                If .Item("21A").Capturado Then
                    If .Item("21A").Cap1 <> 0 AndAlso .Item("21A").Cap2 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21A").Cap2 / 100)
                    ElseIf .Item("21A").Cap3 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap3
                    End If
                End If
                ' The full amount is gravado and is added to PGR1.
                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " + ex.Message)
        End Try
    End Function

End Class
