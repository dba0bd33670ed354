' Computes individual payroll concepts for one worker by reading and writing entries of a concept
' collection keyed by code, where Cap1/Cap2/Cap3 hold captured inputs and Total, Exento and
' Gravado hold results. Most methods also add an amount onto the shared "PGR1" accumulator without
' resetting it, so each should run once per calculation. "DVIG" carries a day count between
' methods: p_01 may overwrite it and p_02 reads it and adds to it, so p_01 must run first. p_10
' sums the overtime records and sends hours and days to private helpers that return an amount
' split into exempt and taxed parts. Errors are shown in a message box and swallowed, leaving
' whatever partial results were already written.
Imports ConsoftCore.v5._2._5._2
Imports ConsoftLogic.v5._2._5._2

Partial Public Class CLS_FENDAZO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Salary: the declared Function has no return type and no Return, so it yields Nothing and its
    ''' only output is the changed collection. Captured with Cap1 means Cap1 is a day count that
    ''' replaces DVIG; Cap2 is a ready-made amount that leaves DVIG alone. When not captured, DVIG
    ''' supplies the days: DVIG 6 and SueldoDiario 300 give Cap1 6 and Total 1800.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Cap1 takes priority over Cap2; with both zero the salary is zero.
                    If .Item("01").Capturado = True Then
                        If .Item("01").Cap1 <> 0 Then
                            ' This overwrites DVIG, and p_02 later reads it and adds the
                            ' seventh-day days onto it.
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = (.Item("01").Cap1 * mTRABAJADOR.SueldoDiario)
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' The days are copied into Cap1 so the concept shows the quantity that was
                        ' paid.
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = .Item("DVIG").Total * mTRABAJADOR.SueldoDiario
                    End If
                    ' Nothing is exempt, so the whole salary is taxed and the whole Total is added
                    ' to PGR1.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seventh day: when captured, Cap1 is a day count that is added to DVIG and paid at
    ''' SueldoDiario, and Cap2 or Cap3 is taken as a direct amount. Unlike p_01, this method adds
    ''' nothing to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DVIG").Total += .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' With DVIG 6 the factor gives Cap1 of about 1.0, so with SueldoDiario 300 the
                    ' Total is about 300, and DVIG then grows to about 7.
                    Dim DVIG As Object = mCONCEPTOS("DVIG").Total
                    .Cap1 = DVIG * 0.16666666666666674
                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ' DVIG is increased only after Cap1 has been computed from its old value, so
                    ' the result does not feed back into this calculation.
                    mCONCEPTOS("DVIG").Total += .Cap1
                End If
                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paternity leave: a captured Cap1 is taken as the amount itself, not as days. When not
    ''' captured, the day count comes from the DPXP total and is paid at SueldoDiario, so 5 days at
    ''' 300 give 1500. Nothing is added to PGR1 here.
    ''' </summary>
    Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS("02P")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = (mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Annual bonus: the first non-zero value among Cap1, Cap2 and Cap3 becomes Total. When all
    ''' three are zero, Total keeps whatever it held before, and that value is still added to PGR1.
    ''' The whole amount is taxed.
    ''' </summary>
    Public Function p_03_BonificacionAnual(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Extra rooms: when captured, Cap1 is a count multiplied by the global rate
    ''' gPARAMS02.CuartosExtras, and Cap2 is added as an extra amount. Cap1 2, rate 50 and Cap2 10
    ''' give 110.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' When not captured, Total is left as it was and is still added to PGR1 below.
                If .Item("04").Capturado = True Then
                    .Item("04").Total = 0
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                    .Item("04").Total += .Item("04").Cap2
                End If

                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pending days: DPEND holds the day count and is reset first. Concept 05 pays those days at
    ''' SueldoDiario and is added to PGR1 in full.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado = True Then
                    ' A captured Cap1 of zero leaves 05 unchanged, even though DPEND was reset
                    ' above.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = ((.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario)
                    End If
                Else

                    ' The automatic count applies only to a worker who had no perceptions in the
                    ' previous period, whose last movement was "A" or "R", and whose movement date
                    ' falls inside the previous period's dates.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") AndAlso (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                        ' DayOfYear in DateDiff counts whole calendar days, so a movement on the
                        ' 10th and a period that starts on the 16th give 6.
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        ' A movement dated after the period start would give a negative count,
                        ' which is clamped to zero.
                        If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = ((.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario)
                    End If
                End If

                ' If neither branch set 05, its previous Total is still added to PGR1.
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Commissions: the first non-zero value among Cap1, Cap2 and Cap3 becomes Total. When all are
    ''' zero, the earlier Total stays and is still added to PGR1. The whole amount is taxed.
    ''' </summary>
    Public Function p_06_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If

                .Item("PGR1").Total += .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overtime: does nothing when the time collection is Nothing. It sums all time records, then
    ''' prices double hours (10), triple hours (11), holidays (17) and rest days (18). For each, the
    ''' helper result gives the amount in slot 0, the exempt part in slot 1 and the taxed part in
    ''' slot 2. Totals go to the concept, exempt parts to EX10/EX17/EX18, and taxed parts to PGR1.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As _
                                                   CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs IsNot Nothing Then
            Try
                With mCONCEPTOS
                    ' Only these totals are cleared. Cap1 of 10, 17 and 18, and the totals of 17,
                    ' 18, EX17 and EX18, are added onto whatever they already hold.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0

                    .Item("11").Total = 0
                    .Item("BIMS").Total = 0

                    ' One aggregate record collects the sums from every record, so later steps see
                    ' combined hours and days.
                    Dim mTEoAux As New CLS_TIEMPoEXTRA
                    With mTEoAux

                        For Each mTiempoExtra As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                            .DescansoActuales += mTiempoExtra.DescansoActuales
                            .DescansoAnteriores += mTiempoExtra.DescansoAnteriores
                            .DescansoTotal += mTiempoExtra.DescansoTotal

                            .FestivoActual += mTiempoExtra.FestivoActual
                            .FestivoAnteriores += mTiempoExtra.FestivoAnteriores
                            .FestivoTotal += mTiempoExtra.FestivoTotal

                            .HorasExtraActuales += mTiempoExtra.HorasExtraActuales
                            .HorasExtraAnteriores += mTiempoExtra.HorasExtraAnteriores
                            .HorasExtraTotales += mTiempoExtra.HorasExtraTotales

                            'para saber las semanas que trabajo el empleado

                            .ClavePeriodo = mTiempoExtra.ClavePeriodo
                            ' Total counts week changes between consecutive records, so weeks 5,
                            ' 5, 6 add 2 when the starting Semana differs from 5. A week that
                            ' appears again later, after a different week, is counted again.
                            .Total += IIf(.Semana = mTiempoExtra.Semana, 0, 1)
                            .Semana = mTiempoExtra.Semana
                        Next

                        ' exentos is 2 when any week change was counted and 1 otherwise. It
                        ' multiplies the exempt ceiling in the helpers.
                        Dim Descanso As Double = Nothing
                        Dim EXCE As Integer = 18
                        Dim exentos As Double = IIf(.Total > 0, 2, 1)

                        Dim Montos() As Double
                        Dim Montos2() As Double
                        Dim Montos3() As Double
                        Dim MHorasExtra As Double
                        Dim NumeroHorasExtras As Double
                        ' Total is cleared after it has served as the week counter.
                        .Total = 0
                        ' The first branch prices the current-period fields (Actuales) and the
                        ' other prices the previous-period fields (Anteriores).
                        If .IsSemanaTrunca = False Then
                            ' Up to 18 hours are paid as doubles and the rest as triples. With 22
                            ' hours and SueldoDiario 400, 18 double hours give 1800 and 4 triple
                            ' hours give 600.
                            If .HorasExtraActuales > EXCE Then
                                MHorasExtra = EXCE
                                Montos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, MHorasExtra, 0, exentos)
                                With mCONCEPTOS
                                    .Item("10").Cap1 += MHorasExtra
                                    .Item("10").Total += Montos(0)
                                    .Item("EX10").Total += Montos(1)
                                    .Item("PGR1").Total += Montos(2)
                                    .Item("10").Exento += Montos(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                End With
                                MHorasExtra = .HorasExtraActuales - EXCE
                                ' A captured Cap1 on 11 replaces the computed number of triple
                                ' hours.
                                If mCONCEPTOS("11").Cap1 <> 0 Then
                                    MHorasExtra = mCONCEPTOS("11").Cap1
                                End If
                                ' Triple hours are fully taxed, so slot 2 equals the amount and
                                ' slot 1 stays zero.
                                Montos2 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, MHorasExtra)
                                With mCONCEPTOS
                                    .Item("11").Cap1 = MHorasExtra
                                    .Item("11").Total += Montos2(0)
                                    .Item("PGR1").Total += Montos2(2)
                                    .Item("11").Exento = 0
                                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                                End With
                            Else
                                ' At 18 hours or fewer, all hours are doubles, and triples are
                                ' paid only when 11 has a captured Cap1.
                                MHorasExtra = .HorasExtraActuales
                                Montos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, MHorasExtra, 0, exentos)
                                With mCONCEPTOS
                                    .Item("10").Cap1 += MHorasExtra
                                    .Item("10").Total += Montos(0)
                                    .Item("EX10").Total += Montos(1)
                                    .Item("PGR1").Total += Montos(2)
                                    .Item("10").Exento += Montos(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                End With
                                If mCONCEPTOS("11").Cap1 <> 0 Then
                                    MHorasExtra = mCONCEPTOS("11").Cap1
                                    Montos2 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, MHorasExtra)
                                    With mCONCEPTOS
                                        .Item("11").Cap1 = MHorasExtra
                                        .Item("11").Total += Montos2(0)
                                        .Item("PGR1").Total += Montos2(2)
                                        .Item("11").Exento = 0
                                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                                    End With
                                End If
                            End If

                            ' With a captured Cap2 on 17, that amount becomes the holiday Total,
                            ' while the exempt part is still computed from FestivoActual.
                            If mCONCEPTOS("17").Cap2 <> 0 Then


                                MHorasExtra = .FestivoActual
                                Montos3 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, MHorasExtra, Montos(1), exentos)

                                mCONCEPTOS("17").Total = mCONCEPTOS("17").Cap2
                                mCONCEPTOS("EX17").Total += Montos3(1)
                                mCONCEPTOS("PGR1").Total += Montos3(2)
                                mCONCEPTOS("17").Exento += Montos3(1)
                                mCONCEPTOS("17").Gravado = mCONCEPTOS("17").Total - mCONCEPTOS("17").Exento
                            Else

                                MHorasExtra = .FestivoActual
                                Montos3 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, MHorasExtra, Montos(1), exentos)

                                With mCONCEPTOS
                                    .Item("17").Cap1 += MHorasExtra
                                    .Item("17").Total += Montos3(0)
                                    .Item("EX17").Total += Montos3(1)
                                    .Item("PGR1").Total += Montos3(2)
                                    .Item("17").Exento += Montos3(1)
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                End With

                            End If
                            Descanso = .DescansoActuales
                            ' Rest days are priced at twice SueldoDiario per day, with the same
                            ' exempt ceiling rule as the other helpers.
                            Dim Montos4 As Double() = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Descanso, Montos(1) + Montos3(1), exentos)
                            With mCONCEPTOS
                                .Item("18").Cap1 += Descanso
                                .Item("18").Total += Montos4(0)
                                .Item("EX18").Total += Montos4(1)
                                .Item("PGR1").Total += Montos4(2)
                                .Item("18").Exento += Montos4(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            End With


                        Else
                            ' The same 18-hour split is applied to HorasExtraAnteriores. Here the
                            ' exempt parts are added only to the EX totals, and each concept's own
                            ' Exento and Gravado are not updated.
                            If .HorasExtraAnteriores > EXCE Then
                                MHorasExtra = EXCE
                                Montos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, MHorasExtra, 0, exentos)
                                Dim monto1x1 As Double = Montos(0)
                                Dim monto1x2 As Double = Montos(1)
                                Dim monto1x3 As Double = Montos(2)
                                ' The result of this second call is the one stored below, and the
                                ' first call's values are kept only in the local variables.
                                Montos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, MHorasExtra, monto1x2, exentos)
                                With mCONCEPTOS
                                    .Item("10").Cap1 += MHorasExtra
                                    .Item("10").Total += Montos(0)
                                    .Item("EX10").Total += Montos(1)
                                    .Item("PGR1").Total += Montos(2)
                                End With
                                ' Unlike the current branch, a captured Cap1 on 11 does not
                                ' override the triple hours here, and the triples are not added to
                                ' PGR1.
                                NumeroHorasExtras = .HorasExtraAnteriores - EXCE
                                Montos2 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, NumeroHorasExtras)
                                Dim monto2x1 As Double = Montos2(0)
                                Dim monto2x2 As Double = Montos2(1)
                                Dim monto2x3 As Double = Montos2(2)
                                With mCONCEPTOS
                                    .Item("11").Cap1 = NumeroHorasExtras
                                    .Item("11").Total += Montos2(0)
                                    .Item("11").Exento = 0
                                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                                End With
                            Else
                                NumeroHorasExtras = .HorasExtraAnteriores
                                Montos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, NumeroHorasExtras, 0, exentos)
                                Dim monto1x1 As Double = Montos(0)
                                Dim monto1x2 As Double = Montos(1)
                                Dim monto1x3 As Double = Montos(2)
                                Montos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, NumeroHorasExtras, monto1x2, exentos)
                                With mCONCEPTOS
                                    .Item("10").Cap1 += NumeroHorasExtras
                                    .Item("10").Total += Montos(0)
                                    .Item("EX10").Total += Montos(1)
                                    .Item("PGR1").Total += Montos(2)
                                End With
                            End If

                            ' The captured holiday amount replaces Total, and only the exempt part
                            ' from FestivoAnteriores is accumulated.
                            If mCONCEPTOS("17").Cap2 <> 0 Then
                                NumeroHorasExtras = .FestivoAnteriores
                                Montos3 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, NumeroHorasExtras, Montos(1), exentos)
                                mCONCEPTOS("17").Total = mCONCEPTOS("17").Cap2
                                mCONCEPTOS("EX17").Total += Montos3(1)
                            Else


                                NumeroHorasExtras = .FestivoAnteriores
                                Montos3 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, NumeroHorasExtras, Montos(1), exentos)
                                Dim monto3x0 As Double = Montos3(0)
                                Dim monto3x1 As Double = Montos3(1)
                                Dim monto3x2 As Double = Montos3(2)
                                ' The holiday is priced again with the first call's amount passed
                                ' in, and this second result is the one stored.
                                Montos3 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, NumeroHorasExtras, monto3x0, exentos)
                                With mCONCEPTOS
                                    .Item("17").Cap1 += NumeroHorasExtras
                                    .Item("17").Total += Montos3(0)
                                    .Item("EX17").Total += Montos3(1)
                                    .Item("PGR1").Total += Montos3(2)
                                End With

                            End If

                            Descanso = .DescansoAnteriores
                            Dim Montos4 As Double() = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Descanso, Montos(1) + Montos3(1), exentos)
                            Dim Y1 As Double = Montos4(0)
                            Dim y2 As Double = Montos4(1)
                            Dim y3 As Double = Montos4(2)
                            ' Rest days are also priced twice, and the second result is the one
                            ' stored.
                            Montos4 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Descanso, Y1, exentos)
                            With mCONCEPTOS
                                .Item("18").Cap1 += Descanso
                                .Item("18").Total += Montos4(0)
                                .Item("EX18").Total += Montos4(1)
                                .Item("PGR1").Total += Montos4(2)
                            End With
                        End If
                        ' EXEN receives the full EX10, EX17 and EX18 totals. EX17 and EX18 are not
                        ' cleared in this method, so any earlier values in them are included too.
                        mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX10").Total
                        mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX17").Total
                        mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX18").Total
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Triple hours use an hourly rate of SueldoDiario/8 times 3, so 4 hours at SueldoDiario 400
    ''' give 600. The whole amount goes into slot 2 as taxed. The array has slots 0 to 3, and zero
    ''' or negative hours return all zeros. On an exception the function returns Nothing, and the
    ''' caller's indexing then fails inside its own Try.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim Montos(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Montos(0) = .SueldoDiario / 8 * 3 * Horas
                    Montos(2) = Montos(0)
                    Montos(2) = Montos(0)
                End If
                Return Montos
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double hours use an hourly rate of SueldoDiario/8 times 2. The exempt ceiling is
    ''' SalarioMinimo × 5 × nExentos. A worker earning the minimum or less is fully exempt, with
    ''' slot 2 left at zero. Otherwise half the amount is exempt up to the ceiling and the rest is
    ''' taxed.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()
        Dim Montos(3) As Double
        Dim SalarioMinimo As Double
        Dim CalculoExento As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    CalculoExento = SalarioMinimo * 5 * nExentos
                    Montos(0) = .SueldoDiario / 8 * 2 * Horas
                    If .SueldoDiario <= SalarioMinimo Then
                        Montos(1) = Montos(0)
                    Else
                        ' With SueldoDiario 400, 18 hours, SalarioMinimo 200 and nExentos 2, the
                        ' amount is 1800 and the ceiling 2000, so 900 is exempt and 900 taxed. For
                        ' 50 hours the amount is 5000, half is 2500, so 2000 is exempt and 3000
                        ' taxed.
                        If Montos(0) / 2 <= CalculoExento Then
                            'Exentas
                            Montos(1) = Montos(0) / 2
                            'Gravadas
                            Montos(2) = Montos(0) / 2
                        Else
                            Montos(1) = CalculoExento
                            Montos(2) = Montos(0) - CalculoExento
                        End If
                    End If
                End If
                Return Montos
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest days are priced per day at twice SueldoDiario, with no hourly division. They are split
    ''' into exempt and taxed parts by the same minimum-wage and ceiling rules used for double
    ''' hours.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim Montos(3) As Double
        Dim SalarioMinimo As Double
        Dim CalculoExento As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    CalculoExento = SalarioMinimo * 5 * nExentos
                    Montos(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= SalarioMinimo Then
                        Montos(1) = Montos(0)
                    Else
                        If Montos(0) / 2 <= CalculoExento Then
                            'Exentas
                            Montos(1) = Montos(0) / 2
                            'Gravadas
                            Montos(2) = Montos(0) / 2
                        Else
                            Montos(1) = CalculoExento
                            Montos(2) = Montos(0) - CalculoExento
                        End If
                    End If
                End If
                Return Montos
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holidays are priced per day at twice SueldoDiario. The incoming nExentos is replaced by the
    ''' day count rounded up, so the exempt ceiling grows with the number of days touched.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim Montos(3) As Double
        Dim SalarioMinimo As Double
        Dim CalculoExento As Double

        Try

            With mTRABAJADOR
                If Dias > 0 Then
                    SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Rounding up: 2.5 days give 3 and 2 days give 2. With 1.5 days, SueldoDiario
                    ' 400 and SalarioMinimo 200, the ceiling is 2000 and the amount 1200, so 600
                    ' is exempt and 600 taxed.
                    nExentos = IIf((Dias - Decimal.Truncate(CDec(Dias))) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                    CalculoExento = SalarioMinimo * 5 * nExentos
                    Montos(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= SalarioMinimo Then
                        Montos(1) = Montos(0)
                    Else
                        If Montos(0) / 2 <= CalculoExento Then
                            'Exentas
                            Montos(1) = Montos(0) / 2
                            'Gravadas
                            Montos(2) = Montos(0) / 2
                        Else
                            Montos(1) = CalculoExento
                            Montos(2) = Montos(0) - CalculoExento
                        End If
                    End If
                End If
                Return Montos
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

End Class
