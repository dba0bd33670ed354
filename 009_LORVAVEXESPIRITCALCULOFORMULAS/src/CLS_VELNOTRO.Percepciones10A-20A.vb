' Computes a group of payroll earnings for one worker and period. Each method works on concept
' items looked up by code in mCONCEPTOS: it reads the captured inputs Cap1, Cap2 and Capturado,
' sets Total, and splits Total into Exento and Gravado. Most methods also add Total into the PGR1
' item, and some add their exempt part into EX items. Exemption caps come from gPARAMS02, using
' either the daily UMA or the minimum wage as the daily unit. Call order matters: 10C reads the
' Exento already set on 10, 17 and 18; 20 reads DVAC; 20A reads DNOM and DPEND and writes into 21.
' Every method catches its own exceptions and shows them in a message box instead of passing them
' on.
Imports LORVAVEX.ESPIRIT.Justificaciones
Partial Public Class CLS_VELNOTRO
    Implements I_FORMULARIO
#Region "HORAS EXTRAS"
    ''' <summary>
    ''' Returns a five-slot array. Slot 0 is pay at double the daily wage for Dias days, slot 1 the
    ''' exempt part, slot 2 the taxed part, and slot 3 the exempt amount accumulated with AcumEx.
    ''' When Dias is zero or negative, every slot stays 0. On an exception the message is shown and
    ''' the function ends without a Return, so the caller gets Nothing.
    ''' </summary>
    Private Function SUB_FESTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double, nExentos As Double, AcumEx As Double, ExentoUMA As Boolean) As Double()
        Dim pResult(4) As Double
        Try
            Dim oTrabajador = mTRABAJADOR
            Dim mMontoExento As Double

            If Dias > 0 Then
                mMontoExento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) '83.53
                ' A partial day counts as a whole day for the cap: Dias 2.5 gives nExentos 3, and
                ' Dias 3 also gives 3. nExentos is ByVal, so the caller's variable is not changed.
                nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))

                ' The cap is five daily units per counted day; with a unit of 100 and nExentos 3
                ' it is 1500.
                Dim mMontoExcentoTotal As Double = mMontoExento * 5 * nExentos
                pResult(0) = oTrabajador.SueldoDiario * 2 * Dias
                ' This test always uses the minimum wage, whichever unit ExentoUMA picked for the
                ' cap. On this path the whole payment is exempt and slot 2 stays 0.
                If oTrabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    pResult(1) = pResult(0)
                    pResult(3) = pResult(0)
                Else
                    ' Otherwise half the payment is exempt, up to the cap. Example: daily wage
                    ' 500, Dias 1.5 and unit 100 give total 1500, nExentos 2 and cap 1000. Half is
                    ' 750, within the cap, so exempt and taxed are 750 each.
                    If pResult(0) / 2 <= mMontoExcentoTotal Then
                        pResult(1) = pResult(0) / 2
                        pResult(2) = pResult(0) / 2
                        pResult(3) = pResult(0) / 2
                    Else
                        pResult(1) = mMontoExcentoTotal
                        pResult(2) = pResult(0) - mMontoExcentoTotal
                        pResult(3) = mMontoExcentoTotal
                    End If
                End If
                ' Applies the cap to the earlier amount passed in AcumEx. Continuing the example
                ' with AcumEx 400: 400 + 750 exceeds 1000, so slot 1 becomes 600 and slot 3 is
                ' pinned to 1000. With AcumEx 1200, slot 1 is floored at 0.
                If AcumEx + pResult(3) > mMontoExcentoTotal Then
                    pResult(1) = mMontoExcentoTotal - AcumEx
                    If pResult(1) < 0 Then
                        pResult(1) = 0
                    End If
                    pResult(3) = mMontoExcentoTotal
                Else
                    pResult(3) = AcumEx + pResult(3)
                End If

            End If
            Return pResult
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    Public Function p_10A_HorasDobles(mTRABAJADOR As CLS_TRABAJADORc,
                                   mPERIODO As CLS_PERIODO,
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   mSALDOS As CLS_SALDOS_COLLECTION,
                                   mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                ' A captured entry replaces Total with the amount in Cap1. When not captured,
                ' Total keeps whatever value it already had, and that value is still added to PGR1
                ' and taxed in full.
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overridable, so a derived class can replace this rule. Unlike most methods here, it never
    ''' adds 10C's Total to PGR1.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR As CLS_TRABAJADORc,
                                      mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("10C").Capturado Then
                        ' Only a captured entry is computed. Cap1 is priced at a seventh of the
                        ' daily wage, doubled, so Cap1 3 with daily wage 700 gives 600. Exento and
                        ' Gravado are reset first, so a zero total ends with both at 0.
                        .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                        .Item("10C").Exento = 0
                        .Item("10C").Gravado = 0
                        Dim mMontoExento As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) '83.53
                        ' Unlike SUB_FESTIVO_, this cap is a flat five daily units and is not
                        ' multiplied by a day count.
                        Dim mMontoExcentoTotal As Double = mMontoExento * 5

                        If .Item("10C").Total <> 0 Then
                            ' A worker earning at or below the chosen daily unit gets the whole
                            ' amount exempt and skips the shared-cap check below.
                            If mTRABAJADOR.SueldoDiario <= mMontoExento Then
                                .Item("10C").Exento = .Item("10C").Total
                                .Item("10C").Gravado = 0
                            Else
                                If .Item("10C").Total / 2 <= mMontoExcentoTotal Then
                                    .Item("10C").Exento = .Item("10C").Total / 2
                                    .Item("10C").Gravado = .Item("10C").Total / 2
                                Else
                                    .Item("10C").Exento = mMontoExcentoTotal
                                    .Item("10C").Gravado = .Item("10C").Total - mMontoExcentoTotal
                                End If
                                Dim acum As Double
                                ' The exempt parts already set on 10, 17 and 18 count against the
                                ' same cap, so those must be computed before this method. Example:
                                ' unit 100, cap 500, total 600 gives exempt 300. With 350 already
                                ' used, 650 exceeds 500, so exempt drops to 150 and taxed becomes
                                ' 450.
                                acum = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                                If acum + .Item("10C").Exento > mMontoExcentoTotal Then
                                    .Item("10C").Exento = Math.Max(0, mMontoExcentoTotal - acum)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                End If

                            End If


                            ' The exempt amount is added with +=, so whatever EX10 and EXEN
                            ' already hold is kept and increased.
                            .Item("EX10").Total += .Item("10C").Exento
                            .Item("EXEN").Total += .Item("10C").Exento
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try

    End Function
    Public Function p_12_COMPENSACION_SALARIO_(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same rule as 10A: a captured Cap1 replaces Total, and whatever Total holds goes
                ' to PGR1, fully taxed.
                If .Item("12").Capturado Then
                    .Item("12").Total = .Item("12").Cap1
                End If
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function
    Public Function p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            mSALDOS As CLS_SALDOS_COLLECTION,
                                            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Total is replaced only when the entry is captured and Cap1 is nonzero, so a
                ' captured zero keeps the previous Total. The amount is fully taxed and, unlike 12
                ' and 13A, is not added to PGR1.
                If mCONCEPTOS.Item("13").Capturado Then
                    If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                        mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                    End If
                End If
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    Public Function p_13A_COMPENSACION_EJECUTIVA_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same rule as 10A and 12, applied to concept 13A.
                If .Item("13A").Capturado Then
                    .Item("13A").Total = .Item("13A").Cap1
                End If
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    Public Function p_14_COMPENSACION_RENTA_(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The test is on Cap1 being nonzero rather than on Capturado, so any nonzero Cap1
                ' sets Total whether or not the entry is flagged as captured.
                If .Item("14").Cap1 <> 0 Then
                    .Item("14").Total = .Item("14").Cap1
                End If
                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function
    Public Function p_15_TURNOS_DOBLES_(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured entry with Cap1 zero forces Total to 0. Both other paths price Cap1
                ' at double the daily wage; for example, Cap1 2 with daily wage 400 gives 1600.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If

                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                ' Cap2 is added as a direct amount on every path. With Cap2 50 the example total
                ' is 1650, all of it taxed.
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    Public Function p_16_DEVOLUCION_FONACOT_(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16").Capturado Then
                        ' Cap1 is tested as a Boolean, so any nonzero value counts and is priced
                        ' at the daily wage. Otherwise Cap2 is taken as the amount.
                        If .Item("16").Cap1 Then
                            .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("16").Total = .Item("16").Cap2
                        End If
                    End If
                    ' The whole amount is exempt and is not added to PGR1. When the entry is not
                    ' captured, the existing Total is used as it is.
                    .Item("16").Exento = .Item("16").Total
                    .Item("16").Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function
    Public Function p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16A").Capturado Then
                        ' Cap1 is priced at an eighth of the daily wage, doubled: Cap1 4 with
                        ' daily wage 400 gives 4 × 50 × 2 = 400.
                        .Item("16A").Total = .Item("16A").Cap1 * (mTRABAJADOR.SueldoDiario / 8) * 2
                    End If
                    ' Cap2 is added with += on every call, including when the entry is not
                    ' captured and Total keeps its earlier value.
                    .Item("16A").Total += .Item("16A").Cap2
                    .Item("PGR1").Total += .Item("16A").Total
                    .Item("16A").Exento = 0
                    .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function
    Public Function p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16B").Capturado Then
                    .Item("16B").Total = .Item("16B").Cap1
                End If
                ' A captured Cap1 sets the base amount and Cap2 is always added on top. The sum
                ' goes to PGR1, fully taxed.
                .Item("16B").Total += .Item("16B").Cap2
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function
    Public Function p_17B_FESTIVO_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Same rule as 16B: a captured Cap1 as the base plus Cap2, all of it taxed and
                    ' added to PGR1.
                    If .Item("17B").Capturado Then
                        .Item("17B").Total = .Item("17B").Cap1
                    End If
                    .Item("17B").Total += .Item("17B").Cap2
                    .Item("PGR1").Total += .Item("17B").Total
                    .Item("17B").Exento = 0
                    .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try

    End Function
    Public Function p_17_FESTIVOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mMontoExento As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) '83.53
                    ' Total is always recomputed, whether or not the entry is captured: Cap1 days
                    ' at double the daily wage plus the Cap2 amount.
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0
                    ' With fewer than two days, the exempt half is capped at five daily units;
                    ' with two or more days, at ten. Example with unit 100: Cap1 1 and daily wage
                    ' 500 give total 1000 and half 500, which is not above 500, so exempt is 500.
                    ' Cap1 3 gives 3000 and half 1500, above 1000, so exempt is 1000 and taxed
                    ' 2000.
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > mMontoExento * 5 Then
                            .Item("17").Exento = mMontoExento * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > mMontoExento * 10 Then
                            .Item("17").Exento = mMontoExento * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    ' EX17 is assigned, not accumulated, so it holds only this concept's exempt
                    ' amount. 10C later reads 17's Exento against its own cap.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    Public Function p_18_DESCANSOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mMontoExento As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) '83.53
                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total
                    .Item("18").Exento = 0
                    ' Same day-count split and caps as concept 17, writing to EX18 instead.
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > mMontoExento * 5 Then
                            .Item("18").Exento = mMontoExento * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > mMontoExento * 10 Then
                            .Item("18").Exento = mMontoExento * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
    Public Function p_19_PRIMA_DOMINICAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    ' Runs when either input is nonzero or the entry is flagged as captured. A
                    ' captured entry with both inputs zero changes nothing.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        ' Cap2 takes precedence over Cap1 and skips the exclusion checks below.
                        ' Total is days × daily wage × the PrimaDominical factor, and up to one
                        ' daily unit per day is exempt. Example: Cap2 2, daily wage 400 and factor
                        ' 0.25 give 200; with unit 100 the limit of 200 is not exceeded, so all
                        ' 200 is exempt.
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim mMontoExento As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) '83.53
                            If .Item("19").Total > mMontoExento * .Item("19").Cap2 Then
                                .Item("EX19").Total = mMontoExento * .Item("19").Cap2
                                .Item("19").Exento = mMontoExento * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        Else
                            If .Item("19").Cap1 <> 0 Then
                                ' Each exclusion list is a comma-separated string matched on "," &
                                ' key & ",". An entry is found only when the stored list has
                                ' commas around it, including before the first item and after the
                                ' last. InStr returning a nonzero position counts as a match.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                                    .Item("19").Capturado = False
                                    ' Any exclusion clears Capturado and jumps to sigue at the end
                                    ' of the function, leaving Total, Exento, Gravado and EX19 as
                                    ' they were.
                                    GoTo sigue
                                End If
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                                    .Item("19").Capturado = False
                                    GoTo sigue
                                End If
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                    .Item("19").Capturado = False
                                    GoTo sigue
                                End If
                                ' A worker whose first or second rest day is Sunday is excluded in
                                ' the same way.
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                    .Item("19").Capturado = False
                                    GoTo sigue
                                End If
                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                Dim mMontoExento As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) '83.53
                                ' Same cap as the Cap2 path, here one daily unit per Cap1 day.
                                If .Item("19").Total > mMontoExento * .Item("19").Cap1 Then
                                    .Item("EX19").Total = mMontoExento * .Item("19").Cap1
                                    .Item("19").Exento = mMontoExento * .Item("19").Cap1
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If

                            End If
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
' This is the target of the exclusion jumps. It sits after the Try block, so nothing runs after
' it.
sigue:

    End Function
    Public Function p_20_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Capturado Then
                        ' A captured nonzero Cap1 is a day count priced at the daily wage and
                        ' copied into DVAC.Cap1. A captured zero Cap1 makes Cap2 the amount.
                        If .Item("20").Cap1 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' Without capture, the day count comes from DVAC.Total and is written back
                        ' into Cap1. When DVAC.Total is 0 or less, Total keeps its previous value.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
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
    Public Function p_20A_VacacionesProporcionNom(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The month length comes from the period's start date, not its end date.
                    Dim dias_mes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim dtpercepcion As System.Data.DataRow()
                    Dim ndias As Double
                    Dim antiguedad As Integer
                    Dim CantDias As Integer
                    Dim porcentaje As Double
                    Dim i_Vac_Prop As Integer = 0
                    ' One extra day is added only when all of these hold: the start month has 31
                    ' days, the period category starts with Q, the period is flagged IsMesFin, the
                    ' worker type starts with C, and PagoConfianza is on. And (not AndAlso)
                    ' evaluates every test.
                    If dias_mes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                        i_Vac_Prop = 1
                    End If

                    ' Completed anniversaries are counted up to the period end. A start in
                    ' December and a period end the next January give 0, so antiguedad is 1.
                    antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' Looks up the row for this worker type and seniority year. Single quotes in
                    ' the type are doubled for the DataTable filter expression. When no row
                    ' matches, ndias stays 0 and the amounts below are 0.
                    dtpercepcion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & antiguedad & "'")
                    ndias = 0
                    If dtpercepcion.Length > 0 Then

                        CantDias = dtpercepcion(0).Item("dias_vacaciones")
                        porcentaje = dtpercepcion(0).Item("porcentaje_prima")

                        ' Yearly vacation days become a daily accrual factor. Dividing two
                        ' Integers with / yields a Double, so 12 days gives about 0.032877.
                        ndias = CantDias / 365
                    End If
                    ' The same factor is stored in 21's Cap1 and 21 is flagged as captured, so
                    ' code that reads 21 afterwards sees it as a captured input.
                    .Item("21").Cap1 = ndias
                    .Item("21").Capturado = True
                    .Item("20A").Cap1 = ndias
                    ' The accrual factor is multiplied by the days from DNOM and DPEND plus the
                    ' extra day, then by the daily wage. Example: factor 12/365, DNOM 15, DPEND 0,
                    ' extra day 1 and daily wage 365 give 12/365 × 16 × 365 = 192. The amount is
                    ' fully taxed and is not added to PGR1.
                    .Item("20A").Total = ndias * (.Item("DNOM").Total + .Item("DPEND").Total + i_Vac_Prop) * mTRABAJADOR.SueldoDiario
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try

    End Function
#End Region


End Class
