' Computes the perception concepts 12 through 24 of one worker's payroll by reading each concept's
' captures (Cap1, Cap2, Cap3 and the Capturado flag) in a shared concept collection and writing
' back its Total, Exento and Gravado. Every method changes the collection in place and adds its
' taxed portion to the running PGR1 concept, while exempt portions go to EXEN and to exempt
' companion concepts such as EX19 and EX21. Some methods read results left by others, so call
' order matters: concept 21 reads the totals of 20 and 20A, concept 20 falls back to DVAC, and
' concept 23 scales by DVIG. The prima vacacional entry point chooses a proportional or an
' anniversary calculation from a global parameter, and both cap the exempt part with a ceiling
' built from a minimum-wage figure and, when given, the year's accumulated exempt amount. Each
' method catches its own exceptions and shows them in a message box, so a failure leaves the
' collection partly updated and the run continues.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports System.Windows.Forms
Partial Public Class CLS_RALMEDOR
    Implements I_FORMULARIO


#Region "PERCEPCIONES"

    ''' <summary>
    ''' Takes the first nonzero capture in the order Cap1, Cap2, Cap3 as the amount, so Cap1=0,
    ''' Cap2=500, Cap3=300 gives Total 500. If all three are zero, Total keeps the value it came in
    ''' with, and that value is still added to PGR1. The whole amount is taxed.
    ''' </summary>
    Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1

                ElseIf .Item("12").Cap2 <> 0 Then
                    .Item("12").Total = .Item("12").Cap2

                ElseIf .Item("12").Cap3 <> 0 Then
                    .Item("12").Total = .Item("12").Cap3
                End If

                ' PGR1 accumulates across all concept methods with +=, so running this method
                ' twice in one calculation adds the amount twice.
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                ' Exento is forced to 0 just before this line, so Gravado always equals Total
                ' here.
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            ' Any exception, such as one from a concept lookup, is shown and swallowed, and the
            ' calculation continues with whatever was already written to the collection.
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero-capture rule as concept 12 for concept 13, with the whole amount
    ''' taxed and added to PGR1.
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
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero-capture rule as concept 12 for concept 13A, with the whole
    ''' amount taxed and added to PGR1.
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
        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Here the captures are two parts rather than alternatives. Cap1 is the taxed part and Cap2
    ''' the exempt part, so Cap1=1000, Cap2=200 gives Total 1200, PGR1 +1000 and EXEN +200. Cap3 is
    ''' not read. Total is always overwritten, so zero captures give 0.
    ''' </summary>
    Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Both locals start at 0, so a zero capture contributes nothing to either part.
                Dim mGravado As Double
                Dim mExento As Double

                If .Item("14").Cap1 <> 0 Then
                    mGravado = .Item("14").Cap1
                End If

                If .Item("14").Cap2 <> 0 Then
                    mExento = .Item("14").Cap2
                End If

                .Item("14").Total = mGravado + mExento

                .Item("PGR1").Total += mGravado
                .Item("EXEN").Total += mExento
                .Item("14").Exento = mExento
                .Item("14").Gravado = mGravado
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 units at twice the daily salary, so Cap1=3 with SueldoDiario=400 gives 3 × 800 =
    ''' 2400. The amount is fully taxed.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When the concept is captured, a zero Cap1 sets Total to 0 explicitly. When it is
                ' not captured, the same product is used directly.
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
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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


    'Prima dominical proporcional
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Cap2 takes precedence over Cap1, and only the Cap1 path applies the exclusion lists and
        ' the Sunday-rest check. The amount is days × SueldoDiario × gPARAMS02.PrimaDominical,
        ' with the exempt part capped at a per-day ceiling times the days. The results go to EX19
        ' and to the concept's own Exento and Gravado, and PGR1 and EXEN are not changed in this
        ' method.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A captured concept with both Cap1 and Cap2 at zero passes this test, but
                    ' neither inner branch then runs, so nothing is changed.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)
                            ' The concept's Exento_UMA flag chooses UMA_Diario over
                            ' SalarioMinimoDf as the per-day exempt ceiling. IIf evaluates both
                            ' arguments before choosing.
                            Dim vTopeExento As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' With Cap2=2, SueldoDiario=500, PrimaDominical=0.25 and a ceiling of
                            ' 100, Total is 250 and the cap is 200, so Exento is 200 and Gravado
                            ' is 50. A total at or below the cap is fully exempt.
                            If .Item("19").Total > (vTopeExento * .Item("19").Cap2) Then
                                .Item("EX19").Total = (vTopeExento * .Item("19").Cap2)
                                .Item("19").Exento = (vTopeExento * .Item("19").Cap2)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If

                        ElseIf .Item("19").Cap1 <> 0 Then
                            'INICIO VALIDACION PRIMA DOMIMNICAL PARA TIPO TRABAJADOR
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                ' Clearing Capturado and leaving at once keeps Total, Exento,
                                ' Gravado and EX19 as they came in for an excluded worker.
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            'INICIO VALIDACION PRIMA DOMIMNICAL PARA DEPARTAMENTO 
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ''INICIO VALIDACION PRIMA DOMIMNICAL PARA PUESTO
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            'VALIDACION DE SI TRABAJADOR TIENE COMO DESCANSO EL DOMIMGO NO SE LE PAGA PRIMA DOMIMNICAL
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            'FIN VALIDACION PRIMA DOMIMNICAL

                            .Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)
                            ' This uses the same ceiling choice as the Cap2 path, now scaled by
                            ' Cap1 days instead of Cap2.
                            Dim vTopeExento As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            If .Item("19").Total > (vTopeExento * .Item("19").Cap1) Then
                                .Item("EX19").Total = (vTopeExento * .Item("19").Cap1)
                                .Item("19").Exento = (vTopeExento * .Item("19").Cap1)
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


    ''PROPORCIONAL Y ANIVERSARIO
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'ANIVERSARIO 
        '1.-COLOCARÁ EN CAPTURA LA CANTIDAD DE DIAS YA DETERMINADA POR LA ANTIGÜEDAD DEL TRABAJADOR 
        Try
            ' Cap1, Cap2 or Cap3, taken in that order, is a number of days multiplied by
            ' SueldoDiario. Only the Cap1 path also copies the days into DVAC.Cap1. With no
            ' capture, the method falls back to DVAC.Total days, so 6 days at 300 gives 1800. If
            ' DVAC.Total is not positive, Total keeps its incoming value. The amount is fully
            ' taxed.
            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * (mTRABAJADOR.SueldoDiario)
                        .Item("DVAC").Cap1 = .Item("20").Cap1

                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario

                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario

                    Else
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = (mTRABAJADOR.SueldoDiario) * .Item("DVAC").Total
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

    ''PROPORCIONAL Y ANIVERSARIO
    Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADOR8 As CLS_TRABAJADORc = mTRABAJADOR
        Dim mCONCEPTOS8 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' When captured, Cap1 is a number of days at SueldoDiario, Cap2 is a direct
                    ' amount, and with neither the Total becomes 0.
                    If .Item("20A").Capturado Then
                        If .Item("20A").Cap1 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap1 * (mTRABAJADOR.SueldoDiario)

                        ElseIf .Item("20A").Cap2 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap2

                        Else
                            .Item("20A").Total = 0
                        End If

                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    Else
                        'PROPORCIONA SEGUN NOM02
                        Dim vDatetmp As Date, vTmpDias As Integer
                        Dim vDiasVacaciones As Double, vImporteVaca As Double

                        ' The proportional span starts at the date fnUltimoAniversario returns for
                        ' FechaIngreso. If FechaBaja falls before that date, the start moves back
                        ' one year so the span ends at FechaBaja.
                        vDatetmp = fnUltimoAniversario(mTRABAJADOR8.FechaIngreso)
                        If mTRABAJADOR8.FechaBaja < vDatetmp Then vDatetmp = DateAdd(DateInterval.Year, -1, vDatetmp)

                        ' The +1 counts both end days, so a start on the 1st and a FechaBaja on
                        ' the 10th of the same month gives 10 days.
                        vTmpDias = DateDiff(DateInterval.Day, vDatetmp, mTRABAJADOR8.FechaBaja) + 1

                        ' Prorates the yearly PrestacionVacaciones over 365 days. An entitlement
                        ' of 12 over 73 days gives 12/365 × 73 = 2.4 days, and at SueldoDiario 500
                        ' that is 1200.
                        vDiasVacaciones = (mTRABAJADOR8.PrestacionVacaciones / 365) * vTmpDias
                        vImporteVaca = (vDiasVacaciones * mTRABAJADOR.SueldoDiario)

                        ' The computed fractional days are stored in Cap1, and the amount is added
                        ' to PGR1 as fully taxed.
                        .Item("20A").Cap1 = vDiasVacaciones
                        .Item("20A").Total = vImporteVaca
                        .Item("PGR1").Total = .Item("PGR1").Total + vImporteVaca
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''PROPORCIONAL
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' A TipoPrimaVacacional of "P" selects the proportional calculation and "A" selects
            ' the anniversary one. Any other value leaves concept 21 and EXEN untouched.
            If gPARAMS02.TipoPrimaVacacional = "P" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' In this proportional calculation, the captured concept uses Cap1 days × SueldoDiario × 0.25,
    ''' or Cap2 as an amount, or Cap3 as a percentage of the totals of 20 and 20A. Without a
    ''' capture, it takes 0.25 of those two totals, so concepts 20 and 20A must be computed first.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The exempt ceiling is fifteen times the figure GetSalarioMinimo_ returns for this
            ' worker and period.
            Dim xSueldoMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

            With mCONCEPTOS
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * (mTRABAJADOR.SueldoDiario) * 0.25

                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2

                    ElseIf .Item("21").Cap3 <> 0 Then
                        ' Totals of 3000 for concept 20 and 0 for 20A with Cap3=25 give 750.
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)

                    Else
                        .Item("21").Total = 0
                    End If

                Else
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * 0.25
                End If
                ''EMPIEZA PARTE EXCENTA
                If Not mCONCEPTOSANUALES Is Nothing Then
                    Dim xSaldoExento As Double
                    Dim xManualA_Exento As CLS_CONCEPTO

                    ''EMPIEZA_PARTE_EXENTA_PRIMA_VACACIONAL
                    xManualA_Exento = mCONCEPTOSANUALES.Item("EX21")

                    If mPERIODO.IsAnioInicio Then
                        xSaldoExento = xSueldoMinimo
                    Else
                        xSaldoExento = (xSueldoMinimo - xManualA_Exento.AcumuladoAnual)
                    End If

                    ' The clamp keeps an overspent ceiling from producing a negative exemption.
                    ' The whole amount is then taxed.
                    If xSaldoExento < 0 Then xSaldoExento = 0

                    ' The test is strict, so a balance equal to the total takes the else branch
                    ' and adds 0 to PGR1.
                    If xSaldoExento > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    Else
                        .Item("EX21").Total = xSaldoExento
                        .Item("PGR1").Total += (.Item("21").Total - xSaldoExento)
                        .Item("21").Exento = xSaldoExento
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                    ''TERMINA_PARTE_EXENTA_PRIMA_VACACIONAL

                ElseIf (xSueldoMinimo < .Item("21").Total) And (.Item("21").Total > 0) Then
                    .Item("EX21").Total = xSueldoMinimo
                    .Item("PGR1").Total += (.Item("21").Total - xSueldoMinimo)
                    .Item("21").Exento = xSueldoMinimo
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                Else
                    .Item("EX21").Total = .Item("21").Total
                    .Item("21").Exento = .Item("21").Total
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                End If

                ' EX21 is added to EXEN on every path, including when concept 21's total is 0.
                .Item("EXEN").Total += .Item("EX21").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''ANIVERSARIO
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADOR2 As CLS_TRABAJADORc = mTRABAJADOR
        Dim mPERIODO2 As CLS_PERIODO = mPERIODO
        Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mCONCEPTOSANUALES2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

        Dim xAntiguedad As Double
        Dim xDiasVac As Integer = 0
        Dim xPorcPV As Integer = 0

        Try
            ' The ceiling uses the same fifteen-times minimum-wage figure as the proportional
            ' calculation.
            Dim xSueldoMinimo1 As Double = GetSalarioMinimo_(mTRABAJADOR2, mPERIODO2) * 15
            ' A FechaIngreso equal to Date.MinValue is treated as not set, and FechaAlta is used
            ' instead.
            Dim xFechaIngreso As Date = IIf(mTRABAJADOR2.FechaIngreso = Date.MinValue, mTRABAJADOR2.FechaAlta, mTRABAJADOR2.FechaIngreso)
            ' The anniversary is first placed in the year of FechaInicial. If that falls before
            ' the period, it is placed in the year of FechaFinal instead, which only changes the
            ' date when the period crosses into a new year.
            Dim xAniversario As Date = xFechaIngreso.AddYears(mPERIODO2.FechaInicial.Year - xFechaIngreso.Year)
            If xAniversario < mPERIODO2.FechaInicial Then xAniversario = xFechaIngreso.AddYears(mPERIODO2.FechaFinal.Year - xFechaIngreso.Year)

            With mCONCEPTOS
                ' This runs only when the worker was hired before the period starts and the hire
                ' day and month, placed in the period's year, fall inside the period.
                ' Otherwise item 21 keeps the values it came in with, and only the EXEN addition
                ' at the end runs.
                If xFechaIngreso < mPERIODO2.FechaInicial And mPERIODO2.FechaInicial <= xAniversario And mPERIODO2.FechaFinal >= xAniversario Then
                    ' Seniority counts the days from hire to two months before FechaInicial,
                    ' divides by 365, truncates and adds 1. For example, 1500 days gives 4.11,
                    ' which truncates to 4 and becomes 5.
                    xAntiguedad = DateDiff(DateInterval.Day, xFechaIngreso, (mPERIODO.FechaInicial.AddMonths(-2))) / 365
                    xAntiguedad = Decimal.Truncate(xAntiguedad)
                    xAntiguedad += 1

                    ' Looks up the row for the worker's TipoTrabajador and seniority in
                    ' dbTIPOSINTEGRACION, with the seniority written as a quoted string. With no
                    ' matching row, days and percentage stay 0, so Total becomes 0.
                    Dim dr() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & xAntiguedad & "'")
                    'SI EXISTE SE REALIZA EL PROCESO
                    If dr.Length > 0 Then
                        xDiasVac = CInt(dr(0).Item("dias_vacaciones"))
                        xPorcPV = CInt(dr(0).Item("porcentaje_prima"))
                    End If

                    Dim xSueldoDiario = mTRABAJADOR2.SueldoDiario
                    ' For example, 12 days at SueldoDiario 400 with a 25 percent premium gives 12
                    ' × 400 × 0.25 = 1200.
                    .Item("21").Total = xDiasVac * xSueldoDiario * (xPorcPV / 100)

                    ' The exempt split follows the same rules as the proportional calculation,
                    ' using this method's own ceiling.
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        Dim xSaldoExento1 As Double
                        Dim xManualA_Exento1 As CLS_CONCEPTO

                        ''EMPIEZA_PARTE_EXENTA_PRIMA_VACACIONAL
                        xManualA_Exento1 = mCONCEPTOSANUALES2.Item("EX21")

                        If mPERIODO2.IsAnioInicio Then
                            xSaldoExento1 = xSueldoMinimo1
                        Else
                            xSaldoExento1 = (xSueldoMinimo1 - xManualA_Exento1.AcumuladoAnual)
                        End If

                        If xSaldoExento1 < 0 Then xSaldoExento1 = 0

                        If xSaldoExento1 > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = xSaldoExento1
                            .Item("PGR1").Total += (.Item("21").Total - xSaldoExento1)
                            .Item("21").Exento = xSaldoExento1
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                        ''TERMINA_PARTE_EXENTA_PRIMA_VACACIONAL

                    ElseIf (xSueldoMinimo1 < .Item("21").Total) And (.Item("21").Total > 0) Then
                        .Item("EX21").Total = xSueldoMinimo1
                        .Item("PGR1").Total += (.Item("21").Total - xSueldoMinimo1)
                        .Item("21").Exento = xSueldoMinimo1
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                End If

                ' This also runs outside the anniversary period, adding whatever EX21 held when
                ' the method was called.
                .Item("EXEN").Total += .Item("EX21").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 days × SueldoDiario × Cap2 percent needs both captures nonzero, so 10
    ''' days at 300 with Cap2=50 gives 1500. Otherwise Cap3 is used as an amount. With no match, or
    ''' when not captured, the incoming Total is kept and still added to PGR1 as fully taxed.
    ''' </summary>
    Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR2 As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("21A").Capturado Then
                    If .Item("21A").Cap1 <> 0 AndAlso .Item("21A").Cap2 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap1 * (mTRABAJADOR2.SueldoDiario) * (.Item("21A").Cap2 / 100)

                    ElseIf .Item("21A").Cap3 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap3
                    End If

                End If

                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero-capture rule as concept 12 for concept 22, with the whole amount
    ''' taxed.
    ''' </summary>
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1

                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2

                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If

                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Cap1 is divided by 7 and multiplied by the DVIG total, so Cap1=700 with DVIG=14 gives 1400,
    ''' and DVIG must already hold its value. Cap2 and Cap3 are direct amounts. The result is fully
    ''' taxed.
    ''' </summary>
    Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = (.Item("23").Cap1 / 7) * (.Item("DVIG").Total)

                ElseIf .Item("23").Cap2 <> 0 Then
                    .Item("23").Total = .Item("23").Cap2

                ElseIf .Item("23").Cap3 <> 0 Then
                    .Item("23").Total = .Item("23").Cap3
                End If

                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero-capture rule as concept 12 for concept 24, with the whole amount
    ''' taxed and added to PGR1.
    ''' </summary>
    Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1

                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2

                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If

                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
    End Function

#End Region

End Class
