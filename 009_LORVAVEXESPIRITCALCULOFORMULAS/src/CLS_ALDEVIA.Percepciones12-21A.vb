' Computes payroll perception concepts for one worker in one period. Codes 12 to 21A read captured
' inputs (Cap1, Cap2, Cap3, Capturado) from a concept collection and write Total, Exento and
' Gravado back onto each concept. Each routine adds its taxable part to the running "PGR1" total
' and its exempt part to "EXEN", through the companions EX19 and EX21 where they exist; because
' these use +=, running a routine twice for one worker counts its amount twice. Exempt caps come
' from the global gPARAMS02 (UMA_Diario or SalarioMinimoDf). Prima vacacional reads the totals of
' 20 and 20A, so those must be computed first; errors are shown in a message box, not propagated.
Imports System.Data.SqlClient
Imports LORVAVEX.Srvr
Imports LORVAVEX.Cls_Db
Imports System.Data.Odbc
Imports System.Math

Partial Public Class CLS_ALDEVIA
    Implements I_FORMULARIO
#Region "F17_FESTIVO_TRABAJADO"
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal Dias As Double, ByVal MontoAnterior As Double,
                                  ByVal nExentos As Double, ByVal AplicaUMA As String) As Double()

        ' DPAR has indices 0 to 3. Index 0 gets the full amount, index 1 the part up to the cap
        ' (or the whole amount for low wages), and index 2 the remainder; index 3 is not assigned
        ' here and returns as 0.
        Dim DPAR(3) As Double
        Try

            With mTRABAJADOR

                ' With zero or negative days nothing is assigned and the caller receives an
                ' all-zero array.
                If Dias > 0 Then
                    ' The comparison is exact and case-sensitive after trimming, so any value
                    ' other than "SI" selects the minimum wage parameter as the daily base.
                    Dim vs As Double = IIf(AplicaUMA.Trim = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    '18/04/24  SE SUMA UN DIA MAS EN EL EXCEDENTE
                    nExentos = IIf((Dias - Decimal.Truncate(CDec(Dias))) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                    ' The incoming nExentos is overwritten: fractional days round up to the next
                    ' whole day, so Dias 2.5 gives 3 and Dias 2 gives 2. The cap is five daily
                    ' bases per counted day, e.g. base 100 with 3 days gives 1500.
                    Dim vsExcendiente As Double = vs * 5 * nExentos

                    ' Each day is paid at double the daily wage, e.g. SueldoDiario 300 and Dias 2
                    ' give 1200.
                    DPAR(0) = .SueldoDiario * 2 * Dias

                    ' A worker whose daily wage does not exceed the base gets the whole amount in
                    ' index 1, and index 2 stays 0.
                    If .SueldoDiario <= vs Then
                        '**PASAN TODO A GRAVADOS
                        DPAR(1) = DPAR(0)
                    Else
                        ' Half of the total is what gets compared to the cap. With total 1200 and
                        ' cap 1500, half (600) fits, so each index gets 600; with cap 400 the
                        ' split becomes 400 and 800.
                        If DPAR(0) / 2 <= vsExcendiente Then
                            DPAR(1) = DPAR(0) / 2
                            DPAR(2) = DPAR(0) / 2
                        Else
                            DPAR(1) = vsExcendiente
                            DPAR(2) = DPAR(0) - vsExcendiente
                        End If
                    End If

                End If

                ' If anything above throws, the message is shown and the function returns Nothing
                ' instead of an array, so callers that index the result would fail.
                SUB_FESTIVO_ = DPAR

            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "12-ANTICIPO_SUELDO_"
    ''' <summary>
    ''' The first non-zero of Cap1, Cap2, Cap3 becomes the amount; if all three are zero, Total
    ''' keeps whatever it already held and that value is still added to PGR1. The whole amount is
    ''' taxable.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf .Item("12").Cap2 <> 0 Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf .Item("12").Cap3 <> 0 Then
                    .Item("12").Total = .Item("12").Cap3
                End If
                ' PGR1 accumulates across concepts, so this adds to the taxable sum left by
                ' earlier routines rather than replacing it.
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "13-GRATIFICACIONES_"
    ''' <summary>
    ''' Uses the same first-non-zero capture rule as concept 12; the entire amount goes to PGR1 and
    ''' nothing is exempt.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
#End Region
#Region "13A-GRATIFICACION_ESPECIAL_"
    ''' <summary>
    ''' Uses the same first-non-zero capture rule as concept 12, applied to key "13A", all of it
    ''' taxable.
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
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "14-RETROACTIVO_"
    ''' <summary>
    ''' Unlike the other captured concepts, Cap1 and Cap2 apply together rather than in order. Cap1
    ''' is the taxable part and Cap2 the exempt part; Cap3 is ignored. For example, Cap1 500 and
    ''' Cap2 200 give Total 700, add 500 to PGR1 and add 200 to EXEN.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vExento As Double, vGravado As Double
                If .Item("14").Cap1 <> 0 Then
                    vGravado = .Item("14").Cap1
                End If
                If .Item("14").Cap2 <> 0 Then
                    vExento = .Item("14").Cap2
                End If
                .Item("14").Total = vGravado + vExento
                .Item("PGR1").Total += vGravado
                .Item("EXEN").Total += vExento
                .Item("14").Exento = vExento
                .Item("14").Gravado = vGravado

            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "15-TURNOS_DOBLES_"
    ''' <summary>
    ''' Cap1 counts shifts, each paid at twice the daily wage: Cap1 1.5 with SueldoDiario 400 gives
    ''' 1200. Both branches produce Cap1 × 2 × wage, since a zero Cap1 yields 0 either way.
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
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "16-COMPENSACIONES_"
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
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "19-PRIMA_DOMINICAL_"
    ''' <summary>
    ''' Cap1 and Cap2 are numbers of Sundays, and Cap2 takes precedence. Only the Cap1 path checks
    ''' the exclusion lists. The exempt part is capped at one daily base per Sunday. For example, 2
    ''' Sundays at wage 1000 with PrimaDominical 0.25 gives 500; with base 100 the cap is 200, so
    ''' 200 is exempt and 300 is added to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A concept marked captured with both counts zero enters here, but neither
                    ' inner branch runs, so Total and EX19 keep their prior values.
                    If Not .Item("19").Cap1 = 0 Or Not .Item("19").Cap2 = 0 Or .Item("19").Capturado Then
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ' Exento_UMA selects whether the per-Sunday base is the UMA daily
                            ' value or the minimum wage parameter.
                            Dim vMontoExento As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' When the premium does not exceed the cap, for example wage 400
                            ' giving 200 against a cap of 200, all of it is exempt and nothing is
                            ' added to PGR1.
                            If .Item("19").Total > vMontoExento * .Item("19").Cap2 Then
                                .Item("EX19").Total = vMontoExento * .Item("19").Cap2
                                .Item("PGR1").Total += .Item("19").Total - (vMontoExento * .Item("19").Cap2)

                                .Item("19").Exento = vMontoExento * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total

                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then


                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) <> 0 Then
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then
                                Exit Function
                            End If
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            Dim vMontoExento As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            If .Item("19").Total > vMontoExento * .Item("19").Cap1 Then
                                .Item("EX19").Total = vMontoExento * .Item("19").Cap1
                                .Item("PGR1").Total += .Item("19").Total - (vMontoExento * .Item("19").Cap1)

                                .Item("19").Exento = vMontoExento * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total

                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If
                    ' This runs whenever the function was not exited early, so any value EX19
                    ' already held is added to EXEN even if no branch above set it.
                    .Item("EXEN").Total += .Item("EX19").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
#End Region

#Region "20_VACACIONES_"
    ''' <summary>
    ''' Cap1 days are also recorded in DVAC, while Cap2 and Cap3 days are not. When nothing is
    ''' captured, days already present in DVAC drive the amount.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
                    ' One extra day of concept 02 is added for every six vacation days, e.g. DVAC
                    ' 12 adds 2. Total 02 then grows by the wage times the whole accumulated 02
                    ' Cap1, including any days it held before, and SEPD receives the same day
                    ' count.
                    If .Item("DVAC").Total > 0 Then
                        .Item("02").Cap1 += .Item("DVAC").Total / 6
                        .Item("02").Total += mTRABAJADOR.SueldoDiario * .Item("02").Cap1
                        .Item("SEPD").Total += .Item("02").Cap1
                    End If

                    ' Vacation pay is fully taxable; nothing is sent to EXEN.
                    .Item("PGR1").Total += .Item("20").Total
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' When the concept is captured, Cap1 is days times the daily wage and Cap2 is a direct amount.
    ''' Otherwise, pay is prorated from the anniversary date to the leaving date (FechaBaja), and
    ''' Cap1 is overwritten with the computed days. The Try sits inside the With blocks, so errors
    ''' inside are still reported.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    Dim dias_laborados As Integer
                    Dim vFechaAniv As Date
                    Dim nDiasVacaciones As Double
                    Dim nDiasVac, nDiasPrimaVac, nTotalVacaciones As Double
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
                        ' The date returned by fnUltimoAniversario is moved back one year when the
                        ' leaving date falls before it, so the span always starts on an
                        ' anniversary not after FechaBaja.
                        vFechaAniv = fnUltimoAniversario(mTRABAJADOR.FechaIngreso)
                        'MUESTRA EL ANIVERSARIO ANTERIOR
                        If mTRABAJADOR.FechaBaja < vFechaAniv Then
                            vFechaAniv = DateAdd(DateInterval.Year, -1, vFechaAniv)
                        End If
                        ' The day count includes both ends: anniversary 1 March and leaving date
                        ' 31 March give 31 days.
                        dias_laborados = DateDiff(DateInterval.Day, vFechaAniv, mTRABAJADOR.FechaBaja) + 1


                        ' Entitled days are prorated over 365, e.g. 12 days of entitlement and 31
                        ' worked days give about 1.019 days, then multiplied by the daily wage.
                        nDiasVac = (mTRABAJADOR.PrestacionVacaciones / 365) * dias_laborados
                        nTotalVacaciones = nDiasVac * mTRABAJADOR.SueldoDiario
                        nDiasVacaciones = .Item("20A").Total
                        Dim dTotalPrimaVacacional As Double = mTRABAJADOR.PrestacionPrimaVacacional / 100
                        .Item("20A").Cap1 = nDiasVac
                        .Item("20A").Total = nTotalVacaciones
                        .Item("PGR1").Total += nTotalVacaciones
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If
                Catch ex As Exception
                    MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
                End Try
            End With
        End With
    End Function
#Region "21-PRIMA_VACACIONAL_"
    ''' <summary>
    ''' Selects the calculation by the global TipoPrimaVacacional: "P" selects the proportional
    ''' method and "A" the anniversary method. Any other value computes nothing and leaves EXEN
    ''' untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
#End Region
#Region "21-PRIMA_VACACIONAL_PROPORCIONAL_"
    ''' <summary>
    ''' The exempt cap is 15 daily bases, chosen by Exento_UMA. A captured Cap1 is days at 25% of
    ''' the wage, Cap2 is a direct amount, and Cap3 is a percentage of the combined totals of 20 and
    ''' 20A. Uncaptured, the premium is 25% of those totals, so vacations must already be computed.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            Dim vTopeExento As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            Dim vMontoExento As Double, VExcento As Double
                            If mCONCEPTOS.Item("21").Capturado Then
                                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * 0.25
                                ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                                ElseIf mCONCEPTOS.Item("21").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mCONCEPTOS.Item("21").Cap3 / 100)
                                Else
                                    mCONCEPTOS.Item("21").Total = 0
                                End If
                            Else
                                mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * 0.25

                            End If

                            ' With annual data, the cap left for the year is the full cap at year
                            ' start, or the cap minus EX21's accumulated annual amount otherwise,
                            ' floored at 0. For example, a cap of 1500 with 1200 used leaves 300;
                            ' a premium of 500 then splits into 300 exempt and 200 taxable.
                            If Not (mCONCEPTOSANUALES Is Nothing) Then
                                With mCONCEPTOSANUALES
                                    Dim x As CLS_CONCEPTO = .Item("EX21")
                                    If mPERIODO.IsAnioInicio Then
                                        vMontoExento = vTopeExento
                                    Else
                                        vMontoExento = (vTopeExento - x.AcumuladoAnual)
                                    End If
                                    If vMontoExento < 0 Then
                                        vMontoExento = 0
                                    End If

                                    ' The comparison is strict, but when the remaining cap equals
                                    ' the total the other branch gives the same split: all exempt
                                    ' and nothing added to PGR1.
                                    If vMontoExento > mCONCEPTOS.Item("21").Total Then
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    Else
                                        mCONCEPTOS.Item("EX21").Total = vMontoExento
                                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("21").Total - vMontoExento
                                        mCONCEPTOS.Item("21").Exento = vMontoExento
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                End With
                            Else

                                ' Without annual data, the full 15-base cap applies to this period
                                ' alone; a zero or negative total goes to the all-exempt branch.
                                If vTopeExento < mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = vTopeExento
                                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("21").Total - vTopeExento
                                    mCONCEPTOS.Item("21").Exento = vTopeExento
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            End If

                            ' EX21 carries the exempt part into the global exempt sum.
                            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
