' Computes payroll concept amounts for one worker and period by reading and writing entries of a
' concepts collection keyed by short codes such as "01", "DVIG", "PGR1" and "EXEN", with global
' settings read from gPARAMS02. Each public method fills one concept's Total, Exento and Gravado,
' either from the captured values Cap1, Cap2 and Cap3 or from the worker's salary and day counters
' held in other concepts. The methods share running entries: "DVIG" is set by the salary method
' and increased by the seventh-day method, so the captured salary case overwrites any earlier
' addition, and "PGR1" and "EXEN" are sums built up by several methods. The overtime method totals
' the time-extra records and hands hours or days to private helpers that return amount, exempt
' part and taxable part in slots 0, 1 and 2 of a four-slot array. Each public method catches its
' own exceptions and shows them in a message box instead of raising them.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MINETRALOGIC
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_ALDEVIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Salary. When captured, Cap1 is a day count that also replaces the "DVIG" total and is priced
    ''' at SueldoDiario; for example, Cap1 15 at 300 a day gives 4500. Without Cap1, Cap2 is taken
    ''' as a fixed amount, and with neither the total is zero.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("01").Capturado Then
                        If .Item("01").Cap1 <> 0 Then
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else

                        ' When the first character of Modo_Operacion is "B", pay is half of
                        ' SueldoMensual whatever the day count, so 9000 gives 4500; Cap1 still
                        ' records the "DVIG" days.
                        If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "B" Then
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoMensual / 2
                        Else
                            ' Other modes price the "DVIG" days at the daily wage, so 15 days at
                            ' 300 gives 4500.
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("DVIG").Total
                        End If

                    End If
                    ' Salary is fully taxable: Exento is zero, so Gravado equals Total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Seventh-day pay. Captured Cap1 days are added to the "DVIG" total, which raises the day
    ''' count the salary concept uses, and are priced at SueldoDiario. Cap2 or Cap3, checked in that
    ''' order, are taken as fixed amounts.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR
                With mCONCEPTOS.Item("02")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS.Item("DVIG").Total += .Cap1
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' Without a capture, the days come from the "SEPD" total and are copied
                        ' into Cap1 first, so both pricing branches below read the same day count.
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                        If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "B" Then

                            ' In mode "B" each day is priced at one thirtieth of the monthly
                            ' salary; for example, 9000 / 30 * 1 gives 300.
                            .Total = mTRABAJADOR.SueldoMensual / 30 * .Cap1

                        Else
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        End If


                    End If
                    mCONCEPTOS.Item("02").Exento = 0
                    mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
                End With

            End With


        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Paternity leave. A captured Cap1 is taken directly as the amount, not as days. Without a
    ''' capture, the "DPXP" days are copied into Cap1 and priced at SueldoDiario, so 5 days at 300
    ''' gives 1500.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Annual bonus. There is no Capturado check here: the first nonzero value among Cap1, Cap2 and
    ''' Cap3 becomes Total. If all three are zero, Total keeps whatever value it held before the
    ''' call and is still added to "PGR1".
    ''' </summary>
    Public Function p_03_BonificacionAnual(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' "PGR1" is a running sum shared with the other concept methods, so this line adds
                ' to it rather than assigning.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Extra rooms. When captured, Cap1 is a count priced at gPARAMS02.CuartosExtras, plus Cap2 as
    ''' an added amount; for example, 2 rooms at 150 plus 50 gives 350. When not captured, the
    ''' existing Total is left as it is but still added to "PGR1".
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS
                If .Item("04").Capturado Then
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
    ''' Pending days from the previous period. "DPEND" is cleared first so an old count cannot carry
    ''' into this run. Concept "05" is written only when a day count is captured or derived, yet its
    ''' Total is always added to "PGR1".
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS
                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else

                    ' Days are derived only when the worker had no earnings in the previous
                    ' period, the last movement is "A" or "R", and that movement is dated inside
                    ' the previous period's date range.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' Counts the days from the movement date to the start of the current
                            ' period. For example, a movement on the 10th and a period starting on
                            ' the 16th give 6 days at SueldoDiario. A negative result is raised to
                            ' zero.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If

                End If
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Commissions follow the same order as the annual bonus: the first nonzero value among Cap1,
    ''' Cap2 and Cap3 becomes Total, and the result is added to "PGR1" and treated as fully taxable.
    ''' </summary>
    Public Function p_06_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Overtime, holiday and rest-day pay, built from the time-extra records. If no records are
    ''' passed, the method returns with nothing changed. It resets the totals of "10", "EX10", "11"
    ''' and "BIMS", but concepts "17", "18", "EX17" and "EX18" are increased with += and are not
    ''' reset here.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try
            With mCONCEPTOS
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0
                .Item("BIMS").Total = 0
                Dim nDescansoT As New CLS_TIEMPoEXTRA
                Dim bPrimera As Boolean = True

                ' Adds every counter of each record into one combined CLS_TIEMPoEXTRA, so the
                ' branches below work on period totals.
                For Each consHE_ As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                    With consHE_
                        nDescansoT.DescansoActuales += .DescansoActuales
                        nDescansoT.DescansoAnteriores += .DescansoAnteriores
                        nDescansoT.DescansoTotal += .DescansoTotal
                        nDescansoT.FestivoActual += .FestivoActual
                        nDescansoT.FestivoAnteriores += .FestivoAnteriores
                        nDescansoT.FestivoTotal += .FestivoTotal

                        nDescansoT.HorasExtraActuales += .HorasExtraActuales
                        nDescansoT.HorasExtraAnteriores += .HorasExtraAnteriores
                        nDescansoT.HorasExtraTotales += .HorasExtraTotales

                        nDescansoT.ClavePeriodo = .ClavePeriodo
                        ' Total counts each change of Semana from one entry to the next. The
                        ' first entry only sets Semana and is not counted.
                        ' ClavePeriodo and Semana end up holding the last entry's values.
                        If bPrimera Then nDescansoT.Semana = .Semana : bPrimera = False
                        nDescansoT.Total += IIf(nDescansoT.Semana <> .Semana, 1, 0)
                        nDescansoT.Semana = .Semana

                    End With

                Next

                Dim vmID As Double = 0, vmID1 As Double, vmID2 As Double
                ' nHoras_ is the limit on double-paid hours: hours up to 18 go to concept "10" and
                ' any hours above it go to triple pay in "11". nExentos is 2 when the records span
                ' more than one Semana, which doubles the exempt limit in the helpers.
                Dim nHoras_ As Integer = 18, INTERA_ As Double, nExentos As Double
                nExentos = IIf(nDescansoT.Total > 0, 2, 1)

                ''Horas Dobles
                Dim vmHE10() As Double, vmHE11() As Double, vmHDES17() As Double
                Dim vmDES18() As Double
                ' Total held only the week-change count, and that count has already been turned
                ' into nExentos.
                nDescansoT.Total = 0

                ' When IsSemanaTrunca is False, the current-period counters (the Actuales fields)
                ' are used; otherwise the previous-period counters (the Anteriores fields) are
                ' used.
                If nDescansoT.IsSemanaTrunca = False Then
                    ' For example, 22 hours give 18 double hours and 4 triple hours, unless "11"
                    ' has a captured Cap1.
                    If nDescansoT.HorasExtraActuales > nHoras_ Then
                        INTERA_ = nHoras_
                        vmHE10 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, INTERA_, 0, nExentos, .Item("10").Exento_UMA)
                        .Item("10").Cap1 += INTERA_
                        .Item("10").Total += vmHE10(0)
                        .Item("EX10").Total += vmHE10(1)
                        .Item("PGR1").Total += vmHE10(2)
                        .Item("10").Exento += vmHE10(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento


                        INTERA_ = nDescansoT.HorasExtraActuales - nHoras_
                        ' A captured Cap1 on "11" replaces the computed count of triple hours.
                        If .Item("11").Cap1 <> 0 Then INTERA_ = .Item("11").Cap1

                        vmHE11 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, INTERA_)
                        .Item("11").Cap1 = INTERA_
                        .Item("11").Total += vmHE11(0)
                        .Item("PGR1").Total += vmHE11(2)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento


                    Else
                        INTERA_ = nDescansoT.HorasExtraActuales
                        vmHE10 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, INTERA_, 0, nExentos, .Item("10").Exento_UMA)
                        .Item("10").Cap1 += INTERA_
                        .Item("10").Total += vmHE10(0)
                        .Item("EX10").Total += vmHE10(1)
                        .Item("PGR1").Total += vmHE10(2)
                        .Item("10").Exento += vmHE10(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento


                        ' At or below 18 hours, triple pay is made only when hours are captured in
                        ' "11".
                        If .Item("11").Cap1 <> 0 Then
                            INTERA_ = .Item("11").Cap1
                            vmHE11 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, INTERA_)
                            .Item("11").Cap1 = INTERA_
                            .Item("11").Total += vmHE11(0)
                            .Item("PGR1").Total += vmHE11(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                        End If

                    End If

                    ' A captured Cap2 on "17" sets the holiday Total as a fixed amount, while the
                    ' exempt part is still computed from FestivoActual through SUB_FESTIVO_.
                    If .Item("17").Cap2 <> 0 Then
                        INTERA_ = nDescansoT.FestivoActual
                        vmHDES17 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, INTERA_, vmHE10(1), nExentos, .Item("17").AplicaUma)
                        .Item("17").Total = .Item("17").Cap2
                        .Item("EX17").Total += vmHDES17(1)
                        .Item("PGR1").Total += vmHDES17(2)
                        .Item("17").Exento += vmHDES17(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        INTERA_ = nDescansoT.FestivoActual
                        vmHDES17 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, INTERA_, vmHE10(1), nExentos, .Item("17").AplicaUma)
                        .Item("17").Cap1 += INTERA_
                        .Item("17").Total += vmHDES17(0)
                        .Item("EX17").Total += vmHDES17(1)
                        .Item("PGR1").Total += vmHDES17(2)
                        .Item("17").Exento += vmHDES17(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If

                    INTERA_ = nDescansoT.DescansoActuales
                    ' The rest-day helper receives the exempt amounts already taken by the double
                    ' hours and the holiday, passed as MontoAnterior.
                    vmDES18 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, INTERA_, vmHE10(1) + vmHDES17(1), nExentos, .Item("18").AplicaUma)
                    .Item("18").Cap1 += INTERA_
                    .Item("18").Total += vmDES18(0)
                    .Item("EX18").Total += vmDES18(1)
                    .Item("PGR1").Total += vmDES18(2)
                    .Item("18").Exento += vmDES18(1)
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                Else
                    ''///WEEK STRUCK AQUI
                    If nDescansoT.HorasExtraAnteriores > nHoras_ Then
                        INTERA_ = nHoras_
                        ' The amount is computed once, then computed again with the first exempt
                        ' part passed as MontoAnterior; only the second result is posted.
                        vmHE10 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, INTERA_, 0, nExentos, .Item("10").Exento_UMA)
                        vmID = vmHE10(0) : vmID1 = vmHE10(1) : vmID2 = vmHE10(2)
                        vmHE10 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, INTERA_, vmID1, nExentos, .Item("10").Exento_UMA)
                        .Item("10").Cap1 += INTERA_
                        .Item("10").Total += vmHE10(0)
                        .Item("EX10").Total += vmHE10(1)
                        .Item("PGR1").Total += vmHE10(2)

                        ' In this branch the triple hours always come from the previous-period
                        ' excess, and Cap1 on "11" is overwritten.
                        INTERA_ = nDescansoT.HorasExtraAnteriores - nHoras_
                        vmHE11 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, INTERA_)
                        vmID = vmHE11(0) : vmID1 = vmHE11(1) : vmID2 = vmHE11(2)
                        .Item("11").Cap1 = INTERA_
                        .Item("11").Total += vmHE11(0)
                        .Item("PGR1").Total += vmHE11(2)

                    Else
                        INTERA_ = nDescansoT.HorasExtraAnteriores
                        vmHE10 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, INTERA_, 0, nExentos, .Item("10").Exento_UMA)

                        vmID = vmHE10(0) : vmID1 = vmHE10(1) : vmID2 = vmHE10(2)
                        vmHE10 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, INTERA_, vmID1, nExentos, .Item("10").Exento_UMA)
                        .Item("10").Cap1 += INTERA_
                        .Item("10").Total += vmHE10(0)
                        .Item("EX10").Total += vmHE10(1)
                        .Item("PGR1").Total += vmHE10(2)
                    End If
                    If .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                        ' A zeroed four-slot array, so that vmHDES17(1) reads 0 when it is added
                        ' in the rest-day call below.
                        vmHDES17 = New Double(3) {}
                    Else
                        INTERA_ = nDescansoT.FestivoAnteriores
                        vmHDES17 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, INTERA_, vmHE10(1), nExentos, .Item("17").AplicaUma)
                        vmID = vmHDES17(0) : vmID1 = vmHDES17(1) : vmID2 = vmHDES17(2)
                        vmHDES17 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, INTERA_, vmID, nExentos, .Item("17").AplicaUma)
                        .Item("17").Cap1 += INTERA_
                        .Item("17").Total += vmHDES17(0)
                        .Item("EX17").Total += vmHDES17(1)
                        .Item("PGR1").Total += vmHDES17(2)
                    End If

                    INTERA_ = nDescansoT.DescansoAnteriores
                    vmDES18 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, INTERA_, vmHE10(1) + vmHDES17(1), nExentos, .Item("18").AplicaUma)
                    vmID = vmDES18(0) : vmID1 = vmDES18(1) : vmID2 = vmDES18(2)

                    vmDES18 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, INTERA_, vmID, nExentos, .Item("18").AplicaUma)
                    .Item("18").Cap1 += INTERA_

                    .Item("18").Total += vmDES18(0)
                    .Item("EX18").Total += vmDES18(1)
                    .Item("PGR1").Total += vmDES18(2)

                End If
                ' "EXEN" gathers the exempt totals of the double-hour, holiday and rest-day
                ' concepts.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Triple hours: the hourly rate is SueldoDiario / 8, paid three times over. For example, 400 /
    ''' 8 * 3 * 4 hours gives 600. The whole amount goes to slot 2 as taxable and slot 1 stays 0.
    ''' Zero or negative hours return all zeros, and after an exception the function returns
    ''' Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()

        ' Exento = 0 siempre
        Dim mHoras(3) As Double
        Try

            With mTRABAJADOR
                If Horas > 0 Then
                    mHoras(0) = .SueldoDiario / 8 * 3 * Horas
                    mHoras(2) = mHoras(0)
                    mHoras(2) = mHoras(0)
                End If
            End With
            Return mHoras
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Double hours. The hourly rate is SueldoDiario / 8, paid twice over. The exempt limit is the
    ''' daily UMA or the minimum wage, as ExentoUMA selects, times 5 times nExentos.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                ByVal Horas As Double, ByVal MontoAnterior As Double,
                                                ByVal nExentos As Integer, ByVal ExentoUMA As Boolean) As Double()


        Dim mHoras(3) As Double, mExento As Double
        Try

            With mTRABAJADOR

                If Horas > 0 Then
                    ' For example, a minimum wage of 80 with nExentos 1 gives a limit of 400.
                    mExento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos
                    mHoras(0) = .SueldoDiario / 8 * 2 * Horas

                    ' A worker earning at most the minimum wage has the whole amount exempt, and
                    ' slot 2 stays 0.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mHoras(1) = mHoras(0)
                    Else
                        ' Otherwise half the amount is exempt, up to the limit. For example, a
                        ' wage of 400 over 10 hours gives 1000; half is 500, which is above a 400
                        ' limit, so 400 is exempt and 600 is taxable.
                        If mHoras(0) / 2 <= mExento Then
                            mHoras(1) = mHoras(0) / 2
                            mHoras(2) = mHoras(0) / 2
                        Else
                            mHoras(1) = mExento
                            mHoras(2) = mHoras(0) - mExento
                        End If
                    End If
                End If

            End With

            Return mHoras

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rest days are priced at double the daily wage, with no division by 8. The base is the daily
    ''' UMA when the trimmed AplicaUMA equals "SI", and the minimum wage otherwise. The exempt limit
    ''' is that base times 5 times nExentos.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                   ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AplicaUMA As String) As Double()

        Dim mHoras(3) As Double, mExento As Double, mExento5 As Double
        Try
            With mTRABAJADOR

                If Dias > 0 Then
                    mExento = IIf(AplicaUMA.Trim = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    mExento5 = mExento * 5 * nExentos

                    mHoras(0) = .SueldoDiario * 2 * Dias

                    ' Unlike the double-hours helper, the full-exemption test compares the wage
                    ' with the selected base, which may be the UMA.
                    If .SueldoDiario <= mExento Then
                        mHoras(1) = mHoras(0)
                    Else
                        ' For example, a wage of 300 over 2 days gives 1200. With a base of 100
                        ' and nExentos 2 the limit is 1000; half of 1200 is 600, which is within
                        ' the limit, so 600 is exempt and 600 is taxable.
                        If mHoras(0) / 2 <= mExento5 Then
                            mHoras(1) = mHoras(0) / 2
                            mHoras(2) = mHoras(0) / 2
                        Else
                            mHoras(1) = mExento5
                            mHoras(2) = mHoras(0) - mExento5
                        End If
                    End If
                End If

            End With


            Return mHoras

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

End Class
