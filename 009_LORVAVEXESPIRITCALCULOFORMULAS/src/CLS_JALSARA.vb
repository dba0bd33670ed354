' Calculates one worker's payroll earnings by reading and writing entries of a concept collection
' keyed by codes such as "01", "DVIG", "PGR1" and "EXEN". Each public p_ method handles one
' concept. A captured value (Capturado with Cap1, Cap2, Cap3) is preferred over a figure derived
' from SueldoDiario and day counts, and each method sets Total, Exento and Gravado and often adds
' to the running PGR1 sum. The methods share state only through the collection, so call order
' matters: for example, p_02_SeptimoDia increases DVIG, which p_01_Sueldo reads or overwrites.
' p_10_HORAS_EXTRAS_ sums overtime records and splits the pay into double, triple, holiday and
' rest-day amounts through private helpers that return total, exempt and taxed figures in slots 0,
' 1 and 2 of an array. Each method catches its own exceptions and shows them in a message box
' instead of passing them on.
Imports System.Windows.Forms

Partial Public Class CLS_JALSARA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Base salary. A captured Cap1 is a day count that also overwrites DVIG and is paid at
    ''' SueldoDiario. Failing that, a captured Cap2 is taken as the amount itself, or 0. Without
    ''' capture the days come from DVIG: SueldoDiario 250 and DVIG 7 give Cap1 7 and Total 1750.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' An exception, such as a missing key, ends the method after the message box and keeps any
        ' fields already written.
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("01").Capturado = True Then
                        If .Item("01").Cap1 <> 0 Then
                            ' Captured days replace DVIG rather than add to it, so later readers
                            ' of DVIG see exactly the captured count.
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else
                            If .Item("01").Cap2 <> 0 Then
                                .Item("01").Total = .Item("01").Cap2
                            Else
                                .Item("01").Total = 0
                            End If
                        End If
                    Else
                        ' Copying the derived days into Cap1 records how many days the Total was
                        ' paid for.
                        .Item("01").Cap1 = .Item("DVIG").Total()
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("DVIG").Total
                    End If

                    ' Salary is fully taxed here: Exento is fixed at 0, so Gravado always equals
                    ' Total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                    ' PGR1 is a running sum that several methods here add to with +=, so it must
                    ' hold its starting value before the first of them runs.
                    .Item("PGR1").Total += .Item("01").Total

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Seventh-day pay. A captured Cap1 is days; they are added to DVIG and paid at SueldoDiario.
    ''' Otherwise Cap2, then Cap3, is taken as a fixed amount, with 0 as the fallback. This method
    ''' does not add its Total to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("02")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DVIG").Total += .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' DiasVigentes is declared Object, so the multiplication below is resolved at
                    ' run time.
                    Dim DiasVigentes As Object = mCONCEPTOS("DVIG").Total
                    ' Derived days are about one sixth of the current DVIG: DVIG 6 gives Cap1 of
                    ' about 1.0, and SueldoDiario 300 then gives a Total of about 300.
                    .Cap1 = DiasVigentes * 0.16666666666666674
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ' DVIG grows by the seventh-day days (6 becomes about 7). Any later reader of
                    ' DVIG, such as the derived branch of p_01_Sueldo, therefore includes them.
                    mCONCEPTOS("DVIG").Total += .Cap1
                End If

                ' This uses mCONCEPTOS("02") again, which is the same item the With block targets.
                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Paternity leave. A captured Cap1 is used as the amount itself, not as days. Without capture,
    ''' the DPXP day count is paid at SueldoDiario: 5 days at 320 give 1600. The result is not added
    ''' to PGR1.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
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
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' No Capturado check. The first nonzero of Cap1, Cap2 and Cap3 becomes Total. If all three are
    ''' 0, Total keeps whatever it already held, and that value is still added to PGR1.
    ''' </summary>
    Public Function p_03_BonificacionAnual(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                Else
                    If .Item("03").Cap2 <> 0 Then
                        .Item("03").Total = .Item("03").Cap2
                    Else
                        If .Item("03").Cap3 <> 0 Then
                            .Item("03").Total = .Item("03").Cap3
                        End If
                    End If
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
    ''' Only when captured: Total is Cap1 times gPARAMS02.CuartosExtras (skipped when Cap1 is 0)
    ''' plus Cap2 as an extra amount. Cap1 3, CuartosExtras 120 and Cap2 40 give 400. When not
    ''' captured, Total is left as it was but is still added to PGR1.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                If .Item("04").Capturado = True Then
                    ' Resetting first means a zero Cap1 leaves only Cap2 in the Total.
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
    ''' Pending days. DPEND is cleared, then set either from a captured Cap1 or from the worker's
    ''' last movement, and concept 05 pays those days at SueldoDiario. If neither path runs, 05
    ''' keeps its previous Total, which is still added to PGR1.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado = True Then
                    ' A captured DPEND with Cap1 of 0 leaves DPEND at 0 and concept 05 untouched.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = mCONCEPTOS("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' Derivation applies only to a worker with nothing paid in the previous period
                    ' whose last movement is "A" or "R". And and Or do not short-circuit, so every
                    ' comparison is evaluated.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        ' The movement date must fall inside the previous period, inclusive at
                        ' both ends.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DayOfYear in DateDiff counts days from the movement to the period
                            ' start. A movement on the 10th and a period starting on the 16th give
                            ' 6 pending days.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            ' A movement dated after the period start would give a negative count,
                            ' so it is clamped to 0.
                            If .Item("DPEND").Total < 0 Then
                                .Item("DPEND").Total = 0
                            End If
                            .Item("05").Cap1 = mCONCEPTOS("DPEND").Total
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
    ''' Same rule as p_03_BonificacionAnual: the first nonzero of Cap1, Cap2 and Cap3 becomes Total,
    ''' otherwise Total is kept. It is added to PGR1 and is fully taxed.
    ''' </summary>
    Public Function p_06_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                Else
                    If .Item("06").Cap2 <> 0 Then
                        .Item("06").Total = .Item("06").Cap2
                    Else
                        If .Item("06").Cap3 <> 0 Then
                            .Item("06").Total = .Item("06").Cap3
                        End If
                    End If
                End If

                .Item("PGR1").Total += .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_06_COMISIONES_() : " & ex.Message)
        End Try

    End Function

#Region "HORAS EXTRAS "

    ''' <summary>
    ''' Overtime for the period, skipped entirely when mCONCEPTOSHrs is Nothing. Totals of 10, EX10,
    ''' 11 and BIMS are zeroed. Cap1 and Exento of 10, 17 and 18, and the totals of 17, 18, EX17 and
    ''' EX18, are only added to, so running this twice on one collection adds them twice.
    ''' Overridable lets a derived class replace the whole calculation.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If Not mCONCEPTOSHrs Is Nothing Then
            Try
                With mCONCEPTOS
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    .Item("BIMS").Total = 0

                    ' mTOTAL is a scratch accumulator. Its count fields sum every record,
                    ' ClavePeriodo and Semana keep the last record's values, and Total is borrowed
                    ' as a week-change counter.
                    Dim mTOTAL As New CLS_TIEMPoEXTRA
                    For Each mTIEMPoEXTRA As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                        mTOTAL.DescansoActuales += mTIEMPoEXTRA.DescansoActuales
                        mTOTAL.DescansoAnteriores += mTIEMPoEXTRA.DescansoAnteriores
                        mTOTAL.DescansoTotal += mTIEMPoEXTRA.DescansoTotal
                        mTOTAL.FestivoActual += mTIEMPoEXTRA.FestivoActual
                        mTOTAL.FestivoAnteriores += mTIEMPoEXTRA.FestivoAnteriores
                        mTOTAL.FestivoTotal += mTIEMPoEXTRA.FestivoTotal
                        mTOTAL.HorasExtraActuales += mTIEMPoEXTRA.HorasExtraActuales
                        mTOTAL.HorasExtraAnteriores += mTIEMPoEXTRA.HorasExtraAnteriores
                        mTOTAL.HorasExtraTotales += mTIEMPoEXTRA.HorasExtraTotales
                        mTOTAL.ClavePeriodo = mTIEMPoEXTRA.ClavePeriodo
                        ' Total counts each record whose Semana differs from the one before it;
                        ' the first record is compared with the new object's Semana. Starting from
                        ' a different Semana, records for weeks 14, 14 and 15 count 2.
                        mTOTAL.Total += IIf(mTOTAL.Semana <> mTIEMPoEXTRA.Semana, 1, 0)
                        mTOTAL.Semana = mTIEMPoEXTRA.Semana
                    Next mTIEMPoEXTRA


                    'AQUI CALCULO HORAS EXTRAS DOBLES Y FESTIVO  ='100% TIEMPO EXTRA DIURNO
                    Dim MontoAnterior As Double = 0
                    Dim nExentos, Horas, Dias, Monto As Double
                    Dim Resultado1(), Resultado2(), Resultado3() As Double
                    ' Maximo is the hour limit for double pay: hours up to 18 go to concept 10 and
                    ' the excess to triples in concept 11.
                    Dim Maximo As Integer = 18
                    ' DobleSiete is 2 when the loop counted any week change and 1 otherwise. It
                    ' reaches the helpers as their exemption multiplier, so 2 doubles the exempt
                    ' cap.
                    Dim DobleSiete As Double = IIf(mTOTAL.Total > 0, 2, 1)

                    ' The counter is cleared once DobleSiete has been taken from it.
                    mTOTAL.Total = 0

                    ' A full week uses the Actuales figures and keeps Exento and Gravado current.
                    ' A truncated week uses the Anteriores figures.
                    If Not mTOTAL.IsSemanaTrunca Then
                        'AQUI CALCULO HORAS EXTRAS DOBLES Y FESTIVO  ='100% TIEMPO EXTRA DIURNO
                        'HORAS EXTRAS DOBLES
                        If mTOTAL.HorasExtraActuales > Maximo Then
                            ' 22 current hours at SueldoDiario 400 give 18 double hours at 400/8×2
                            ' = 100 (Total 1800) and 4 triple hours at 150 (Total 600).
                            Horas = Maximo
                            Resultado1 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, CInt(DobleSiete))
                            .Item("10").Cap1 += Horas
                            .Item("10").Total += Resultado1(0)
                            .Item("EX10").Total += Resultado1(1)
                            ' Only the taxed share, Resultado1(2), goes into PGR1. The exempt
                            ' share collects in EX10 and later in EXEN.
                            .Item("PGR1").Total += Resultado1(2)
                            .Item("10").Exento += Resultado1(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            'HORAS EXTRAS TRIPLES (DOBLE EN EL SEPTIMO DIA) 
                            Horas = mTOTAL.HorasExtraActuales - Maximo
                            ' A captured 11.Cap1 replaces the computed excess hours.
                            If .Item("11").Cap1 <> 0 Then
                                Horas = .Item("11").Cap1
                            End If
                            Resultado3 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas)

                            .Item("11").Cap1 = Horas
                            .Item("11").Total += Resultado3(0)
                            .Item("PGR1").Total += Resultado3(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                        Else
                            Horas = mTOTAL.HorasExtraActuales
                            Resultado1 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, CInt(DobleSiete))
                            .Item("10").Cap1 += Horas
                            .Item("10").Total += Resultado1(0)
                            .Item("EX10").Total += Resultado1(1)
                            .Item("PGR1").Total += Resultado1(2)
                            .Item("10").Exento += Resultado1(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            ' With 18 hours or fewer, triples are paid only when hours were
                            ' captured in 11.Cap1.
                            If .Item("11").Cap1 <> 0 Then
                                Horas = .Item("11").Cap1
                                Resultado3 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas)
                                .Item("11").Cap1 = Horas
                                .Item("11").Total += Resultado3(0)
                                .Item("PGR1").Total += Resultado3(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                            End If
                        End If

                        'HORAS FESTIVO
                        If .Item("17").Cap2 <> 0 Then
                            Dias = mTOTAL.FestivoActual
                            Resultado2 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Dias, Resultado1(1), DobleSiete)
                            .Item("17").Total = .Item("17").Cap2
                            .Item("EX17").Total += Resultado2(1)
                            .Item("PGR1").Total += Resultado2(2)
                            .Item("17").Exento += Resultado2(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            Dias = mTOTAL.FestivoActual
                            Resultado2 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Dias, Resultado1(1), DobleSiete)

                            .Item("17").Cap1 += Dias
                            .Item("17").Total += Resultado2(0)
                            .Item("EX17").Total += Resultado2(1)
                            .Item("PGR1").Total += Resultado2(2)

                            .Item("17").Exento += Resultado2(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If

                        Dias = mTOTAL.DescansoActuales
                        ' Rest-day pay uses the DescansoActuales days with the same DobleSiete
                        ' multiplier for the cap.
                        Resultado3 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Dias, Resultado1(1) + Resultado2(1), DobleSiete)

                        .Item("18").Cap1 += Dias
                        .Item("18").Total += Resultado3(0)
                        .Item("EX18").Total += Resultado3(1)
                        .Item("PGR1").Total += Resultado3(2)

                        .Item("18").Exento += Resultado3(1)
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                    Else

                        ' In the truncated-week path, each helper is called twice: first with a
                        ' starting fourth argument, then with a figure taken from the first call.
                        ' Only the second call's results are posted to Cap1, Total, the EX entries
                        ' and PGR1.
                        If mTOTAL.HorasExtraAnteriores > Maximo Then
                            Horas = Maximo
                            Resultado1 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, CInt(DobleSiete))

                            MontoAnterior = Resultado1(0)
                            nExentos = Resultado1(1)
                            Monto = Resultado1(2)

                            Resultado1 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, nExentos, CInt(DobleSiete))

                            .Item("10").Cap1 += Horas
                            .Item("10").Total += Resultado1(0)
                            .Item("EX10").Total += Resultado1(1)
                            .Item("PGR1").Total += Resultado1(2)

                            Horas = mTOTAL.HorasExtraAnteriores - Maximo
                            Resultado3 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas)
                            MontoAnterior = Resultado3(0)
                            nExentos = Resultado3(1)
                            Monto = Resultado3(2)

                        Else
                            Horas = mTOTAL.HorasExtraAnteriores
                            Resultado1 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, CInt(DobleSiete))

                            MontoAnterior = Resultado1(0)
                            nExentos = Resultado1(1)
                            Monto = Resultado1(2)

                            Resultado1 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, nExentos, CInt(DobleSiete))

                            .Item("10").Cap1 += Horas
                            .Item("10").Total += Resultado1(0)
                            .Item("EX10").Total += Resultado1(1)
                            .Item("PGR1").Total += Resultado1(2)
                        End If

                        'HORAS FESTIVO
                        If .Item("17").Cap2 <> 0 Then
                            .Item("17").Total = .Item("17").Cap2
                        Else
                            Dias = mTOTAL.FestivoAnteriores
                            Resultado2 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Dias, Resultado1(1), DobleSiete)

                            MontoAnterior = Resultado2(0)
                            nExentos = Resultado2(1)
                            Monto = Resultado2(2)

                            Resultado2 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Dias, MontoAnterior, DobleSiete)

                            .Item("17").Cap1 += Dias
                            .Item("17").Total += Resultado2(0)
                            .Item("EX17").Total += Resultado2(1)
                            .Item("PGR1").Total += Resultado2(2)
                        End If
                        Dias = mTOTAL.DescansoAnteriores

                        Resultado3 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Dias, Resultado1(1) + Resultado2(1), DobleSiete)
                        MontoAnterior = Resultado3(0)
                        nExentos = Resultado3(1)
                        Monto = Resultado3(2)

                        Resultado3 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Dias, MontoAnterior, DobleSiete)

                        .Item("18").Cap1 += Dias
                        .Item("18").Total += Resultado3(0)
                        .Item("EX18").Total += Resultado3(1)
                        .Item("PGR1").Total += Resultado3(2)
                    End If


                    ' EXEN gains all three exempt totals. EX10 was cleared at the start, but EX17
                    ' and EX18 were not, so whatever they held beforehand is included.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total
                End With
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
            End Try
        End If

    End Function

    ''' <summary>
    ''' Triple pay is SueldoDiario/8 per hour times 3 and is fully taxed: slot 0 (total) and slot 2
    ''' (taxed) are equal, and slot 1 (exempt) stays 0. Zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal Horas As Double) As Double()


        Dim Salida(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Salida(0) = (.SueldoDiario / 8) * 3 * Horas
                    Salida(2) = Salida(0)
                    Salida(2) = Salida(0)
                End If
            End With

            ' If the catch runs, the function falls off the end and returns Nothing. The caller's
            ' indexing of the result then throws inside the caller's own Try.
            Return Salida

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double pay is SueldoDiario/8×2 per hour. At or below the minimum wage from
    ''' MOD_FUNCIONES.GetSalarioMinimo_, the whole amount is exempt and slot 2 stays 0. Above it,
    ''' half is exempt up to SalarioMinimo×5×nExentos and the rest is taxed. With a minimum of 100,
    ''' nExentos 1 and a total of 1800, half is 900, which exceeds the 500 cap, so 500 is exempt and
    ''' 1300 taxed.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal Horas As Double, _
                                                    ByVal MontoAnterior As Double, _
                                                    ByVal nExentos As Integer) As Double()


        Dim Salida(3) As Double
        Try
            With mTRABAJADOR

                With mPERIODO

                    If Horas > 0 Then
                        Dim SalarioMinimo As Double
                        SalarioMinimo = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' The fifth argument sets the cap size. Callers pass DobleSiete, so 2
                        ' raises the cap to 1000, and the 1800 example becomes 900 exempt and 900
                        ' taxed.
                        Dim MontoExento As Double = SalarioMinimo * 5 * nExentos
                        Salida(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas

                        If mTRABAJADOR.SueldoDiario <= SalarioMinimo Then
                            Salida(1) = Salida(0)
                        Else
                            If Salida(0) / 2 <= MontoExento Then
                                Salida(1) = Salida(0) / 2
                                Salida(2) = Salida(0) / 2
                            Else
                                Salida(1) = MontoExento
                                Salida(2) = Salida(0) - MontoExento
                            End If
                        End If
                    End If

                End With

            End With

            Return Salida

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest-day pay is twice SueldoDiario per day, split like double hours with the cap
    ''' SalarioMinimo×5×nExentos. One day at 400 with a minimum of 100 and nExentos 2 gives a total
    ''' of 800; half is 400, within the 1000 cap, so 400 is exempt and 400 taxed.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal Dias As Double, _
                                        ByVal MontoAnterior As Double, _
                                        ByVal nExentos As Double) As Double()

        Dim Salida(3) As Double
        Try
            With mTRABAJADOR

                With mPERIODO

                    If Dias > 0 Then
                        Dim SalarioMinimo As Double
                        SalarioMinimo = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        Dim MontoExento As Double = SalarioMinimo * 5 * nExentos
                        Salida(0) = mTRABAJADOR.SueldoDiario * 2 * Dias

                        If mTRABAJADOR.SueldoDiario <= SalarioMinimo Then
                            Salida(1) = Salida(0)
                        Else
                            If Salida(0) / 2 <= MontoExento Then
                                Salida(1) = Salida(0) / 2
                                Salida(2) = Salida(0) / 2
                            Else
                                Salida(1) = MontoExento
                                Salida(2) = Salida(0) - MontoExento
                            End If
                        End If
                    End If

                End With

            End With

            Return Salida

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holiday pay is twice SueldoDiario per day, split like rest days. The incoming nExentos value
    ''' is replaced by the day count rounded up.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal Dias As Double, _
                                     ByVal MontoAnterior As Double, _
                                     ByVal nExentos As Double) As Double()

        Dim Salida(3) As Double
        Try

            With mTRABAJADOR

                With mPERIODO

                    If Dias > 0 Then
                        Dim SalarioMinimo As Double
                        SalarioMinimo = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Rounds Dias up through Decimal truncation: 1.5 gives 2 and 2.0 stays 2,
                        ' so either gives a cap of SalarioMinimo×10.
                        nExentos = IIf((Dias - Math.Truncate(CDec(Dias)) > 0), Math.Truncate(CDec(Dias)) + 1, Math.Truncate(CDec(Dias)))
                        Dim MontoExento As Double = SalarioMinimo * 5 * nExentos
                        Salida(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                        If mTRABAJADOR.SueldoDiario <= SalarioMinimo Then
                            Salida(1) = Salida(0)
                        Else
                            If Salida(0) / 2 <= MontoExento Then
                                Salida(1) = Salida(0) / 2
                                Salida(2) = Salida(0) / 2
                            Else
                                Salida(1) = MontoExento
                                Salida(2) = Salida(0) - MontoExento
                            End If
                        End If
                    End If
                End With

            End With

            Return Salida

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
