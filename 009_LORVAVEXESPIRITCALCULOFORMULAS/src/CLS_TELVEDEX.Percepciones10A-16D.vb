' Computes payroll perception concepts 10A through 16D for one worker and period. Each public
' method writes a concept's Total, Exento and Gravado into the concept collection passed in, and
' adds amounts to shared accumulator concepts such as PGR1, EX10 and EXEN. Values come from the
' captured Cap1 or Cap2, or are derived from the worker's SueldoDiario and the day concepts.
' Private helpers return arrays that split double-pay amounts into exempt and taxed parts, capped
' at five times the daily UMA or minimum wage. Accumulators are added to rather than set, so each
' method should run once per calculation, and 10C needs concepts 10, 17 and 18 computed first; an
' exception is shown in a message box and stops the method, keeping changes already made.
Imports System.Windows.Forms
Partial Public Class CLS_TELVEDEX
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

#Region "NUEVAS FUNCIONES"

    ''' <summary>
    ''' Returns five amounts: 0 is the double pay for the hours, 1 the exempt part, 2 the taxed
    ''' part, 3 the running exempt total after this call, and 4 stays zero. Pay is SueldoDiario over
    ''' an 8-hour day, doubled, so SueldoDiario 400 and 3 hours give 400/8*2*3 = 300. Half of the
    ''' pay is exempt up to five times the base; with a base of 100 the cap is 500, so 150 is exempt
    ''' and 150 taxed. When Horas is zero or less every slot stays 0, and on an exception it returns
    ''' Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim RESULT(4), MontoExentoHoras As Double
            Dim myTrabajador As CLS_TRABAJADORc

            myTrabajador = mTRABAJADOR

            If Horas > 0 Then
                ' IIf evaluates both arguments, so both parameters are read whichever is chosen;
                ' the Object result is converted to Double.
                MontoExentoHoras = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5

                RESULT(0) = myTrabajador.SueldoDiario / 8 * 2 * Horas
                ' Only half of the pay can be exempt, and the other half is always taxed; once
                ' that half passes the cap, everything above the cap is taxed.
                If RESULT(0) / 2 <= MontoExentoHoras Then
                    RESULT(1) = RESULT(0) / 2
                    RESULT(2) = RESULT(0) / 2
                    RESULT(3) = RESULT(0) / 2
                Else
                    RESULT(1) = MontoExentoHoras
                    RESULT(2) = RESULT(0) - MontoExentoHoras
                    RESULT(3) = MontoExentoHoras
                End If

                ' This applies the same 5-base cap to the running exempt total passed in through
                ' AcumEx. It lowers the exempt part, flooring it at 0, and RESULT(2) takes the
                ' rest of the pay.
                If AcumEx + RESULT(3) > MontoExentoHoras Then
                    ' With a cap of 500, AcumEx 400 and a half of 150, the sum 550 exceeds 500, so
                    ' the exempt part becomes 100, the taxed part 300 - 100 = 200, and the running
                    ' total stops at 500. If AcumEx is already 500 or more, none of this pay is
                    ' exempt.
                    RESULT(1) = MontoExentoHoras - AcumEx
                    If RESULT(1) < 0 Then RESULT(1) = 0
                    RESULT(2) = RESULT(0) - RESULT(1)
                    RESULT(3) = MontoExentoHoras
                Else
                    ' Below the cap the running total grows by this call's exempt half, and the
                    ' caller can pass it back in as AcumEx next time.
                    RESULT(3) = AcumEx + RESULT(3)
                End If

            End If


            Return RESULT
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Splits the pay like the double-hours helper, but pay uses a 7-hour day and no running total
    ''' is applied, so slot 3 holds only this call's exempt amount. With SueldoDiario 350 and 2
    ''' hours, 350/7*2*2 = 200, of which 100 is exempt if the cap is at least 100.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim RESULT(4), MontoExentoHoras As Double
            Dim myTrabajador As CLS_TRABAJADORc

            myTrabajador = mTRABAJADOR

            If Horas > 0 Then
                MontoExentoHoras = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5

                RESULT(0) = myTrabajador.SueldoDiario / 7 * 2 * Horas
                If RESULT(0) / 2 <= MontoExentoHoras Then
                    RESULT(1) = RESULT(0) / 2
                    RESULT(2) = RESULT(0) / 2
                    RESULT(3) = RESULT(0) / 2
                Else
                    RESULT(1) = MontoExentoHoras
                    RESULT(2) = RESULT(0) - MontoExentoHoras
                    RESULT(3) = MontoExentoHoras
                End If

            End If
            SUB_HORAS_EXTRAS_FIJAS_P_ = RESULT
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes rest-day double pay for whole or part days, with the five-base cap multiplied by
    ''' nExentos. With SueldoDiario 600, Dias 2, a base of 100 and nExentos 2, the pay is 2400 and
    ''' the cap 1000; the half of 1200 exceeds the cap, so 1000 is exempt and 1400 taxed. When
    ''' nExentos is 0 the cap is 0, and all positive pay is taxed.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try

            Dim RESULT(4), MontoExentoHoras As Double
            Dim myTrabajador As CLS_TRABAJADORc

            myTrabajador = mTRABAJADOR

            If Dias > 0 Then
                MontoExentoHoras = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos

                RESULT(0) = myTrabajador.SueldoDiario * 2 * Dias
                If RESULT(0) / 2 <= MontoExentoHoras Then
                    RESULT(1) = RESULT(0) / 2
                    RESULT(2) = RESULT(0) / 2
                    RESULT(3) = RESULT(0) / 2
                Else
                    RESULT(1) = MontoExentoHoras
                    RESULT(2) = RESULT(0) - MontoExentoHoras
                    RESULT(3) = MontoExentoHoras
                End If

            End If
            SUB_DESCANSO_ = RESULT
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes holiday double pay like the rest-day helper, but replaces the nExentos argument
    ''' with Dias rounded up to a whole number, so the cap covers each started day.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim RESULT(4), MontoExentoHoras As Double
            Dim myTrabajador As CLS_TRABAJADORc
            Dim VSUB_UMA_DIARIO_ As Double

            myTrabajador = mTRABAJADOR

            If Dias > 0 Then
                VSUB_UMA_DIARIO_ = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' This is the ceiling of Dias: 2.5 truncates to 2 and leaves 0.5, so nExentos is
                ' 3, while exactly 2 stays 2. Dias is converted to Decimal for the truncation.
                nExentos = IIf(Dias - Convert.ToDouble(Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))

                MontoExentoHoras = VSUB_UMA_DIARIO_ * 5 * nExentos

                ' With SueldoDiario 300, Dias 1.5 and a base of 100, nExentos is 2, the cap 1000
                ' and the pay 900, so 450 is exempt and 450 taxed.
                RESULT(0) = myTrabajador.SueldoDiario * 2 * Dias
                If RESULT(0) / 2 <= MontoExentoHoras Then
                    RESULT(1) = RESULT(0) / 2
                    RESULT(2) = RESULT(0) / 2
                    RESULT(3) = RESULT(0) / 2
                Else
                    RESULT(1) = MontoExentoHoras
                    RESULT(2) = RESULT(0) - MontoExentoHoras
                    RESULT(3) = MontoExentoHoras
                End If

            End If
            SUB_FESTIVO_ = RESULT
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Treats concept 10A as fully taxed. A captured Cap1 becomes the Total, and a non-zero Total
    ''' is added to PGR1 while EX10 receives a zero exempt amount. When 10A is not captured,
    ''' whatever Total it already holds is used.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("10A").Capturado = True Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                ' Clearing both parts first means a zero Total leaves 10A with nothing exempt or
                ' taxed.
                .Item("10A").Exento = 0
                .Item("10A").Gravado = 0
                If .Item("10A").Total <> 0 Then
                    .Item("PGR1").Total += .Item("10A").Total
                    .Item("10A").Exento = 0
                    .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
                    .Item("EX10").Total += .Item("10A").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits a captured 10B amount with a one-day cap of five times the base, which is the UMA
    ''' when AplicaUma is "SI" and the minimum wage otherwise. The exempt part goes to EX10; PGR1 is
    ''' not changed here. When 10B is not captured, only Exento and Gravado are cleared and the
    ''' Total is left as is.
    ''' </summary>
    Public Function p_10B_HorasDoblesCapturadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim VSUB_UMA_DIARIO_ As Double = IIf(.Item("10B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim AcumEx As Double = VSUB_UMA_DIARIO_ * 5 * 1

                .Item("10B").Exento = 0
                .Item("10B").Gravado = 0

                If .Item("10B").Capturado = True Then
                    .Item("10B").Total = .Item("10B").Cap1

                    ' For a worker whose daily wage is at or below the base, the whole amount is
                    ' exempt with no cap.
                    If mTRABAJADOR.SueldoDiario <= VSUB_UMA_DIARIO_ Then
                        .Item("10B").Exento = .Item("10B").Total
                        .Item("10B").Gravado = 0
                    ' With a base of 100 the cap is 500. A wage of 250 and a Cap1 of 1400 give a
                    ' half of 700, above the cap, so 500 is exempt and 900 taxed.
                    ElseIf .Item("10B").Total / 2 <= AcumEx Then
                        .Item("10B").Exento = .Item("10B").Total / 2
                        .Item("10B").Gravado = .Item("10B").Total / 2
                    Else
                        .Item("10B").Exento = AcumEx
                        .Item("10B").Gravado = .Item("10B").Total - AcumEx
                    End If

                    .Item("EX10").Total += .Item("10B").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_10B_HorasDoblesCapturadas : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 10C from Cap1 hours at double the 7-hour rate, splits it into exempt and taxed
    ''' parts, and adds the exempt part to both EX10 and EXEN. Nothing changes when 10C is not
    ''' captured.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim nTrabajador As CLS_TRABAJADORc
            With mCONCEPTOS
                nTrabajador = mTRABAJADOR

                If .Item("10C").Capturado = True Then
                    ' With SueldoDiario 350 and Cap1 4, the Total is 4 * 50 * 2 = 400.
                    .Item("10C").Total = .Item("10C").Cap1 * (nTrabajador.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    Dim VSUB_UMA_DIARIO_ As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim MontoExentoHoras As Double = 0
                    MontoExentoHoras = VSUB_UMA_DIARIO_ * 5

                    If .Item("10C").Total <> 0 Then
                        'CALCULO DE EXENTOS HASTA 5 UMA'S
                        'Primero UMA ' despues limite de Horas

                        If nTrabajador.SueldoDiario <= VSUB_UMA_DIARIO_ Then
                            ' At or below the base daily value the whole amount is exempt, and the
                            ' check against concepts 10, 17 and 18 is skipped.
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            ' With a base of 100 the cap is 500. A Total of 400 gives a half of
                            ' 200, within the cap, so 200 is exempt and 200 taxed.
                            If .Item("10C").Total / 2 <= MontoExentoHoras Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = MontoExentoHoras
                                .Item("10C").Gravado = .Item("10C").Total - MontoExentoHoras
                            End If

                            ' Reads the exemptions that concepts 10, 17 and 18 hold at call time.
                            ' If together they pass the cap, 10C loses its whole exemption, not
                            ' just the excess: with a cap of 500 and exemptions of 300, 150 and
                            ' 100 (550), 10C becomes fully taxed.
                            If .Item("10").Exento + .Item("17").Exento + .Item("18").Exento > MontoExentoHoras Then
                                .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total
                            End If
                        End If

                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For 11A, a captured Cap1 becomes both the Total and the taxed amount; Exento is not set and
    ''' no accumulator is touched.
    ''' </summary>
    Public Function p_11A_HorasTriplesCapturadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim VSUB_UMA_DIARIO_ As Double = IIf(.Item("11A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If .Item("11A").Capturado = True Then
                    .Item("11A").Total = .Item("11A").Cap1
                    .Item("11A").Gravado = .Item("11A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_11A_HorasTriplesCapturadas : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Treats Cap1 as a count of days paid at SueldoDiario and adds Cap2 on top as a fixed amount;
    ''' the result is fully taxed and added to PGR1. With Cap1 2, SueldoDiario 300 and Cap2 50, the
    ''' Total is 650.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("12").Cap1 <> 0 Then
                        .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    ' When Cap1 is zero, the Total concept 12 already holds is kept and Cap2 is
                    ' added to it.
                    .Item("12").Total += .Item("12").Cap2
                    .Item("PGR1").Total += .Item("12").Total
                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 sets the 12A Total. The Total, captured or already held, is added to PGR1
    ''' and fully taxed.
    ''' </summary>
    Public Function P_12A_BONOS_EJECT_2006(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("12A").Capturado = True Then
                    .Item("12A").Total = .Item("12A").Cap1
                End If
                .Item("PGR1").Total += .Item("12A").Total
                .Item("12A").Exento = 0
                .Item("12A").Gravado = .Item("12A").Total - .Item("12A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("P_12A_BONOS_EJECT_2006 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For 13, a captured Cap1 is used as is. Otherwise, only for the listed position keys, 148.5
    ''' per period is prorated by days worked. An uncaptured worker with an unlisted key keeps
    ''' whatever Total 13 already holds; the result is fully taxed, and PGR1 is not changed here.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim nTrabajador As CLS_TRABAJADORc
            Dim nPeriodo As CLS_PERIODO

            nTrabajador = mTRABAJADOR
            With mCONCEPTOS
                nPeriodo = mPERIODO
                Dim DiasPagados As Double = mPERIODO.Dias
                ' Days worked are capped at the period's days before DPEND is added. Pending
                ' days can therefore raise the count above the period length.
                Dim Sueldo As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DIASC").Total
                Sueldo = IIf(Sueldo > DiasPagados, DiasPagados, Sueldo)
                Sueldo += .Item("DPEND").Total
                ' A negative DPEND can push the count below zero, so it is floored there and the
                ' prorated amount is never negative.
                Sueldo = IIf(Sueldo < 0, 0, Sueldo)
                Dim Prima As Double

                If .Item("13").Capturado = True Then
                    .Item("13").Total = .Item("13").Cap1
                ElseIf InStr(",001001,001002," & _
                           "001003,02302,02303,06301,06302,06303,14201,14202,14203,14801,14802,14803,20207," & _
                           "20203,20206,14204,06002,06003,06004,03101,03102," & _
                           "04510,04511," & _
                           "04512,06641," _
                           , "," & nTrabajador.ClavePuesto.Trim & ",") <> 0 Then
                    'SOLO APLICA PARA DETERMINADOS PUESTOS
                    Prima = 148.5 / nPeriodo.Dias
                    ' With a 15-day period and 10 days counted, 148.5 / 15 = 9.9 per day, times 10
                    ' gives 99; a full 15 days gives 148.5.
                    Prima *= Sueldo
                    .Item("13").Total = Prima
                End If
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes Cap1 as the taxed part and Cap2 as the exempt part, adds them to PGR1 and EXEN
    ''' respectively, and sums them into the Total. With Cap1 1000 and Cap2 200, the Total is 1200,
    ''' of which 200 is exempt.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Grav As Double = 0
                Dim Exen As Double = 0
                If .Item("14").Cap1 <> 0 Then
                    Grav = .Item("14").Cap1
                End If
                If .Item("14").Cap2 <> 0 Then
                    Exen = .Item("14").Cap2
                End If
                .Item("14").Total = Grav + Exen
                .Item("PGR1").Total += Grav
                .Item("EXEN").Total += Exen
                .Item("14").Exento = Exen
                .Item("14").Gravado = Grav
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 days at twice SueldoDiario plus Cap2 as a fixed amount, all taxed; PGR1 is not
    ''' changed here. With Cap1 1, SueldoDiario 400 and Cap2 0, the Total is 800.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Both branches give Cap1 * SueldoDiario * 2, since a zero Cap1 yields 0 either
                ' way. The Total is overwritten on each call before Cap2 is added.
                If .Item("15").Capturado = True Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If

                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15").Total += .Item("15").Cap2

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as 12A: a captured Cap1 becomes the Total, which is added to PGR1
    ''' and fully taxed.
    ''' </summary>
    Public Function P_15A_TRANSPORTE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("15A").Capturado = True Then
                    .Item("15A").Total = .Item("15A").Cap1
                End If
                .Item("PGR1").Total += .Item("15A").Total

                .Item("15A").Exento = 0
                .Item("15A").Gravado = .Item("15A").Total - .Item("15A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_15A_TRANSPORTE : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the 16 amount from the capture or derives it from the worker's position key and days
    ''' worked, then writes it as the Total, adds it to PGR1 and taxes it in full. Compensaciones
    ''' starts at 0. So an unlisted position, or a capture with Cap1 and Cap2 both zero, gives a
    ''' zero Total that overwrites any earlier one.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim nTrabajador As CLS_TRABAJADORc
            Dim nConceptos As CLS_COLLECTION_CONCEPTOS
            Dim nPeriodo As CLS_PERIODO

            nTrabajador = mTRABAJADOR
            nConceptos = mCONCEPTOS
            nPeriodo = mPERIODO

            Dim Compensaciones As Double
            If nConceptos.Item("16").Capturado = True Then
                If nConceptos.Item("16").Cap1 <> 0 Then
                    Compensaciones = nConceptos.Item("16").Cap1 * nTrabajador.SueldoDiario
                End If

                ' A non-zero Cap2 replaces the days-based amount rather than adding to it, so Cap1
                ' 2 and Cap2 300 give 300.
                If nConceptos.Item("16").Cap2 <> 0 Then
                    Compensaciones = nConceptos.Item("16").Cap2
                End If

            Else
                Dim DiasPagados As Double = mPERIODO.Dias

                ' Unlike 13, this day count also includes DIASZ and SEPD before the cap at the
                ' period's days; DPEND is then added and the result floored at zero.
                Dim Sueldo As Double = nConceptos.Item("DVIG").Total + nConceptos.Item("DVAC").Total + nConceptos.Item("DIASC").Total + nConceptos.Item("DIASZ").Total + nConceptos.Item("SEPD").Total 'TOTAL DE DIAS TRABAJADOS

                Sueldo = IIf(Sueldo > DiasPagados, DiasPagados, Sueldo)
                Sueldo += mCONCEPTOS.Item("DPEND").Total
                Sueldo = IIf(Sueldo < 0, 0, Sueldo)

                ' InStr matches the comma-wrapped position key against the list, so only whole
                ' keys count as listed.
                If InStr(",001001,02302,06301,14201,14801,20203,14204,06002,03101,04510,06641,", "," & nTrabajador.ClavePuesto.Trim & ",") <> 0 Then
                    ' With a 15-day period and 12 days counted, 750 / 15 = 50 per day, times 12
                    ' gives 600; the second list applies 500 the same way. The two lists share no
                    ' key, so at most one of them applies.
                    Compensaciones = 750 / nPeriodo.Dias
                    Compensaciones *= Sueldo
                End If

                If InStr(",001002,02303,06302,14202,14802,20206,06003,03102,04511,", "," & nTrabajador.ClavePuesto.Trim & ",") <> 0 Then
                    Compensaciones = 500 / nPeriodo.Dias
                    Compensaciones *= Sueldo
                End If

                ' Any non-zero sum of DIASF and DIASS cancels the derived amount entirely.
                If nConceptos.Item("DIASF").Total + nConceptos.Item("DIASS").Total <> 0 Then
                    Compensaciones = 0
                End If

            End If
            nConceptos.Item("16").Total = Compensaciones
            nConceptos.Item("PGR1").Total += nConceptos.Item("16").Total
            nConceptos.Item("16").Exento = 0
            nConceptos.Item("16").Gravado = nConceptos.Item("16").Total - nConceptos.Item("16").Exento

        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses Cap1 as the 16A Total whether or not it is captured, adds it to PGR1 and taxes it
    ''' fully.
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
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works as for 16A: Cap1 is always the 16B Total, added to PGR1 and fully taxed.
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
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 becomes the 16C Total. Either way, the Total is added to PGR1 and taxed in
    ''' full.
    ''' </summary>
    Public Function P_16C_CAMAS_EXTRAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("16C").Capturado = True Then
                    .Item("16C").Total = .Item("16C").Cap1
                End If

                .Item("PGR1").Total += .Item("16C").Total

                .Item("16C").Exento = 0
                .Item("16C").Gravado = .Item("16C").Total - .Item("16C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_16C_CAMAS_EXTRAS : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same pattern for 16D: the Total, taken from Cap1 when captured, is added to PGR1
    ''' and fully taxed.
    ''' </summary>
    Public Function P_16D_TURNO_SENCILLO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("16D").Capturado = True Then
                    .Item("16D").Total = .Item("16D").Cap1
                End If

                .Item("PGR1").Total += .Item("16D").Total

                .Item("16D").Exento = 0
                .Item("16D").Gravado = .Item("16D").Total - .Item("16D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_16D_TURNO_SENCILLO : " & ex.Message)
        End Try
    End Function


#End Region

End Class