#End Region
#Region "21-PRIMA_VACACIONAL_ANIVERSARIO_"
    ''' <summary>
    ''' Pays the premium only in the period whose dates contain the worker's anniversary. Vacation
    ''' days and the percentage come from a table row matching worker type and years of service. The
    ''' same annual or per-period exempt cap as the proportional method then applies.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim total_anios As Double

        Dim cuantos_dias As Integer = 0
        Dim porc_prima As Integer = 0
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES

                            Dim vTopeExento As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            Dim vMontoExento As Double, VExcento As Double
                            ' #12:00:00 AM# is the default Date value, so a hire date never set
                            ' falls back to FechaAlta.
                            Dim FechaIngreso As Date = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                            ' The anniversary checked is the last one on or before the
                            ' period's end, taken from the period's dates. A hire date of
                            ' 29 February falls on 28 February in a non-leap year.
                            Dim vAniversario As Date = FechaIngreso.AddYears(mPERIODO.FechaFinal.Year - FechaIngreso.Year)
                            If vAniversario > mPERIODO.FechaFinal Then vAniversario = vAniversario.AddYears(-1)
                            ' After the adjustment above, the anniversary is never after the
                            ' period end. This test therefore requires the anniversary on or after
                            ' the period start and the hire date before it, which excludes a hire
                            ' within the period itself.
                            If FechaIngreso < mPERIODO.FechaInicial And mPERIODO.FechaInicial <= vAniversario And mPERIODO.FechaFinal >= vAniversario Then

                                ' Service is measured to two months before the period start,
                                ' truncated to whole years, and counted as the current year. Hire
                                ' 2019-06-15 with period start 2024-06-10 gives 1761 days, 4.82
                                ' years, truncated to 4, so year 5.
                                total_anios = (DateDiff(DateInterval.Day, FechaIngreso, mPERIODO.FechaInicial.AddMonths(-2)) / 365)
                                total_anios = Decimal.Truncate(CDec(total_anios))
                                total_anios = total_anios + 1
                                ' Single quotes in the worker type are doubled for the Select
                                ' filter. Only the first matching row is read; with no match, both
                                ' days and percentage stay 0 and the premium comes out 0.
                                Dim dtsACTUAL() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & total_anios & "'")
                                If dtsACTUAL.Length > 0 Then
                                    cuantos_dias = dtsACTUAL(0)("dias_vacaciones")
                                    porc_prima = dtsACTUAL(0)("porcentaje_prima")
                                End If

                                ' For example, 12 days at wage 400 with a 25% premium give 1200.
                                mCONCEPTOS.Item("21").Total = cuantos_dias * mTRABAJADOR.SueldoDiario * (porc_prima / 100)

                                If Not (mCONCEPTOSANUALES Is Nothing) Then
                                    With mCONCEPTOSANUALES
                                        Dim x As CLS_CONCEPTO = .Item("EX21")
                                        If mPERIODO.IsAnioInicio Then
                                            vMontoExento = vTopeExento
                                        Else
                                            vMontoExento = (vTopeExento - x.AcumuladoAnual)
                                        End If
                                        If vMontoExento < 0 Then
                                            vMontoExento = 0
                                        End If

                                        If vMontoExento > mCONCEPTOS.Item("21").Total Then
                                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                        Else
                                            mCONCEPTOS.Item("EX21").Total = vMontoExento
                                            mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("21").Total - vMontoExento
                                            mCONCEPTOS.Item("21").Exento = vMontoExento
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                        End If
                                    End With
                                Else

                                    If vTopeExento < mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0 Then
                                        mCONCEPTOS.Item("EX21").Total = vTopeExento
                                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("21").Total - vTopeExento
                                        mCONCEPTOS.Item("21").Exento = vTopeExento
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    Else
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                End If
                            End If

                            ' This also runs in periods without an anniversary, adding whatever
                            ' EX21 already held even though concept 21 was not recalculated.
                            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
#End Region
#Region "21A-PRIMA_VACACIONAL_CAPTURADA_"
    ''' <summary>
    ''' When captured, Cap1 days times the wage times the Cap2 percentage is used, and both must be
    ''' non-zero; otherwise a non-zero Cap3 is the amount. If not captured or all inputs are zero,
    ''' Total keeps its prior value and is still added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("21A").Capturado Then
                        If mCONCEPTOS.Item("21A").Cap1 <> 0 AndAlso mCONCEPTOS.Item("21A").Cap2 <> 0 Then
                            mCONCEPTOS.Item("21A").Total = mCONCEPTOS.Item("21A").Cap1 * mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("21A").Cap2 / 100)
                        ElseIf mCONCEPTOS.Item("21A").Cap3 <> 0 Then
                            mCONCEPTOS.Item("21A").Total = mCONCEPTOS.Item("21A").Cap3
                        End If
                    End If
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("21A").Total
                    mCONCEPTOS.Item("21A").Exento = 0
                    mCONCEPTOS.Item("21A").Gravado = mCONCEPTOS.Item("21A").Total - mCONCEPTOS.Item("21A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
#End Region
End Class
