' Computes payroll perception concepts for one worker and period. Each p_ routine reads its
' concept's captured values (Cap1 to Cap3 and Capturado) from mCONCEPTOS, sets the concept's
' Total, splits it into Exento and Gravado, and adds to the shared accumulator concepts: PGR1 for
' taxable amounts, EXEN for exempt amounts, and EX19/EX21 for the Sunday and vacation premium
' exemptions. Call order matters because p_20 writes DVAC, 02 and SEPD, and both prima vacacional
' routines read the Totals of 20 and 20A, so vacation concepts must be computed first. Thresholds
' and rates come from gPARAMS02 and GetSalarioMinimo_. SUB_FESTIVO_ returns an array that splits
' double-rate days into total, exempt and taxable parts.
Imports MinetraLogic
Imports MinetraLogic.MOD_GLOBAL
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MinetraModule.CLS_CONCEPTO
Imports MinetraModule

Partial Public Class CLS_SYVILIA
    Implements I_FORMULARIO
    ''' <summary>
    ''' 1
    ''' </summary>
    Private Function SUB_FESTIVO_(mTRABAJADOR As CLS_TRABAJADORc,
                                  mPERIODO As CLS_PERIODO,
                                  Dias As Double, MontoAnterior As Double,
                                  nExentos As Double) As Double()
        ' Four slots, indices 0 to 3. Slot 0 holds the double-rate total, slot 1 the exempt part
        ' and slot 2 the taxable part. Slot 3 is never written, and when Dias is zero or negative
        ' every slot stays 0.
        Dim a(3) As Double
        Dim tes, salmindf As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    'Totales
                    'Gravados = 1
                    'Exentos = 1 al doble y primera parte doble + después
                    If Dias > 0.0# Then

                        ' The same minimum-wage figure serves two purposes: it is the cutoff
                        ' compared with SueldoDiario, and it is the base of the exempt cap.
                        salmindf = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)


                        ' Rounds partial days up to a whole day, so 2.5 becomes 3 and 3 stays 3.
                        ' Whatever value was passed in nExentos is replaced here.
                        nExentos = IIf(Dias - Convert.ToDouble(Decimal.Truncate(Dias)) > 0.0#, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                        ' Exempt cap is five minimum wages per rounded day. For example, salmindf
                        ' 200 and 3 days give tes 3000.
                        tes = salmindf * 5.0# * nExentos


                        'Dias tasa doble
                        a(0) = (mTRABAJADOR.SueldoDiario * 2.0#) * Dias
                        'Exentos al doble
                        If mTRABAJADOR.SueldoDiario <= salmindf Then
                            ' At or below the minimum wage, the whole double pay is exempt and
                            ' a(2) stays 0.
                            a(1) = a(0)
                        Else
                            ' Only the simple half of the double pay competes with the cap.
                            ' Example: SueldoDiario 500 and Dias 3 give a(0) 3000; the half, 1500,
                            ' is at most tes 3000, so 1500 is exempt and 1500 taxable. With
                            ' SueldoDiario 1500, a(0) is 9000; the half, 4500, exceeds 3000, so
                            ' 3000 is exempt and 6000 taxable.
                            If a(0) / 2.0# <= tes Then
                                a(1) = a(0) / 2.0#
                                a(2) = a(0) / 2.0#
                            Else
                                a(1) = tes
                                a(2) = a(0) - tes
                            End If
                        End If
                    End If
                End With
            End With
            Return a
        Catch ex As Exception
            ' After the message, the function reaches its end without a Return, so the caller
            ' receives Nothing instead of an array.
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 12
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The first nonzero capture wins, checked in the order Cap1, Cap2, Cap3. If all
                ' three are zero, Total is not reset and keeps whatever it held before.
                If .Item("12").Cap1 <> 0.0# Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf .Item("12").Cap2 <> 0.0# Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf .Item("12").Cap3 <> 0.0# Then
                    .Item("12").Total = .Item("12").Cap3
                End If

                ' Accumulates into the taxable total PGR1. Running this routine twice for the same
                ' period adds the amount twice.
                .Item("PGR1").Total += .Item("12").Total

                ' Concept 12 is fully taxable, so Gravado always equals Total.
                .Item("12").Exento = 0.0#
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 13 Gratificaciones fijas del trabajador
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Uses the same first-nonzero capture rule as concept 12, and the result is fully
                ' taxable.
                If .Item("13").Cap1 <> 0.0# Then
                    .Item("13").Total = .Item("13").Cap1
                ElseIf .Item("13").Cap2 <> 0.0# Then
                    .Item("13").Total = .Item("13").Cap2
                ElseIf .Item("13").Cap3 <> 0.0# Then
                    .Item("13").Total = .Item("13").Cap3
                End If

                .Item("PGR1").Total += .Item("13").Total

                .Item("13").Exento = 0.0#
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 13A Gratificación extraordinaria
    ''' </summary>
    Public Function p_13A_GRATIFICACION_ESPECIAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same first-nonzero capture rule, and the amount is fully taxable.
                If .Item("13A").Cap1 <> 0.0# Then
                    .Item("13A").Total = .Item("13A").Cap1
                ElseIf .Item("13A").Cap2 <> 0.0# Then
                    .Item("13A").Total = .Item("13A").Cap2
                ElseIf .Item("13A").Cap3 <> 0.0# Then
                    .Item("13A").Total = .Item("13A").Cap3
                End If

                .Item("PGR1").Total += .Item("13A").Total

                .Item("13A").Exento = 0.0#
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 14
    ''' </summary>
    Public Function p_14_RETROACTIVO_(mTRABAJADOR As CLS_TRABAJADORc,
                                      mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim iExentosxRetro As Double
        Dim iGravadosxRetro As Double
        Try
            With mCONCEPTOS
                ' Cap1 carries the taxable amount and Cap2 the exempt amount. Both may be set, and
                ' they are summed rather than chosen between.
                If .Item("14").Cap1 <> 0.0# Then
                    iGravadosxRetro = .Item("14").Cap1
                End If
                If .Item("14").Cap2 <> 0.0# Then
                    iExentosxRetro = .Item("14").Cap2
                End If

                ' Example: Cap1 1000 and Cap2 300 give Total 1300, PGR1 grows by 1000 and EXEN by
                ' 300.
                .Item("14").Total = iGravadosxRetro + iExentosxRetro

                ' Unlike the single-value concepts, only the taxable part goes to PGR1; the exempt
                ' part goes to EXEN.
                .Item("PGR1").Total += iGravadosxRetro
                .Item("EXEN").Total += iExentosxRetro
                .Item("14").Exento = iExentosxRetro
                .Item("14").Gravado = iGravadosxRetro


            End With

        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 15 Si el trabajador labora turnos dobles se le paga un porcentaje gravado
    ''' extraordinario extra por concepto de  prima de riesgo.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 counts double shifts, each paid at twice SueldoDiario; for example, 2
                ' shifts at 400 give 1600. When captured with Cap1 zero, Total is forced to 0.
                ' When not captured, the same formula runs on whatever Cap1 holds.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0.0# Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2.0#)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2.0#)
                End If


                ' The whole amount is taxable and is added to PGR1.
                .Item("PGR1").Total += .Item("15").Total

                .Item("15").Exento = 0.0#
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 16 Compensaciones
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same first-nonzero capture rule as the other fixed-amount concepts.
                If .Item("16").Cap1 <> 0.0# Then
                    .Item("16").Total = .Item("16").Cap1
                ElseIf .Item("16").Cap2 <> 0.0# Then
                    .Item("16").Total = .Item("16").Cap2
                ElseIf .Item("16").Cap3 <> 0.0# Then
                    .Item("16").Total = .Item("16").Cap3
                End If

                .Item("PGR1").Total += .Item("16").Total

                .Item("16").Exento = 0.0#
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 19
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' With nothing captured, the routine changes nothing at all. Note that this
                    ' concept never adds to PGR1 or EXEN; its exempt part is recorded only in
                    ' EX19.
                    If .Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And Not .Item("19").Capturado Then
                    Else

                        Dim SMdf As Double

                        ' Cap2 takes precedence over Cap1, and the Cap2 path skips the
                        ' worker-type, department, position and rest-day exclusions applied to
                        ' Cap1.
                        If .Item("19").Cap2 <> 0.0# Then
                            ' Sundays multiplied by the daily salary and by the PrimaDominical
                            ' rate.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            ' The exempt allowance per Sunday is either the daily UMA or the
                            ' minimum wage, depending on the concept's Exento_UMA flag.
                            SMdf = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' Example: Cap2 1, SueldoDiario 800 and a rate of 0.25 give 200. If
                            ' SMdf is 250, then 200 does not exceed it and the whole 200 is
                            ' exempt. If SMdf is 150, 150 is exempt and 50 taxable.
                            If .Item("19").Total > SMdf * .Item("19").Cap2 Then
                                .Item("EX19").Total = SMdf * .Item("19").Cap2
                                .Item("19").Exento = SMdf * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If


                        ElseIf .Item("19").Cap1 <> 0.0# Then
                            'Validar si trabajador.TipoTrabajador está en -> gPARAMS02.NoPagaPrimaDominicalTT
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            'Validar si trabajador.Departamento está en -> gPARAMS02.NoPagaPrimaDominicalDepto
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            'Validar si trabajador.Puesto está en -> gPARAMS02.NoPagaPrimaDominicalPuesto
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            'Si trabajador.Descanso1 o trabajador.Descanso2 es DOMINGO, no paga prima dominical
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Same calculation as the Cap2 branch, but using Cap1 as the number of
                            ' Sundays.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            SMdf = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            If .Item("19").Total > SMdf * .Item("19").Cap1 Then
                                .Item("EX19").Total = SMdf * .Item("19").Cap1
                                .Item("19").Exento = SMdf * .Item("19").Cap1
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
    ''' <summary>
    ''' 20
    ''' </summary>
    Public Function p_20_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Cap1 is a day count and is also recorded in DVAC. Cap2 and Cap3 are also
                    ' multiplied as days but leave DVAC untouched. When no capture exists, a
                    ' positive DVAC already present supplies the days. When nothing applies, Total
                    ' keeps its earlier value.
                    If .Item("20").Cap1 <> 0.0# Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Total = .Item("20").Cap1
                    ElseIf .Item("20").Cap2 <> 0.0# Then
                        .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("20").Cap3 <> 0.0# Then
                        .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("DVAC").Total > 0.0# Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    Else
                        'ESPERAR A QUE SE CAPTUREN O SE OBTENGA DISPONIBLE
                    End If

                    'Sueldo integrado
                    If .Item("DVAC").Total > 0.0# Then
                        ' This adds one sixth of the vacation days to concept 02. Example: 02.Cap1
                        ' at 0 and DVAC 12 give Cap1 2, so 02.Total grows by 2 × SueldoDiario and
                        ' SEPD by 2. Both add only this increment.
                        .Item("02").Cap1 += (.Item("DVAC").Total / 6.0#)
                        .Item("02").Total += mTRABAJADOR.SueldoDiario * (.Item("DVAC").Total / 6.0#)
                        .Item("SEPD").Total += (.Item("DVAC").Total / 6.0#)
                    End If
                    ' Vacation pay is fully taxable.
                    .Item("PGR1").Total += .Item("20").Total

                    .Item("20").Exento = 0.0#
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 20A Proporción de días de vacaciones
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mTRABAJADOR
            With mCONCEPTOS
                Try

                    ' The captured path takes Cap1 as days at the daily salary, or else Cap2 as a
                    ' ready amount. The uncaptured path computes proportional days from the
                    ' anniversary up to FechaBaja.
                    If .Item("20A").Capturado Then
                        If .Item("20A").Cap1 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        ElseIf .Item("20A").Cap2 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap2
                        Else
                            .Item("20A").Total = 0
                        End If
                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0.0#
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento


                    Else


                        Dim diasProporcionales As Integer
                        Dim fechaAniversario, fechaFinal As Date
                        Dim cantDiasVacProporc, Vacaciones As Double

                        fechaAniversario = fnUltimoAniversario(mTRABAJADOR.FechaIngreso)
                        fechaFinal = mTRABAJADOR.FechaBaja

                        ' If the termination date comes before the anniversary, the start moves
                        ' back one year so the range always begins on or before FechaBaja.
                        If fechaFinal < fechaAniversario Then fechaAniversario = DateAdd(DateInterval.Year, -1, fechaAniversario)

                        ' Counts both ends of the range, so an anniversary and a termination nine
                        ' days later give 10 days.
                        diasProporcionales = DateDiff(DateInterval.Day, fechaAniversario, fechaFinal) + 1


                        'obteniendo vacaciones proporcionales
                        cantDiasVacProporc = (mTRABAJADOR.PrestacionVacaciones / 365) * diasProporcionales
                        Vacaciones = (cantDiasVacProporc * mTRABAJADOR.SueldoDiario)

                        ' Cap1 is overwritten with the computed days, so the proportional result
                        ' can be seen as if it had been captured.
                        .Item("20A").Cap1 = cantDiasVacProporc
                        .Item("20A").Total = Vacaciones

                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0.0#
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    End If

                Catch ex As Exception
                    MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' 21
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Only the codes P and A trigger a calculation. With any other value,
                        ' concept 21 and EX21 are left as they are.
                        If gPARAMS02.TipoPrimaVacacional = "P" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim Exentos As Double

                ' The exempt cap is 15 minimum wages, before any reduction for exemption already
                ' used this year.
                Exentos = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                ' Captured cases: Cap1 is days at 25 percent of the daily salary, Cap2 is a fixed
                ' amount, and Cap3 is a percentage of the vacation totals. Uncaptured: 25 percent
                ' of concepts 20 plus 20A; for example, 3000 plus 0 gives 750.
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0.0# Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * 0.25
                    ElseIf .Item("21").Cap2 <> 0.0# Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 <> 0.0# Then
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100.0#)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * 0.25
                End If

                ' With annual data, the cap is reduced by the EX21 exemption accumulated this
                ' year, except in the period that starts the year, and then floored at 0. Example:
                ' cap 3000 minus 2500 accumulated leaves 500; a Total of 750 then yields 500
                ' exempt and 250 added to PGR1.
                If Not mCONCEPTOSANUALES Is Nothing Then
                    Dim ex21 As CLS_CONCEPTO
                    ex21 = mCONCEPTOSANUALES.Item("EX21")
                    If mPERIODO.IsAnioInicio Then
                        Exentos = Exentos
                    Else
                        Exentos = Exentos - ex21.AcumuladoAnual
                    End If

                    If Exentos < 0 Then
                        Exentos = 0
                    End If

                    ' When the cap equals Total, the else branch runs and produces the same split,
                    ' adding 0 to PGR1.
                    If Exentos > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = Exentos
                        .Item("PGR1").Total += (.Item("21").Total - Exentos)
                        .Item("21").Exento = Exentos
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If


                Else
                    ' Without annual data, the full cap applies on every call, whatever exemption
                    ' earlier periods already used.
                    If Exentos < .Item("21").Total Then
                        .Item("EX21").Total = Exentos
                        .Item("PGR1").Total += (.Item("21").Total - Exentos)
                        .Item("21").Exento = Exentos
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If


                End If
                ' The exempt part always goes to EXEN here; the taxable part was added to PGR1
                ' only in the branches where the cap was exceeded.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim diasVacaciones As Integer = 0 : Dim porcentajePrima As Integer = 0
        Try
            With mCONCEPTOS
                Dim Exentos As Double
                Exentos = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                Dim fechaIngreso As Date

                ' An unset FechaIngreso equals the default Date, and in that case FechaAlta is
                ' used as the hire date.
                fechaIngreso = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)


                'sólo aplica para los trabajadores que su antiguedad
                Dim aniversario As Date = fechaIngreso.AddYears(mPERIODO.FechaInicial.Year - fechaIngreso.Year)
                ' Moves the anniversary to the following year when this year's falls before the
                ' period start, so it is always on or after FechaInicial.
                If aniversario < mPERIODO.FechaInicial Then aniversario = fechaIngreso.AddYears(mPERIODO.FechaInicial.Year + 1 - fechaIngreso.Year)
                If fechaIngreso < mPERIODO.FechaInicial And mPERIODO.FechaInicial <= aniversario And mPERIODO.FechaFinal >= aniversario Then

                    Dim antiguedadTrab As Double
                    ' Measures service up to two months before the period start, truncates it to
                    ' whole years and adds 1. Example: completing a fifth year gives about 1765
                    ' days, which is 4.83, truncated to 4, giving 5.
                    antiguedadTrab = DateDiff(DateInterval.Day, fechaIngreso, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                    antiguedadTrab = Decimal.Truncate(antiguedadTrab)
                    antiguedadTrab = antiguedadTrab + 1

                    ' Looks up the row matching the worker's factor type and seniority, with
                    ' single quotes doubled. If no row matches, days and percentage stay 0, so
                    ' Total becomes 0.
                    Dim col() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & antiguedadTrab & "'")
                    If col.Length > 0 Then
                        diasVacaciones = col(0)("dias_vacaciones")
                        porcentajePrima = col(0)("porcentaje_prima")
                    End If

                    ' Example: 12 days at SueldoDiario 500 with a 25 percent premium gives 1500.
                    .Item("21").Total = (diasVacaciones * mTRABAJADOR.SueldoDiario) * (porcentajePrima / 100)


                    ' The exemption split uses the same rules as the proportional variant: an
                    ' annual carry-over reduction, a floor of 0, and the excess added to PGR1.
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        Dim ex21 As CLS_CONCEPTO
                        ex21 = mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            Exentos = Exentos
                        Else
                            Exentos = Exentos - ex21.AcumuladoAnual
                        End If

                        If Exentos < 0 Then
                            Exentos = 0
                        End If

                        If Exentos > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = Exentos
                            .Item("PGR1").Total += (.Item("21").Total - Exentos)
                            .Item("21").Exento = Exentos
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If


                    Else
                        If Exentos < .Item("21").Total Then
                            .Item("EX21").Total = Exentos
                            .Item("PGR1").Total += (.Item("21").Total - Exentos)
                            .Item("21").Exento = Exentos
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
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 21A
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR As CLS_TRABAJADORc,
                                                      mPERIODO As CLS_PERIODO,
                                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado Then
                    ' The calculated form needs both days (Cap1) and a percentage (Cap2); failing
                    ' that, Cap3 is taken as the amount. Example: 6 days, 500 and 25 give 750. If
                    ' it is not captured, the earlier Total is still added to PGR1.
                    If .Item("21A").Cap1 <> 0.0# AndAlso .Item("21A").Cap2 <> 0.0# Then
                        .Item("21A").Total = .Item("21A").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21A").Cap2 / 100.0#)
                    ElseIf .Item("21A").Cap3 <> 0.0# Then
                        .Item("21A").Total = .Item("21A").Cap3
                    End If
                End If
                .Item("PGR1").Total += .Item("21A").Total

                .Item("21A").Exento = 0.0#
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 22
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc,
                                               mPERIODO As CLS_PERIODO,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same first-nonzero capture rule, and the amount is fully taxable.
                If .Item("22").Cap1 <> 0.0# Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0.0# Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0.0# Then
                    .Item("22").Total = .Item("22").Cap3
                End If

                .Item("PGR1").Total += .Item("22").Total

                .Item("22").Exento = 0.0#
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

End Class
