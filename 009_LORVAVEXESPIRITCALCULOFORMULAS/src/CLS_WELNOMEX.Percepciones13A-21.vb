' Computes payroll perception concepts for one worker and one period. Each method reads a
' concept's captured inputs Cap1 to Cap3 from mCONCEPTOS and writes back its Total and its
' Exento/Gravado split. Taxable portions also go into the shared PGR1 concept, and exempt portions
' go into EXEN or into the exempt concepts EX19 and EX21, so several methods add to the same items
' during a run. The functions return no value: results travel through the concept objects, and
' gPARAMS02 supplies the rates, exemption bases and exclusion lists. The vacation premium reads
' the totals of concepts 20 and 20A, so those must be computed first.
Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms


Partial Public Class CLS_WELNOMEX
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

    ''' <summary>
    ''' Total is the first nonzero of Cap1, Cap2 and Cap3, in that order. If all three are zero,
    ''' Total is not reassigned, and whatever it already holds is still added to PGR1.
    ''' </summary>
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) '_13A_
        'GRATIFICACION ESPECIAL CLÁUSULA 13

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

                ' The concept is fully taxable, so Exento is forced to 0 and Gravado equals Total.
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento

            End With
        Catch ex As Exception
            ' On any failure the message names the method, and changes already made, such as an
            ' addition to PGR1, stay in place.
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Retroactive pay is captured in two parts: Cap1 is the taxable amount and Cap2 the exempt
    ''' amount. For example, Cap1 = 800 and Cap2 = 200 give a Total of 1000, with PGR1 growing by
    ''' 800 and EXEN by 200.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'RETROACTIVO

        Try
            ' Both locals start at 0, so a zero capture adds nothing to its side.
            Dim retroExento As Double
            Dim retroGravado As Double
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then 'GRAVADO
                    retroGravado = .Item("14").Cap1
                End If
                If .Item("14").Cap2 <> 0 Then 'EXENTO
                    retroExento = .Item("14").Cap2
                End If
                .Item("14").Total = retroGravado + retroExento
                .Item("PGR1").Total += retroGravado   'GRAVADO
                .Item("EXEN").Total += retroExento   'EXENTO
                .Item("14").Exento = retroExento
                .Item("14").Gravado = retroGravado
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 double shifts at twice the daily salary; for example, 3 shifts at SueldoDiario 250
    ''' give 3 × 500 = 1500.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'PAGO DE TURNOS DOBLES
        'TRABAJADORES DE SEGURIDAD

        Try
            With mCONCEPTOS
                ' A captured concept with Cap1 = 0 is forced to a Total of 0. An uncaptured one
                ' runs the same formula on whatever Cap1 holds.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                ' All of the shift pay is taxable and goes to PGR1.
                .Item("PGR1").Total += .Item("15").Total

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is a number of days paid at the daily salary and Cap2 is a fixed amount added on top.
    ''' For example, Cap1 = 2, SueldoDiario = 300 and Cap2 = 100 give 700, all taxable.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'COMPENSACIONES
        'TRABAJADORES MENSUALIZADOS

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The inner With on mCONCEPTOS shadows the outer one, so the salary is read
                    ' through the explicit mTRABAJADOR reference.
                    .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario + .Item("16").Cap2
                    .Item("PGR1").Total += .Item("16").Total
                    .Item("16").Exento = 0
                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is taken as the complete payment, extras included, and is counted as fully taxable in
    ''' PGR1.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '' PAGO A EVENTUALES	
        'solo se captura el monto total incluye extras  y horas extras
        Try
            With mCONCEPTOS
                .Item("16A").Total = .Item("16A").Cap1
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like concept 16A: Cap1 is the whole amount, and all of it is taxable.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '' Pago Prima Mens.	 incluye extras
        Try
            With mCONCEPTOS
                .Item("16B").Total = .Item("16B").Cap1
                .Item("PGR1").Total += .Item("16B").Total

                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest-day work is paid at twice the daily salary for each day in Cap1, plus a fixed Cap2
    ''' amount. Part of it is exempt, up to a multiple of the minimum wage returned by
    ''' GetSalarioMinimo_.
    ''' </summary>
    Public Function p_17_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mSALMINIMO As Double
            mSALMINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            With mTRABAJADOR
                With mCONCEPTOS
                    ' Example: Cap1 = 1, SueldoDiario = 300 and Cap2 = 0 give (1 × 300) × 2 = 600.
                    .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario) * 2 + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total

                    .Item("17").Exento = 0

                    '03072018 determinacion de cuantos ordinarios
                    If .Item("17").Cap1 < 2 Then
                        If (.Item("17").Total / 2) > mSALMINIMO * 5 Then
                            .Item("17").Exento = mSALMINIMO * 5
                        End If
                    Else
                        If (.Item("17").Total / 2) > mSALMINIMO * 10 Then
                            .Item("17").Exento = mSALMINIMO * 10
                        End If
                    End If

                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sunday premium is days times daily salary times the gPARAMS02.PrimaDominical rate. One
    ''' Factor per day is exempt; Factor is the daily UMA or the minimum wage, depending on the
    ''' concept's Exento_UMA flag.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) '_19_
        '*********************************************************************************************
        'prima dominical
        ' Existe un cliente donde :NO domingo dias de asueto, ni cuando el trabajdor tiene como descanso el día domingo

        '03072018 se agrega el parametro para no pagar prima dominical
        'en corporativo y a directores

        '14032024 Se modifica final del concepto de prima dominical.

        Try

            Dim Factor As Double
            With mTRABAJADOR
                With mCONCEPTOS

                    ' When nothing was captured and both day counts are 0, the method writes
                    ' nothing, leaving Total, EX19 and the accumulators untouched.
                    If .Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And Not .Item("19").Capturado Then

                    Else
                        ' Cap2 takes priority over Cap1 and skips the checks on worker type,
                        ' department, post and rest days that the Cap1 branch applies.
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            Factor = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' Example: Cap2 = 2, SueldoDiario = 400 and a rate of 0.25 give a
                            ' Total of 200. With Factor 80 the cap is 160, so EX19 = 160, PGR1
                            ' grows by 40 and Gravado = 40. At or under the cap, the whole Total
                            ' is exempt and PGR1 is unchanged.
                            If .Item("19").Total > Factor * .Item("19").Cap2 Then
                                .Item("EX19").Total = Factor * .Item("19").Cap2
                                .Item("PGR1").Total += .Item("19").Total - (Factor * .Item("19").Cap2)
                                .Item("19").Exento = Factor * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Exit Function
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Exit Function
                            End If
                        Else
                            If .Item("19").Cap1 <> 0 Then
                                'Validar dias 
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) <> 0 Then .Item("19").Capturado = False : Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then .Item("19").Capturado = False : Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then .Item("19").Capturado = False : Exit Function

                                ' A worker whose first or second rest day is Sunday gets no
                                ' premium for Cap1 days, and the concept is marked as not
                                ' captured.
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If

                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                Factor = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                ' Same split as the Cap2 branch, with Cap1 days setting the cap.
                                If .Item("19").Total > Factor * .Item("19").Cap1 Then
                                    .Item("EX19").Total = Factor * .Item("19").Cap1
                                    .Item("PGR1").Total += .Item("19").Total - (Factor * .Item("19").Cap1)
                                    .Item("19").Exento = Factor * .Item("19").Cap1
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    Exit Function
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    Exit Function
                                End If

                            End If
                        End If

                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Same computation and branching as p_19_PRIMA_DOMINICAL_, with two differences: the taxable
    ''' excess is not added to PGR1, and the exclusion lists are matched against the key surrounded
    ''' by commas.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_NORMAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) '_19_
        '*********************************************************************************************
        'prima dominical
        ' Existe un cliente donde :NO domingo dias de asueto, ni cuando el trabajdor tiene como descanso el día domingo

        '03072018 se agrega el parametro para no pagar prima dominical
        'en corporativo y a directores

        '14032024 Se modifica final del concepto de prima dominical.

        Try

            Dim Factor As Double
            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And Not .Item("19").Capturado Then

                    Else
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            Factor = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' Only EX19 and the concept's own Exento and Gravado are written here;
                            ' PGR1 keeps its value.
                            If .Item("19").Total > Factor * .Item("19").Cap2 Then
                                .Item("EX19").Total = Factor * .Item("19").Cap2
                                .Item("19").Exento = Factor * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Exit Function
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Exit Function
                            End If
                        Else
                            If .Item("19").Cap1 <> 0 Then
                                'Validar dias 
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function

                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If

                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                Factor = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                If .Item("19").Total > Factor * .Item("19").Cap1 Then
                                    .Item("EX19").Total = Factor * .Item("19").Cap1
                                    .Item("19").Exento = Factor * .Item("19").Cap1
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    Exit Function
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    Exit Function
                                End If

                            End If
                        End If

                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Vacation pay is days times the daily salary. The days come from the first nonzero of Cap1,
    ''' Cap2 and Cap3, or else from the DVAC concept's Total.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '25072024. Se modifica metodo para evitar un error al checar los números en los conceptos por la versión de visual studio . 

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' Only the Cap1 path records the days in DVAC.Cap1; Cap2 and Cap3 pay the same
                    ' way without touching DVAC.
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                    ' The DVAC fallback runs only for a positive DVAC Total, and it copies those
                    ' days into Cap1, which the proportional premium later sums with 20A.Cap1. If
                    ' no source applies, Total is not reassigned but is still added to PGR1.
                    ElseIf .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        .Item("20").Cap1 = .Item("DVAC").Total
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
    ''' A captured concept pays Cap1 days at the daily salary (0 when Cap1 is 0) and copies Cap1
    ''' into DVAC.Cap1. An uncaptured one pays the DVAC Total as days and copies that Total into
    ''' Cap1.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '' Vacaciones No Disfrutadas
        Try
            With mCONCEPTOS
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
                    .Item("20A").Cap1 = .Item("DVAC").Total

                End If

                .Item("PGR1").Total += .Item("20A").Total

                ' The amount is fully taxable and has already been added to PGR1 above.
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses the premium rule from gPARAMS02.TipoPrimaVacacional: "P" is proportional and "A" is
    ''' anniversary. Any other value leaves concept 21 uncomputed.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'PRIMA VACACIONAL
        'la prima puede ser proporcional o de aniversario


        Try
            If gPARAMS02.TipoPrimaVacacional = "P" Then 'PROPORCIONAL
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then 'ANIVERSARIO
                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'PRIMA VACACIONAL PROPORCIONAL


        Try
            Dim mCONTROL As CLS_CONCEPTO

            Dim mTOTALEXENTO As Double
            ' The yearly exemption ceiling is fifteen minimum wages; for example, 1500 for a
            ' minimum of 100.
            Dim mSALMINIMOEXENTO As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15)

            With mCONCEPTOS
                '21	PRIMA VACACIONAL PROPORCIONAL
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
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * 0.25
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If
                'EX21
                If Not mCONCEPTOSANUALES Is Nothing Then

                    mCONTROL = mCONCEPTOSANUALES.Item("EX21")

                    If mPERIODO.IsAnioInicio Then
                        mTOTALEXENTO = mSALMINIMOEXENTO
                    Else

                        ' Both numbers are compared as text, so a ceiling that is exactly used up
                        ' gives 0 instead of a tiny floating-point remainder. Any overshoot is
                        ' clamped to 0 just below.
                        If mSALMINIMOEXENTO.ToString = mCONTROL.AcumuladoAnual.ToString Then
                            mTOTALEXENTO = 0
                        Else
                            mTOTALEXENTO = mSALMINIMOEXENTO - mCONTROL.AcumuladoAnual
                        End If
                    End If

                    If mTOTALEXENTO < 0 Then
                        mTOTALEXENTO = 0
                    End If


                    ' Example: a ceiling of 1500 with 1200 accumulated leaves 300, so a Total of
                    ' 500 gives EX21 = 300, PGR1 + 200 and Gravado = 200. If the remainder exceeds
                    ' Total, all of Total is exempt.
                    If mTOTALEXENTO > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total

                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf mTOTALEXENTO > 0 Then
                        .Item("EX21").Total = mTOTALEXENTO
                        .Item("PGR1").Total += (.Item("21").Total - mTOTALEXENTO)
                        .Item("21").Exento = mTOTALEXENTO
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        ' With nothing left of the ceiling, EX21 and Exento are set to 0.01 and
                        ' Gravado to the whole Total.
                        .Item("EX21").Total = 0.01
                        .Item("21").Exento = 0.01
                        .Item("21").Gravado = .Item("21").Total

                    End If
                ElseIf (.Item("21").Total > mSALMINIMOEXENTO) And (.Item("21").Total > 0) Then
                    .Item("EX21").Total = mSALMINIMOEXENTO
                    .Item("PGR1").Total += (.Item("21").Total - mSALMINIMOEXENTO)
                    .Item("21").Exento = mSALMINIMOEXENTO
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                Else
                    .Item("EX21").Total = .Item("21").Total
                    .Item("21").Exento = .Item("21").Total
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                End If

                ' The exempt part set by whichever branch ran is added to the EXEN accumulator.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the premium only in a period that contains the worker's anniversary. It uses the
    ''' vacation days and premium percentage configured for the worker type and the service year
    ''' being completed.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'PRIMA VACACIONAL ANIVERSARIO
        Try
            Dim mCONTROL As CLS_CONCEPTO


            Dim mTOTALEXENTO As Double
            Dim mSALMINIMOEXENTO As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15)

            Dim DR() As DataRow

            Dim mDIAS As Integer = 0
            Dim mPORCENTAJE As Integer = 0
            Dim mANIV As Double

            With mCONCEPTOS
                Dim mFECHAANTIGUEDAD As Date
                ' Seniority runs from FechaIngreso unless it holds the empty Date value, in which
                ' case FechaAlta is used.
                mFECHAANTIGUEDAD = CDate(IIf(mTRABAJADOR.FechaIngreso = CDate("0:00:00"), mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso))
                ' The anniversary is built as text, day then month of the seniority date plus the
                ' period's Ejercicio year, and parsed with the current culture, so that culture
                ' must read day-first dates. The period must start after the seniority date and
                ' contain the anniversary.
                If (mFECHAANTIGUEDAD < mPERIODO.FechaInicial) And (mPERIODO.FechaInicial <= CDate(mFECHAANTIGUEDAD.Day.ToString + "/" + mFECHAANTIGUEDAD.Month.ToString + "/" + mPERIODO.Ejercicio.ToString.Trim)) And (mPERIODO.FechaFinal >= CDate(mFECHAANTIGUEDAD.Day.ToString + "/" + mFECHAANTIGUEDAD.Month.ToString + "/" + mPERIODO.Ejercicio.ToString.Trim)) Then

                    ' Days are counted up to two months before the period start, then divided by
                    ' 365, truncated and incremented. For example, 1790 days give 4.9, which
                    ' truncates to 4, so service year 5 is looked up.
                    mANIV = DateDiff(DateInterval.Day, mFECHAANTIGUEDAD, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                    mANIV = Decimal.Truncate(mANIV)
                    mANIV = mANIV + 1

                    ' Rows of dbTIPOSINTEGRACION are filtered by worker type and service year,
                    ' with single quotes doubled so the filter expression stays valid. Only the
                    ' first match is used; no match leaves days and percentage at 0, so Total is
                    ' 0.
                    DR = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mANIV & "'")

                    If DR.Length > 0 Then
                        mDIAS = DR(0).Item("dias_vacaciones")
                        mPORCENTAJE = DR(0).Item("porcentaje_prima")
                    End If

                    ' Example: 12 days at SueldoDiario 300 and 25 % give 3600 × 0.25 = 900, and
                    ' Cap1 records the 12 days.
                    .Item("21").Total = ((mDIAS * mTRABAJADOR.SueldoDiario) * (mPORCENTAJE / 100))
                    .Item("21").Cap1 = mDIAS


                    'EX21
                    If Not mCONCEPTOSANUALES Is Nothing Then

                        mCONTROL = mCONCEPTOSANUALES.Item("EX21")

                        If mPERIODO.IsAnioInicio Then
                            mTOTALEXENTO = mSALMINIMOEXENTO
                        Else

                            If mSALMINIMOEXENTO.ToString.Trim = mCONTROL.AcumuladoAnual.ToString.Trim Then
                                mTOTALEXENTO = 0
                            Else
                                mTOTALEXENTO = mSALMINIMOEXENTO - mCONTROL.AcumuladoAnual
                            End If
                        End If

                        If mTOTALEXENTO < 0 Then
                            mTOTALEXENTO = 0
                        End If


                        ' Follows the proportional rule's ceiling logic, but this annual branch
                        ' leaves PGR1 unchanged, even when only part of Total is exempt.
                        If mTOTALEXENTO > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf mTOTALEXENTO > 0 Then
                            .Item("EX21").Total = mTOTALEXENTO
                            .Item("21").Exento = mTOTALEXENTO
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf mTOTALEXENTO = 0 Then
                            .Item("EX21").Total = 0.01
                            .Item("21").Exento = 0.01
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    ElseIf (.Item("21").Total > mSALMINIMOEXENTO) And (.Item("21").Total > 0) Then
                        .Item("EX21").Total = mSALMINIMOEXENTO
                        .Item("PGR1").Total += (.Item("21").Total - mSALMINIMOEXENTO)
                        .Item("21").Exento = mSALMINIMOEXENTO
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If

                ' Outside an anniversary period, concept 21 and EX21 are not written here, yet
                ' EXEN still receives whatever EX21.Total holds.
                .Item("EXEN").Total += .Item("EX21").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function


End Class
