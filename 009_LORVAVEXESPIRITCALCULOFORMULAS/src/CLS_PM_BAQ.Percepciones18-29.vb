' Calculates payroll concepts keyed "18" through "29" inside a shared concept collection. Each
' function takes its inputs from the concept's captured values (Cap1, Cap2, Cap3) or from other
' concepts' totals, writes Total, and then splits that Total into Exento and Gravado, with Gravado
' = Total − Exento. Exempt amounts are also copied into companion concepts such as "EX18", "EX19"
' and "EX21". Some functions read totals that earlier calculations must already have set: "DVAC",
' "DVAA", "SEPVA", "20" and "20A". p_21_PRIMA_VACACIONAL_ hands non-captured cases to one of three
' variants according to gPARAMS02.TipoPrimaVacacional. Those variants add to "EXEN" (and some add
' to "PGR1") with +=, so running them twice in one calculation counts those amounts twice.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Windows.Forms

Partial Public Class CLS_PM_BAQ
    Implements I_FORMULARIO

    ''' <summary>
    ''' When the concept is captured, Cap1 is a number of days paid at double the daily salary, Cap2
    ''' is a fixed amount, and otherwise the total is zero. When it is not captured, Total keeps
    ''' whatever value it already had. Half of Total is exempt, up to a cap. For example, with
    ''' SueldoDiario 300 and Cap1 1, Total is 600 and half is 300. With a daily base of 100 the cap
    ''' is 5 × 100 = 500, so Exento is 300 and Gravado is 300.
    ''' </summary>
    Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try

            With mTRABAJADOR
            End With
            With mCONCEPTOS

                ' IIf evaluates both of its arguments. The UMA base is chosen only when the text
                ' AplicaUma equals "SI" exactly; any other text selects SalarioMinimoDf. This
                ' concept uses that text field, while concepts 19 and 21 use the boolean
                ' Exento_UMA instead.
                Dim mUMA_SMG As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 Then
                        .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2

                    ElseIf .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2

                    Else
                        .Item("18").Total = 0
                    End If
                End If


                ' Exento is cleared first so that a value from an earlier calculation cannot
                ' survive when the branches below assign it.
                .Item("18").Exento = 0


                ' Cap1 below 2 includes zero, which is the case when the amount came from Cap2.
                ' Those cases get the 5× cap; Cap1 of 2 or more raises the cap to 10×. For
                ' example, Cap1 3 with salary 300 gives Total 1800 and half 900, which is under
                ' the 1000 cap, so Exento is 900.
                If .Item("18").Cap1 < 2 Then

                    If .Item("18").Total / 2 > (mUMA_SMG * 5) Then
                        .Item("18").Exento = mUMA_SMG * 5
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If


                Else
                    If .Item("18").Total / 2 > (mUMA_SMG * 10) Then
                        .Item("18").Exento = mUMA_SMG * 10
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If

                End If

                ' The companion "EX18" concept carries the same exempt figure so it can be
                ' totalled on its own.
                .Item("EX18").Total = .Item("18").Exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

            End With

        Catch ex As Exception
            ' An error only shows a message. The concept may be left partly updated, and the
            ' caller continues.
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Pays a premium for Sunday days worked. Cap2 takes priority over Cap1. The exempt part is
    ''' capped at the daily base multiplied by the number of days, and the whole total is exempt
    ''' when it stays under that cap.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mTRABAJADOR
            End With
            With mCONCEPTOS
                Dim mUMA_SMG As Double
                ' If nothing is captured and the concept is not flagged, the function exits
                ' without touching Total, Exento or the "EX19" concept.
                If .Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And .Item("19").Capturado = False Then
                    Exit Function
                End If

                ' The Cap2 path skips the worker-type, department, position and Sunday-rest
                ' exclusions that the Cap1 path applies. For example, Cap2 2 with SueldoDiario 400
                ' and PrimaDominical 0.25 gives Total 200. With a base of 100 the cap is 200,
                ' which Total does not exceed, so all 200 is exempt.
                If .Item("19").Cap2 <> 0 Then
                    .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                    mUMA_SMG = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    If .Item("19").Total > mUMA_SMG * .Item("19").Cap2 Then
                        .Item("EX19").Total = mUMA_SMG * .Item("19").Cap2
                        .Item("19").Exento = mUMA_SMG * .Item("19").Cap2
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    Else
                        .Item("EX19").Total = .Item("19").Total
                        .Item("19").Exento = .Item("19").Total
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    End If

                ElseIf .Item("19").Cap1 <> 0 Then

                    ' The worker's key is wrapped in commas before the lookup, so the parameter
                    ' list only matches whole entries. The first and last entries need their own
                    ' leading and trailing commas, as in ",A,B,". A match clears Capturado and
                    ' leaves the previous Total in place.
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


                    ' The comparison with "DOMINGO" is made after trimming and is case-sensitive.
                    ' If either rest day is Sunday, the premium is not calculated.
                    If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                        .Item("19").Capturado = False
                        Exit Function
                    End If


                    .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                    mUMA_SMG = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    If .Item("19").Total > mUMA_SMG * .Item("19").Cap1 Then
                        .Item("EX19").Total = mUMA_SMG * .Item("19").Cap1
                        .Item("19").Exento = mUMA_SMG * .Item("19").Cap1
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    Else
                        .Item("EX19").Total = .Item("19").Total
                        .Item("19").Exento = .Item("19").Total
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    End If


                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' A captured Cap1 is paid as days times the daily salary, and the day count is copied into
    ''' "DVAC".Cap1. Otherwise Cap2 is used as the amount, even when it is zero. When not captured,
    ''' the amount comes from "DVAC".Total, which must be computed beforehand; if that is not
    ''' positive, Total stays unchanged. The whole amount is Gravado.
    ''' </summary>
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS

                If .Item("20").Capturado Then
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    Else
                        .Item("20").Total = .Item("20").Cap2
                    End If
                Else
                    If .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        .Item("20").Cap1 = .Item("DVAC").Total
                    End If
                End If

                .Item("20").Exento = 0
                .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same rules as p_20_VACACIONES_, but for concept "20F", using "DVAA" as the
    ''' source and target of the day count.
    ''' </summary>
    Function p_20F_VACACIONES_ANTICIPADAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS

                If .Item("20F").Capturado Then
                    If .Item("20F").Cap1 <> 0 Then
                        .Item("20F").Total = .Item("20F").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAA").Cap1 = .Item("20F").Cap1
                    Else
                        .Item("20F").Total = .Item("20F").Cap2
                    End If
                Else
                    If .Item("DVAA").Total > 0 Then
                        .Item("20F").Total = mTRABAJADOR.SueldoDiario * .Item("DVAA").Total
                        .Item("20F").Cap1 = .Item("DVAA").Total
                    End If
                End If

                .Item("20F").Exento = 0
                .Item("20F").Gravado = .Item("20F").Total - .Item("20F").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_20F_VACACIONES_ANTICIPADAS: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured Cap1 is taken as the amount itself and is not multiplied by the salary. Otherwise
    ''' the day count comes from "SEPVA".Total, is stored in Cap1, and is paid at SueldoDiario. All
    ''' of it is Gravado.
    ''' </summary>
    Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("20C").Capturado = True Then
                    .Item("20C").Total = .Item("20C").Cap1
                Else
                    Dim Cantidad As Double = .Item("SEPVA").Total
                    .Item("20C").Cap1 = Cantidad
                    .Item("20C").Total = Cantidad * mTRABAJADOR.SueldoDiario
                End If

                .Item("20C").Exento = 0
                .Item("20C").Gravado = .Item("20C").Total - .Item("20C").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured values are calculated here without consulting the annual accumulation and without
    ''' adding to "EXEN". Non-captured cases are passed to a variant chosen by TipoPrimaVacacional.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS

                ' The exempt cap is 15 times the chosen daily base. For example, a base of 100
                ' gives a cap of 1500.
                Dim mUMA_SMG As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        ' The days in Cap1 are paid at the daily salary times the worker's
                        ' percentage f_pvaca. For example, 6 days × 500 × 25% = 750, which is
                        ' under a 1500 cap, so all 750 is exempt.
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    Else
                        If .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap2
                        Else
                            .Item("21").Total = 0
                        End If
                    End If

                    ' "EX21" is reset every time. When Total is zero, the Exento and Gravado of
                    ' concept 21 keep their previous values.
                    .Item("EX21").Total = 0
                    If .Item("21").Total <> 0 Then
                        If mUMA_SMG > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = mUMA_SMG
                            .Item("21").Exento = mUMA_SMG
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If


                ElseIf gPARAMS02.TipoPrimaVacacional = "P" Then
                    ' The variants are reached from here only when Capturado is false, so their
                    ' own Capturado branches do not apply on this route. A TipoPrimaVacacional
                    ' other than "P", "A" or "C" leaves concept 21 untouched.
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                    ' On this route the variant only recalculates Total when Cap3 is not zero.
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Pays the premium as a percentage of the vacation pay in the same calculation. That means
    ''' "20" and "20A" must already hold their totals. The exempt part is limited by what remains of
    ''' the annual cap when the annual collection is supplied.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS


                Dim mUMA_SMG As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                Dim mNuevoImporteExento As Double


                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    Else
                        If .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap2
                        ElseIf .Item("21").Cap3 <> 0 Then
                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                        Else
                            .Item("21").Total = 0
                        End If
                    End If

                Else
                    ' For example, a "20" total of 3000 and a "20A" total of 0 at f_pvaca 25 give
                    ' 750. Cap1 records the combined day count.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = CDbl(.Item("20").Cap1 + .Item("20A").Cap1)
                End If

                ' With annual data, the exempt amount still available is the full cap at the start
                ' of the year. Otherwise it is the cap minus the amount already accumulated in
                ' "EX21".
                If Not mCONCEPTOSANUALES Is Nothing Then
                    With mCONCEPTOSANUALES.Item("EX21")


                        If mPERIODO.IsAnioInicio Then
                            mNuevoImporteExento = mUMA_SMG
                        Else
                            ' Equality is tested on the string forms, so the remaining amount is
                            ' forced to zero only when both numbers format identically.
                            If CStr(mUMA_SMG.ToString) = CStr(.AcumuladoAnual.ToString) Then
                                mNuevoImporteExento = 0
                            Else
                                mNuevoImporteExento = mUMA_SMG - .AcumuladoAnual
                            End If
                        End If


                        ' Accumulations above the cap would make the remainder negative, so it is
                        ' floored at zero.
                        If mNuevoImporteExento < 0 Then mNuevoImporteExento = 0

                        If mNuevoImporteExento > mCONCEPTOS.Item("21").Total Then
                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        ElseIf mNuevoImporteExento > 0 Then
                            mCONCEPTOS.Item("EX21").Total = mNuevoImporteExento
                            ' Only the taxed excess in this branch is added to "PGR1". For
                            ' example, a cap of 1500 with 1200 accumulated leaves 300; a Total of
                            ' 750 then gives Exento 300, Gravado 450 and PGR1 += 450.
                            mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - mNuevoImporteExento)
                            mCONCEPTOS.Item("21").Exento = mNuevoImporteExento
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        Else
                            mCONCEPTOS.Item("EX21").Total = 0
                            mCONCEPTOS.Item("21").Exento = 0
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        End If

                    End With
                Else
                    ' Without annual data, the cap is applied to this payment alone.
                    If mUMA_SMG > .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += CDbl(.Item("21").Total - mUMA_SMG)
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = mUMA_SMG
                        .Item("21").Exento = mUMA_SMG
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If

                ' "EXEN" accumulates this payment's exempt part with +=, so it relies on being
                ' called once per calculation.
                .Item("EXEN").Total += .Item("EX21").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Pays the premium only in the period whose date window contains the anniversary of the hire
    ''' date. The amount comes from the days and percentage found in the integration table for the
    ''' worker's seniority.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim DiasVac As Integer = 0
            Dim PorcentajePrima As Integer = 0

            With mCONCEPTOS

                Dim mUMA_SMG As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                Dim mNuevoImporteExento As Double
                ' A FechaIngreso left at the default date falls back to FechaAlta.
                Dim FechaIngreso As Date = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                ' A 29 February hire date is moved to the 28th in a non-leap fiscal year, so that
                ' the anniversary string built below is a real date.
                If mPERIODO.IsBisiesto = False And FechaIngreso.Day.ToString = "29" And FechaIngreso.Month.ToString = "2" Then
                    FechaIngreso = FechaIngreso.AddDays(-1)
                End If
                ' The anniversary is built as a day/month/year string and converted implicitly
                ' when compared with dates, so it is read according to the current culture's date
                ' order.
                Dim FechaVac As String = FechaIngreso.Day.ToString & "/" & FechaIngreso.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim
                Dim FechaInicial As Date, FechaFinal As Date
                Dim FechaCorrecta As Boolean = False
                ' "PA" uses the period's own dates and is always eligible. "IM" and "FM" use the
                ' whole accumulation month, but only in the month's first or last period
                ' respectively. Any other frequency leaves FechaCorrecta false, so no premium is
                ' calculated.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    FechaInicial = mPERIODO.FechaInicial
                    FechaFinal = mPERIODO.FechaFinal
                    FechaCorrecta = True
                End If
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    FechaInicial = CDate("1" & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                    FechaFinal = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                    If mPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then FechaCorrecta = True
                    If mPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then FechaCorrecta = True
                End If
                ' The hire date must fall before the window starts and the anniversary must lie
                ' inside it, ends included. This means a worker hired within the current window
                ' gets nothing in that window.
                If FechaCorrecta = True And FechaIngreso < FechaInicial And FechaInicial <= FechaVac And FechaFinal >= FechaVac Then
                    ' Seniority is counted as the days from hire to two months before the period
                    ' start, divided by 365, truncated, plus one. For example, hire on 15/3/2019
                    ' and a period start of 1/3/2024 give 1753 days, which is 4.80 years,
                    ' truncated to 4, so 5.
                    Dim AniosAntiguedad As Double = DateDiff(DateInterval.Day, FechaIngreso, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                    AniosAntiguedad = CDbl(Fix(CDec(AniosAntiguedad)))
                    AniosAntiguedad = AniosAntiguedad + 1
                    ' Quotes in the worker type are doubled for the filter, and the seniority is
                    ' compared as text. Only the first matching row is used. If no row matches,
                    ' days and percentage stay 0, so Total becomes 0.
                    Dim DatosVac() As Data.DataRow = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & AniosAntiguedad & "'")
                    If DatosVac.Length > 0 Then
                        DiasVac = CInt(DatosVac(0)("dias_vacaciones"))
                        PorcentajePrima = CInt(DatosVac(0)("porcentaje_prima"))
                    End If
                    ' For example, 12 days × 500 × 25% = 1500.
                    .Item("21").Total = DiasVac * mTRABAJADOR.SueldoDiario * (PorcentajePrima / 100)
                    .Item("21").Cap1 = DiasVac
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        With mCONCEPTOSANUALES.Item("EX21")
                            ' This follows the same annual-remainder logic as the proportional
                            ' variant, but here the annual branch adds nothing to "PGR1".
                            If mPERIODO.IsAnioInicio Then
                                mNuevoImporteExento = mUMA_SMG
                            Else
                                If mUMA_SMG.ToString.Trim = .AcumuladoAnual.ToString.Trim Then
                                    mNuevoImporteExento = 0
                                Else
                                    mNuevoImporteExento = mUMA_SMG - .AcumuladoAnual
                                End If

                            End If

                            If mNuevoImporteExento < 0 Then mNuevoImporteExento = 0

                            If mNuevoImporteExento > mCONCEPTOS.Item("21").Total Then
                                mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            ElseIf mNuevoImporteExento > 0 Then
                                mCONCEPTOS.Item("EX21").Total = mNuevoImporteExento
                                mCONCEPTOS.Item("21").Exento = mNuevoImporteExento
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            ElseIf mNuevoImporteExento = 0 Then
                                mCONCEPTOS.Item("EX21").Total = 0
                                mCONCEPTOS.Item("21").Exento = 0
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            End If

                        End With
                    Else
                        ' Without annual data, any amount over the 15× cap is added to "PGR1" and
                        ' the cap becomes Exento.
                        If .Item("21").Total > mUMA_SMG Then
                            .Item("EX21").Total = mUMA_SMG
                            .Item("PGR1").Total += CDbl(.Item("21").Total - mUMA_SMG)
                            .Item("21").Exento = mUMA_SMG
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    End If
                End If
                ' This runs even outside the anniversary window, so "EXEN" also receives whatever
                ' "EX21" currently holds.
                .Item("EXEN").Total += .Item("EX21").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Both Cap1 and Cap2 must be non-zero: Cap1 is the days and Cap2 is the percentage. Otherwise
    ''' Cap3 is taken as the amount. For example, 10 days × 400 × 25% = 1000.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS

                Dim mUMA_SMG As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                Dim mNuevoImporteExento As Double

                If .Item("21").Capturado = True Or .Item("21").Cap3 <> 0 Then
                    If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If

                ' Unlike the other variants, there is no string-equality shortcut here. When the
                ' remaining annual exemption does not exceed Total, the remainder becomes Exento
                ' even if it is zero, and nothing is added to "PGR1".
                If Not mCONCEPTOSANUALES Is Nothing Then
                    With mCONCEPTOSANUALES.Item("EX21")

                        If mPERIODO.IsAnioInicio Then
                            mNuevoImporteExento = mUMA_SMG
                        Else
                            mNuevoImporteExento = mUMA_SMG - .AcumuladoAnual
                        End If

                        If mNuevoImporteExento < 0 Then mNuevoImporteExento = 0

                        If mNuevoImporteExento > mCONCEPTOS.Item("21").Total Then
                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        Else
                            mCONCEPTOS.Item("EX21").Total = mNuevoImporteExento
                            mCONCEPTOS.Item("21").Exento = mNuevoImporteExento
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        End If

                    End With
                Else
                    ' Without annual data, a Total under the cap is fully exempt. Otherwise Exento
                    ' is set to the full 15× cap.
                    If mUMA_SMG > .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = mUMA_SMG
                        .Item("21").Exento = mUMA_SMG
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                End If

                .Item("EXEN").Total += .Item("EX21").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' A captured Cap1 is the amount. When not captured, the existing Total is kept. All of it is
    ''' Gravado.
    ''' </summary>
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                If .Item("22").Capturado Then
                    .Item("22").Total = .Item("22").Cap1
                End If

                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Follows the same rule as p_22_PREMIOxPRODUCTIVIDAD_, but for concept "29": a captured Cap1
    ''' is the amount and everything is Gravado.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

End Class
