' Computes the payroll perception concepts keyed "10A" through "17" for one worker and period. The
' public p_ functions write Total, Exento and Gravado directly into items of the shared mCONCEPTOS
' collection and add to accumulator items such as "PGR1", "EX10", "EX17" and "EXEN". The private
' SUB_ helpers instead return a Double array of five slots: 0 total, 1 exempt, 2 taxed, 3 exempt
' running total, and 4 unused. Exempt caps are multiples of the daily UMA or the minimum wage from
' gPARAMS02, chosen by a flag or by the concept's AplicaUma being "SI". Because accumulators are
' updated with +=, running a function twice counts its amount twice, and any exception is shown in
' a MessageBox instead of being raised.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports MINETRA.COMUN.CONEXIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_JALDETRO

    Implements I_FORMULARIO

    ''' <summary>
    ''' Pays hours at double rate: hourly pay is SueldoDiario / 8, so a 400 daily salary and 3 hours
    ''' give 50 * 2 * 3 = 300. Up to half of that is exempt, capped at five days of the chosen base.
    ''' The cap is then applied again across calls through AcumEx. If Horas is zero or less, an
    ''' all-zero array is returned. After an exception the function returns Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim myTRABAJADOR = mTRABAJADOR
            Dim output(4) As Double
            If Horas > 0 Then
                ' IIf evaluates both arguments and returns Object, which Option Strict Off lets
                ' convert to Double. With a base of 100 the cap is 500.
                Dim sExento As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5.0R
                output(0) = myTRABAJADOR.SueldoDiario / 8.0R * 2 * Horas
                ' This test always uses the minimum wage, even when ExentoUMA selects UMA for the
                ' cap. At or below it, the whole amount is exempt and slot 2 stays 0.
                If myTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    output(1) = output(0)
                    output(3) = output(0)
                Else
                    ' Only half the amount can be exempt. With a 500 cap, a total of 1400 has a
                    ' half of 700, so exempt is 500 and taxed is 900.
                    If output(0) / 2.0R <= sExento Then
                        output(1) = output(0) / 2.0R
                        output(2) = output(0) / 2.0R
                        output(3) = output(0) / 2.0R
                    Else
                        output(1) = sExento
                        output(2) = output(0) - sExento
                        output(3) = sExento
                    End If
                End If
                ' This folds the previously accumulated exempt amount into the check. With AcumEx
                ' 200 and this call's 500, the sum passes the 500 cap, so slot 1 becomes 300 and
                ' slot 3 becomes the full cap. The subtraction is floored at zero so a cap already
                ' exceeded yields no new exemption. Slot 2 is not recomputed here.
                If AcumEx + output(3) > sExento Then
                    output(1) = sExento - AcumEx
                    If output(1) < 0 Then output(1) = 0
                    output(3) = sExento
                Else
                    output(3) = AcumEx + output(3)
                End If
            End If
            Return output
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same split as the double-hours helper, but the hourly rate is SueldoDiario / 7.
    ''' A 350 daily salary and 2 hours give 50 * 2 * 2 = 200. There is no AcumEx step, so slot 3 is
    ''' only this call's exempt amount. sExento is declared outside the Try but is only set when
    ''' Horas is positive.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim sExento As Double
        Try
            Dim myTRABAJADOR = mTRABAJADOR
            Dim Resault(4) As Double
            If Horas > 0 Then
                sExento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5.0R
                Resault(0) = myTRABAJADOR.SueldoDiario / 7.0R * 2 * Horas
                If myTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Resault(1) = Resault(0)
                    Resault(3) = Resault(0)
                Else
                    If Resault(0) / 2.0R <= sExento Then
                        Resault(1) = Resault(0) / 2.0R
                        Resault(2) = Resault(0) / 2.0R
                        Resault(3) = Resault(0) / 2.0R
                    Else
                        Resault(1) = sExento
                        Resault(2) = Resault(0) - sExento
                        Resault(3) = sExento
                    End If
                End If
            End If
            Return Resault
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Pays rest days at twice the daily salary per day. The exempt cap is the chosen base times 5
    ''' times nExentos, and there is no minimum-wage branch that exempts everything. With a base of
    ''' 100, nExentos 2 and one day at 600, the total is 1200 and the half of 600 fits the 1000 cap,
    ''' so 600 is exempt and 600 taxed. With nExentos 0 the cap is 0, so the whole 1200 is taxed.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim myTRABAJADOR = mTRABAJADOR
            Dim output(4) As Double
            If Dias > 0 Then
                Dim sExento As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5.0R * nExentos
                output(0) = myTRABAJADOR.SueldoDiario * 2 * Dias

                If output(0) / 2.0R <= sExento Then
                    output(1) = output(0) / 2.0R
                    output(2) = output(0) / 2.0R
                    output(3) = output(0) / 2.0R
                Else
                    output(1) = sExento
                    output(2) = output(0) - sExento
                    output(3) = sExento
                End If

            End If
            Return output
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like the rest-day helper, except that the nExentos argument is ignored. It is
    ''' recomputed from Dias, so the cap grows with every day started.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim myTRABAJADOR = mTRABAJADOR

            Dim output(4) As Double
            If Dias > 0 Then
                Dim aux As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                ' Rounds Dias up to a whole number, going through Decimal for Fix. 2.5 gives Fix 2
                ' plus a fraction, so the result is 3, while exactly 2 stays 2. The cap is then
                ' base * 5 * that count.
                nExentos = IIf((Dias - CDbl(Fix(CDec(Dias)))) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))
                Dim sExento As Double = aux * 5.0R * nExentos

                output(0) = myTRABAJADOR.SueldoDiario * 2 * Dias

                If output(0) / 2.0R <= sExento Then
                    output(1) = output(0) / 2.0R
                    output(2) = output(0) / 2.0R
                    output(3) = output(0) / 2.0R
                Else
                    output(1) = sExento
                    output(2) = output(0) - sExento
                    output(3) = sExento
                End If

            End If
            Return output
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The captured Cap1 replaces Total; otherwise whatever Total already holds is used. The amount
    ''' is fully taxed and added to "PGR1". Exento is forced to 0, so the addition to "EX10" adds
    ''' nothing.
    ''' </summary>
    Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("10A").Exento = 0
                .Item("10A").Gravado = 0
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                If .Item("10A").Total <> 0 Then
                    .Item("PGR1").Total += .Item("10A").Total
                    .Item("10A").Exento = 0
                    .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
                    .Item("EX10").Total += .Item("10A").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works on an amount already captured rather than on hours. Exento and Gravado are cleared
    ''' first, so an uncaptured item ends with both at 0 while its Total is left untouched. This
    ''' concept is not added to "PGR1".
    ''' </summary>
    Function p_10B_HorasDoblesCapturadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim myTRABAJADOR = mTRABAJADOR

                ' The same value serves as the salary threshold for full exemption and, times
                ' five, as the cap. Here the threshold follows AplicaUma, unlike the helpers,
                ' which always compare against the minimum wage.
                Dim sExento As Double = IIf(.Item("10B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim sExentoASIG_ As Double = sExento * 5.0R * 1.0R
                .Item("10B").Exento = 0
                .Item("10B").Gravado = 0
                If .Item("10B").Capturado Then

                    .Item("10B").Total = .Item("10B").Cap1

                    ' A worker earning at or below the base gets the whole captured amount exempt.
                    ' Otherwise half is exempt up to the cap, and only the exempt part is added to
                    ' "EX10".
                    If myTRABAJADOR.SueldoDiario <= sExento Then
                        .Item("10B").Exento = .Item("10B").Total
                        .Item("10B").Gravado = 0
                    Else
                        If .Item("10B").Total / 2.0R <= sExentoASIG_ Then
                            .Item("10B").Exento = .Item("10B").Total / 2.0R
                            .Item("10B").Gravado = .Item("10B").Total / 2.0R
                        Else
                            .Item("10B").Exento = sExentoASIG_
                            .Item("10B").Gravado = .Item("10B").Total - sExentoASIG_
                        End If
                    End If
                    .Item("EX10").Total += .Item("10B").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_10B_HorasDoblesCapturadas : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 holds hours paid at double the SueldoDiario / 7 rate, so 4 hours on a 350 salary give 4
    ''' * 50 * 2 = 400. The method is Overridable, so a subclass can replace the whole calculation.
    ''' When not captured, the item's existing values are left unchanged.
    ''' </summary>
    Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim myTRABAJADOR = mTRABAJADOR
                If .Item("10C").Capturado Then
                    .Item("10C").Total = .Item("10C").Cap1 * (myTRABAJADOR.SueldoDiario / 7.0R) * 2.0R
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0

                    Dim sExento As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim sExentoASIG_ As Double = sExento * 5.0R
                    If .Item("10C").Total <> 0 Then
                        If myTRABAJADOR.SueldoDiario <= sExento Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            If .Item("10C").Total / 2.0R <= sExentoASIG_ Then
                                .Item("10C").Exento = .Item("10C").Total / 2.0R
                                .Item("10C").Gravado = .Item("10C").Total / 2.0R
                            Else
                                .Item("10C").Exento = sExentoASIG_
                                .Item("10C").Gravado = .Item("10C").Total - sExentoASIG_
                            End If

                            ' If the exempt amounts already stored on "10", "17" and "18" together
                            ' exceed the cap, this concept loses its exemption entirely. The check
                            ' reads whatever those items hold when it runs, so it depends on
                            ' p_17_FESTIVOTRABAJADO_ and the others having been run first. Its
                            ' exempt amount is added to both "EX10" and "EXEN".
                            If .Item("10").Exento + .Item("17").Exento + .Item("18").Exento > sExentoASIG_ Then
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
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 becomes both Total and Gravado, and Exento is not touched. Nothing is added
    ''' to "PGR1", and the sExento value is not used afterwards.
    ''' </summary>
    Function p_11A_HorasTriplesCapturadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim sExento As Double = IIf(.Item("11A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If .Item("11A").Capturado Then
                    .Item("11A").Total = .Item("11A").Cap1
                    .Item("11A").Gravado = .Item("11A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_11A_HorasTriplesCapturadas : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A nonzero Cap1 is a number of days: 2 days at 300 replace Total with 600. Cap2 is always
    ''' added as an amount, so adding 50 gives 650. When Cap1 is 0, Cap2 is added to whatever Total
    ''' already held. The result is fully taxed and added to "PGR1".
    ''' </summary>
    Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim myTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1 * myTRABAJADOR.SueldoDiario
                End If
                .Item("12").Total += .Item("12").Cap2
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 becomes Total, but Exento and Gravado are both set to 0 and nothing is added
    ''' to "PGR1". The item therefore carries a total with no taxed or exempt split.
    ''' </summary>
    Function P_12A_BONOS_EJECT_2006(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("12A").Capturado Then
                    .Item("12A").Total = .Item("12A").Cap1
                End If
                .Item("12A").Exento = 0
                .Item("12A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("P_12A_BONOS_EJECT_2006 : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When captured, a nonzero Cap1 is taken as days times SueldoDiario; otherwise a nonzero Cap2
    ''' is taken as the amount. If both are 0, Total keeps its prior value. When not captured, a
    ''' fixed 500 is paid under the condition below. The result is fully taxed and added to "PGR1".
    ''' </summary>
    Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim myTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                Dim myPERIODO = mPERIODO
                If .Item("13").Capturado Then
                    If .Item("13").Cap1 <> 0 Then
                        .Item("13").Total = .Item("13").Cap1 * myTRABAJADOR.SueldoDiario
                    Else
                        If .Item("13").Cap2 <> 0 Then
                            .Item("13").Total = .Item("13").Cap2
                        End If
                    End If
                Else
                    ' The fixed amount applies only when the period category starts with "Q", the
                    ' period is the month's end and seniority is at least 5. "And" evaluates all
                    ' three operands, with no short-circuit.
                    If Mid(myPERIODO.Categoria, 1, 1) = "Q" And myPERIODO.IsMesFin And myTRABAJADOR.Antiguedad >= 5 Then
                        'SE AUTORIZO PAGO COMPLETO 
                        .Item("13").Total = 500
                    End If
                End If
                .Item("PGR1").Total += .Item("13").Total
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is the taxed part and Cap2 the exempt part, so 1000 and 200 give a Total of 1200. Only
    ''' the taxed 1000 goes to "PGR1", while the exempt 200 goes to "EXEN".
    ''' </summary>
    Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Retroactivo As Double
            Dim Exento As Double
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then Retroactivo = .Item("14").Cap1
                If .Item("14").Cap2 <> 0 Then Exento = .Item("14").Cap2

                .Item("14").Total = Retroactivo + Exento
                .Item("PGR1").Total += Retroactivo
                .Item("EXEN").Total += Exento
                .Item("14").Exento = Exento
                .Item("14").Gravado = Retroactivo
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Each shift in Cap1 is paid at twice SueldoDiario, so 1 shift at 300 gives 600. Both branches
    ''' use this same formula, and a Cap1 of 0 gives 0 either way. Cap2 is then added. The result is
    ''' fully taxed but is not added to "PGR1".
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * ((mTRABAJADOR.SueldoDiario) * 2.0R)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * ((mTRABAJADOR.SueldoDiario) * 2.0R)
                End If
                .Item("15").Total += .Item("15").Cap2
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces Total; otherwise the existing Total is kept. The amount is added to
    ''' "PGR1" as fully taxed.
    ''' </summary>
    Function P_15A_TRANSPORTE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("15A").Capturado Then
                    .Item("15A").Total = .Item("15A").Cap1
                End If
                .Item("PGR1").Total += .Item("15A").Total
                .Item("15A").Exento = 0
                .Item("15A").Gravado = .Item("15A").Total - .Item("15A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_15A_TRANSPORTE : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 days times SueldoDiario is applied first, and then a nonzero Cap2 overwrites it. With
    ''' Cap1 2 at 300 and Cap2 100, the Total ends at 100. When neither applies, the prior Total is
    ''' kept.
    ''' </summary>
    Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim myTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                If .Item("16").Capturado Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * myTRABAJADOR.SueldoDiario
                    End If
                    If .Item("16").Cap2 <> 0 Then
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If
                .Item("PGR1").Total += .Item("16").Total
                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is always set from Cap1, whether or not the item is captured, so an uncaptured item
    ''' gets 0 or whatever Cap1 holds. The amount is fully taxed and added to "PGR1".
    ''' </summary>
    Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Same as the previous concept: Total always comes from Cap1, is fully taxed and is added to
    ''' "PGR1".
    ''' </summary>
    Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' A captured Cap1 replaces Total; otherwise the existing Total is kept. The amount is fully
    ''' taxed and added to "PGR1".
    ''' </summary>
    Function P_16C_CAMAS_EXTRAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("16C").Capturado Then
                    .Item("16C").Total = .Item("16C").Cap1
                End If
                .Item("PGR1").Total += .Item("16C").Total
                .Item("16C").Exento = 0
                .Item("16C").Gravado = .Item("16C").Total - .Item("16C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_16C_CAMAS_EXTRAS : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is a number of hours paid at the single SueldoDiario / 8 rate, so 4 hours at 400 give
    ''' 200. The amount is fully taxed and added to "PGR1".
    ''' </summary>
    Function P_16D_TURNO_SENCILLO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim myTRABAJADOR = mTRABAJADOR
                If .Item("16D").Capturado Then
                    .Item("16D").Total = myTRABAJADOR.SueldoDiario / 8.0R * .Item("16D").Cap1
                End If
                .Item("PGR1").Total += .Item("16D").Total
                .Item("16D").Exento = 0
                .Item("16D").Gravado = .Item("16D").Total - .Item("16D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_16D_TURNO_SENCILLO : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is Cap1 days at double SueldoDiario plus the Cap2 amount, and the whole Total,
    ''' including the exempt part, goes to "PGR1". The exempt part is then added to "EX17".
    ''' </summary>
    Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim myTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS

                Dim sExento As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                .Item("17").Total = .Item("17").Cap1 * myTRABAJADOR.SueldoDiario * 2.0R + .Item("17").Cap2
                .Item("PGR1").Total += .Item("17").Total
                .Item("17").Exento = 0

                ' Fewer than 2 days caps the exempt half at 5 times the base, and 2 or more days
                ' caps it at 10 times. With a base of 100 and a salary of 400: 1 day gives 800,
                ' whose half of 400 is fully exempt. 3 days give 2400, whose half of 1200 is cut
                ' to 1000, leaving 1400 taxed.
                If .Item("17").Cap1 < 2.0R Then
                    If .Item("17").Total / 2.0R > sExento * 5.0R Then
                        .Item("17").Exento = sExento * 5.0R
                    Else
                        .Item("17").Exento = .Item("17").Total / 2.0R
                    End If
                Else
                    If .Item("17").Total / 2.0R > sExento * 10.0R Then
                        .Item("17").Exento = sExento * 10.0R
                    Else
                        .Item("17").Exento = .Item("17").Total / 2.0R
                    End If
                End If

                .Item("EX17").Total += .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " + ex.Message)
        End Try
    End Function
End Class
