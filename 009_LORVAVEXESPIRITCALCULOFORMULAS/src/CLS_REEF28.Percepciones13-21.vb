' Computes pay concepts 13 through 21 for one worker. All the results go into a shared concept
' collection keyed by concept code. Each routine reads the captured inputs Cap1, Cap2 and Cap3 of
' its concept, sets Total, splits it into Exento and Gravado so that Gravado equals Total minus
' Exento, and adds an amount to the running accumulator PGR1 and sometimes to EXEN, EX19 or EX21.
' Exemption caps come from the global gPARAMS02 and use either the daily UMA or the minimum wage.
' The collection is shared state, so call order matters: the vacation premium reads 20 and 20A,
' and 20A reads DVAC, which 20 may fill. Any exception is caught and shown in a message box, which
' leaves the collection partly updated.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MinetraCore.v5._2._5._2
Imports ProcLorvavex.v5._2._5._2

Partial Public Class CLS_REEF28

    Implements I_FORMULARIO

#Region "ACUMULADOS FECHAS ESPECIALES"


    ''' <summary>
    ''' Total is Cap1 days at the daily wage plus the fixed amount in Cap2, and all of it is
    ''' taxable. For example, Cap1 3, SueldoDiario 400 and Cap2 100 give 1300. Total is added to
    ''' PGR1 with +=, so running this twice on the same collection counts it twice.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("13").Total = (.Item("13").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("13").Cap2
                    .Item("PGR1").Total += .Item("13").Total

                    .Item("13").Exento = 0
                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uses the first nonzero value among Cap1, Cap2 and Cap3 as the amount, with no wage
    ''' multiplier. When all three are zero, Total keeps whatever value it already held, and that
    ''' value is still added to PGR1 as fully taxable.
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
    ''' Cap1 is the taxable part and Cap2 the exempt part; a zero input leaves its local at the
    ''' default of zero. Only the taxable part goes to PGR1 and only the exempt part to EXEN. For
    ''' example, Cap1 500 and Cap2 200 give Total 700, PGR1 +500 and EXEN +200.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Gravable As Double, Exento As Double

                If .Item("14").Cap1 <> 0 Then Gravable = .Item("14").Cap1

                If .Item("14").Cap2 <> 0 Then Exento = .Item("14").Cap2

                .Item("14").Total = Gravable + Exento

                .Item("PGR1").Total += Gravable

                .Item("EXEN").Total += Exento

                .Item("14").Exento = Exento ' Exento 
                .Item("14").Gravado = Gravable
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays each double shift in Cap1 at twice the daily wage. Both branches yield Cap1 times twice
    ''' SueldoDiario, because a zero Cap1 gives zero either way. For example, 2 shifts at 400 give
    ''' 1600, all taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS


                If .Item("15").Capturado Then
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

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same formula as concept 13: Cap1 days at the daily wage plus the amount in Cap2,
    ''' fully taxable and added whole to PGR1.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("16").Total = (.Item("16").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("16").Cap2
                    .Item("PGR1").Total += .Item("16").Total

                    .Item("16").Exento = 0
                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                End With
            End With

        Catch ex As Exception

            MessageBox.Show("p_16_COMPENSACIONES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is taken as the amount itself, with no wage multiplier, and is fully taxable.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("16A").Total = .Item("16A").Cap1
                .Item("PGR1").Total += .Item("16A").Total

                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Cap1 is used directly as the amount and is added whole to PGR1 as taxable.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("16B").Total = .Item("16B").Cap1
                .Item("PGR1").Total += .Item("16B").Total

                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " + ex.Message)
        End Try
    End Function


    Public Function p_17_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim salminexento As Double
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The cap base is the daily UMA only when AplicaUma equals "SI"; any other
                    ' value falls back to the minimum wage.
                    salminexento = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Cap1 rest days are paid at double the daily wage, plus the fixed amount in
                    ' Cap2.
                    .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
                    ' The whole Total, including the part later found exempt, is added to PGR1
                    ' before the exemption is worked out.
                    .Item("PGR1").Total += .Item("17").Total

                    .Item("17").Exento = 0

                    ' Fewer than 2 days uses a 5-day cap, otherwise a 10-day cap. Half the total is
                    ' exempt up to the cap. Example: cap base 200, Cap1 1,
                    ' SueldoDiario 600 gives a total of 1200. Half of that is 600, which is not
                    ' above 1000, so 600 is exempt and 600 is taxable.
                    If .Item("17").Cap1 < 2 Then
                        If (.Item("17").Total / 2) > (salminexento * 5) Then

                            .Item("17").Exento = salminexento * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If (.Item("17").Total / 2) > (salminexento * 10) Then

                            .Item("17").Exento = salminexento * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If

                    End If
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap2 counts worked Sundays and takes precedence over Cap1, which counts rested Sundays. The
    ''' premium is days times the daily wage times gPARAMS02.PrimaDominical, exempt up to one cap
    ''' base per Sunday. This variant writes only EX19 and the split of 19; it adds nothing to PGR1
    ''' or EXEN.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' When Cap1, Cap2 and Capturado are all unset, concept 19 and EX19 are left
                    ' untouched.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        If .Item("19").Cap2 <> 0 Then 'domingos laborados
                            Dim Vexcento As Double

                            .Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                            Vexcento = IIf(.Item("19").Exento_UMA = True, (gPARAMS02.UMA_Diario), (gPARAMS02.SalarioMinimoDf))
                            ' Example: SueldoDiario 500, 2 Sundays and PrimaDominical 0.25 give
                            ' 250. With a cap base of 100 the cap is 200, so 200 is exempt and 50
                            ' is taxable.
                            If .Item("19").Total > (Vexcento * .Item("19").Cap2) Then
                                .Item("EX19").Total = Vexcento * .Item("19").Cap2

                                .Item("19").Exento = Vexcento * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then 'domingos descansados
                            ' The exclusion parameters are comma-separated lists, and the worker's
                            ' key is wrapped in commas so it matches a whole entry rather than
                            ' part of one. This means an entry in the stored list matches only
                            ' when commas surround it, including the first and last entries. InStr
                            ' returns a position, and any nonzero position counts as true.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                                ' For an excluded worker, Capturado is cleared and the routine
                                ' exits, so Total, Exento and Gravado of 19 keep their previous
                                ' values.
                                .Item("19").Capturado = 0
                                Exit Function
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                                .Item("19").Capturado = 0
                                Exit Function
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                .Item("19").Capturado = 0
                                Exit Function
                            End If
                            ' Workers whose first or second rest day is Sunday get no premium for
                            ' rested Sundays and exit the same way.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = 0
                                Exit Function
                            End If
                            Dim Vexcento As Double
                            ' Repeats the worked-Sunday calculation, but with Cap1 as the count of
                            ' Sundays and its own cap of Cap1 cap bases.
                            .Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                            Vexcento = IIf(.Item("19").Exento_UMA = True, (gPARAMS02.UMA_Diario), (gPARAMS02.SalarioMinimoDf))
                            If .Item("19").Total > (Vexcento * .Item("19").Cap1) Then
                                .Item("EX19").Total = Vexcento * .Item("19").Cap1

                                .Item("19").Exento = Vexcento * .Item("19").Cap1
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
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The condition reduces to Cap1 being nonzero, so Capturado alone never triggers the
    ''' calculation. Unlike the other variant, this one adds only the amount above the exemption cap
    ''' to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_NORMAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If (.Item("19").Cap1 <> 0 Or .Item("19").Capturado = True) AndAlso .Item("19").Cap1 <> 0 Then

                        .Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                        Dim Vexcento As Double
                        Vexcento = IIf(.Item("19").Exento_UMA = True, (gPARAMS02.UMA_Diario), (gPARAMS02.SalarioMinimoDf))
                        If .Item("19").Total > (Vexcento * .Item("19").Cap1) Then
                            .Item("EX19").Total = Vexcento * .Item("19").Cap1
                            .Item("PGR1").Total += (.Item("19").Total - (Vexcento * .Item("19").Cap1))
                            .Item("19").Exento = Vexcento * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                    ' EX19's Total is added to EXEN even when Cap1 is zero, so any value EX19 held
                    ' from earlier is counted too.
                    .Item("EXEN").Total += .Item("EX19").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_NORMAL_: " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Days come from the first nonzero of Cap1, Cap2 or Cap3, each paid at the daily wage. When
    ''' none is set, the days accumulated in DVAC are used instead.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario

                        ' Days captured in Cap1 are mirrored into DVAC as both Cap1 and Total, and
                        ' the 20A routine reads DVAC.Total when 20A was not captured.
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                    ' The fallback days are written back into Cap1 because the proportional
                    ' vacation premium sums the Cap1 values of 20 and 20A.
                    ElseIf .Item("DVAC").Total > 0 Then ' JALA ACUMULADO DE INIDEZ ANUAL
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        .Item("20").Cap1 = .Item("DVAC").Total
                    End If

                    ' If no source has a value, Total keeps its prior value, and that value is
                    ' still added to PGR1.
                    .Item("PGR1").Total += .Item("20").Total
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " + ex.Message)
        End Try
    End Function

    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When 20A is captured, it pays Cap1 days at the daily wage and overwrites
                ' DVAC.Cap1 with Cap1, even when Cap1 is zero.
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then


                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else

                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1

                    End If
                Else
                    ' When 20A is not captured, it pays the days held in DVAC.Total and records
                    ' them in Cap1 for the vacation premium.
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    .Item("20A").Cap1 = .Item("DVAC").Total
                End If
                .Item("PGR1").Total += .Item("20A").Total
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Dispatches on gPARAMS02.TipoPrimaVacacional. Only "P" and "A" are handled; any other value
    ''' leaves concept 21 untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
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
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " + ex.Message)
        End Try
    End Function
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                Dim UMA15V,
                P21 As Double, EXEN21 As CLS_CONCEPTO

                ' UMA15V is the yearly exemption cap of fifteen cap bases; for example, a daily
                ' base of 100 gives 1500.
                UMA15V = IIf(.Item("21").Exento_UMA = True, (gPARAMS02.UMA_Diario * 15), (gPARAMS02.SalarioMinimoDf * 15))

                ' A captured 21 takes the first nonzero input. Cap1 is days paid at a quarter of
                ' the daily wage, Cap2 is a fixed amount, and Cap3 is a percentage of the vacation
                ' pay in 20 and 20A. For example, Cap3 25 on 4000 gives 1000.
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * 0.25
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2

                    ElseIf .Item("21").Cap3 <> 0 Then

                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0

                    End If
                Else
                    ' Without capture, the premium is 25 percent of the vacation pay in 20 and
                    ' 20A, so those routines must run first. Cap1 records the sum of their days.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * 0.25
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If
                ' EX21 is reset on every call. When Total is zero or negative, the Exento and
                ' Gravado of 21 keep their prior values.
                .Item("EX21").Total = 0
                If .Item("21").Total > 0 Then

                    ' When annual concepts are supplied, the exemption is whatever remains of the
                    ' yearly cap after EX21's accumulated annual amount. The first period of the
                    ' year gets the full cap.
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        EXEN21 = mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            P21 = UMA15V
                        Else
                            ' The cap and the accumulated amount are compared by their text forms,
                            ' and equal text leaves no remaining exemption.
                            If UMA15V.ToString = EXEN21.AcumuladoAnual.ToString Then
                                P21 = 0
                            Else
                                P21 = UMA15V - EXEN21.AcumuladoAnual
                            End If
                        End If
                        If P21 < 0 Then P21 = 0 'SI P21 ES NEGATIVO (YA SE EXENTO P21 Y SI VIENEN TRAPEANDO POR EL SUELDO SE DEJA EN CERO EL EXENTO)

                        ' The exempt part is the smaller of P21 and Total. For example, UMA15V
                        ' 1500 and an accumulated 1000 give P21 500, so a Total of 800 splits into
                        ' 500 exempt and 300 taxable. This branch adds nothing to PGR1.
                        If (P21 > .Item("21").Total) Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf P21 > 0 Then
                            .Item("EX21").Total = P21
                            .Item("21").Exento = P21
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    Else
                        ' Without annual concepts, the full fifteen-base cap applies on every
                        ' call, and only the amount above it is added to PGR1.
                        If (.Item("21").Total > UMA15V) And (.Item("21").Total > 0) Then
                            .Item("EX21").Total = UMA15V
                            .Item("PGR1").Total += (.Item("21").Total - UMA15V)
                            .Item("21").Total = .Item("21").Total
                            .Item("21").Exento = UMA15V
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    End If
                End If


            End With


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " + ex.Message)
        End Try
    End Function
#End Region
End Class
