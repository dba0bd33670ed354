' Computes one payroll concept each (12A through 19) for a single worker and period. Each method
' reads one entry of the concept collection, using its Capturado flag and its Cap1 and Cap2
' inputs, and writes that entry's Total, Exento and Gravado. Several methods also add into shared
' accumulator entries (PGR1, EXEN, EX17) with +=, so the accumulated values depend on which
' methods ran and how many times. Exemption ceilings come from the gPARAMS02 daily UMA or
' minimum-wage amount, chosen per concept. Each method catches its own exceptions and shows them
' in a message box, which leaves any entries already written in place.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_SOLTANEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Concept 12A: a captured Cap1 replaces Total, otherwise the Total already in the entry is
    ''' kept; the result is added to PGR1 and is fully taxable. The extra collection parameters are
    ''' not read here.
    ''' </summary>
    Public Function P_12A_BONOS_EJECT_2006(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("12A").Capturado Then .Item("12A").Total = .Item("12A").Cap1
                ' Because this uses +=, running the method twice on the same collection counts 12A
                ' twice in PGR1.
                .Item("PGR1").Total += .Item("12A").Total

                .Item("12A").Exento = 0
                .Item("12A").Gravado = .Item("12A").Total - .Item("12A").Exento

            End With
        Catch ex As Exception
            ' The exception is only displayed, not rethrown, so the caller continues with whatever
            ' entries were changed before the failure.
            MessageBox.Show("P_12A_BONOS_EJECT_2006 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 13: a captured value wins; otherwise the amount is prorated over the period's days,
    ''' depending on the position key and the factor type.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' Qualifying days for the proration are the sum of the DVIG, DVAC, DPEND
                        ' and DIASC totals.
                        Dim DiasVacacionesDisfrutadas As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total

                        ' Sums incapacity and the other day-type totals (DIASF through DIASX). In
                        ' the "XXXXX" branch any positive sum cancels the payment, while the "SA"
                        ' branch ignores it.
                        Dim DiasFestivos As Double = .Item("DINCAP").Total
                        DiasFestivos += .Item("DIASF").Total
                        DiasFestivos += .Item("DIASJ").Total
                        DiasFestivos += .Item("DIASM").Total
                        DiasFestivos += .Item("DIAST").Total
                        DiasFestivos += .Item("DIASP").Total
                        DiasFestivos += .Item("DIASR").Total
                        DiasFestivos += .Item("DIASS").Total
                        DiasFestivos += .Item("DIASX").Total

                        If .Item("13").Capturado Then
                            .Item("13").Total = .Item("13").Cap1
                        Else
                            Dim Pro As Double = 0
                            ' Example: with 15 period days and 15 qualifying days, Pro = 16 / 15 ×
                            ' 15 = 16. If DiasFestivos were 1, the result would be 0.
                            If mTRABAJADOR.ClavePuesto.Trim = "XXXXX" Then
                                Pro = 16 / mPERIODO.Dias
                                Pro = IIf(DiasFestivos > 0, 0, Pro * DiasVacacionesDisfrutadas)
                            ElseIf mTRABAJADOR.TipoFactor.Trim = "SA" Then
                                ' Both the list and the key are wrapped in commas, so a key
                                ' matches only a whole entry and "0020" does not match "00203". A
                                ' match pays 148.5 / Dias per qualifying day, for example 148.5 /
                                ' 15 × 10 = 99.
                                If InStr("," & "00203,00204,00205,00402,00403,00404,00405,00406,00410,01306,01307,01308,02812,02813,02814,03101,03102,03103,04510,04511,04512,06002,06003,06004,06301,06302,06303,06614,06905,06906,06907,07607,07608,07609,07706,07707,07708,14201,14202,14203,14204,14801,14802,14803,01865,01864,01863,01866,01867,01868,01869,018610,018611,06641,2010,2011,2012,20203,20206,20207,01306,01307,01308,01401,01402,01403" & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                    Pro = 148.5 / mPERIODO.Dias
                                    Pro = Pro * DiasVacacionesDisfrutadas
                                End If

                            End If

                            ' Positions matching neither branch get a Total of 0, which replaces
                            ' any earlier value.
                            .Item("13").Total = Pro

                        End If

                        .Item("13").Exento = 0
                        .Item("13").Gravado = .Item("13").Total - .Item("13").Exento


                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 14 has no formula: Cap1 is taken as the taxable amount and Cap2 as the exempt
    ''' amount.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                Dim Gravable As Double
                Dim Exento As Double

                ' A zero capture leaves the local at its default of 0, so Total is simply Cap1 +
                ' Cap2, for example 1000 + 200 = 1200.
                If .Item("14").Cap1 <> 0 Then Gravable = .Item("14").Cap1
                If .Item("14").Cap2 <> 0 Then Exento = .Item("14").Cap2

                .Item("14").Total = Gravable + Exento

                ' Only the taxable part goes into PGR1; the exempt part is added to EXEN, so both
                ' accumulators grow on every call.
                .Item("PGR1").Total += Gravable
                .Item("EXEN").Total += Exento

                .Item("14").Exento = Exento
                .Item("14").Gravado = Gravable

            End With

        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 15: Cap1 is a count multiplied by twice the daily wage, then Cap2 is added as a flat
    ''' amount. Nothing is exempt and nothing is added to PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        ' Example: Cap1 = 2 and SueldoDiario = 300 give 2 × 600 = 1200; with Cap2
                        ' = 100, the Total becomes 1300.
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                ' Cap2 is added after either branch, including when the captured Cap1 is 0.
                .Item("15").Total += .Item("15").Cap2
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 15A follows the same pattern as 12A: capture-or-keep, added to PGR1, fully taxable.
    ''' </summary>
    Public Function P_15A_TRANSPORTE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("15A").Capturado Then .Item("15A").Total = .Item("15A").Cap1
                .Item("PGR1").Total += .Item("15A").Total

                .Item("15A").Exento = 0
                .Item("15A").Gravado = .Item("15A").Total - .Item("15A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("P_15A_TRANSPORTE : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 16 is either captured (days times daily wage, or a direct amount) or a fixed
    ''' per-period amount for listed positions. That amount is prorated by qualifying days and
    ''' cancelled by DIASF or DIASS days.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim Prov As Double
                        If .Item("16").Capturado Then
                            If .Item("16").Cap1 <> 0 Then Prov = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                            ' When both captures are non-zero, the Cap2 amount replaces the
                            ' Cap1-based figure.
                            If .Item("16").Cap2 <> 0 Then Prov = .Item("16").Cap2
                        Else
                            Dim Dias As Double = mPERIODO.Dias
                            ' Qualifying days are DVIG + DVAC + DIASC, capped at the period
                            ' length; DPEND is then added on top of the cap and the sum is floored
                            ' at 0. Example: in a 15-day period, 15 + 2 + 0 is capped to 15, and
                            ' DPEND 1 brings it to 16.
                            Dim Sdo As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DIASC").Total
                            Sdo = IIf(Sdo > Dias, Dias, Sdo)
                            Sdo += mCONCEPTOS.Item("DPEND").Total
                            Sdo = IIf(Sdo < 0, 0, Sdo)

                            ' Commas are placed on both sides so the key must be a whole entry
                            ' inside the list string.
                            Dim xPuestos As String = "," & mTRABAJADOR.ClavePuesto.Trim & ","
                            ' The five list checks run in sequence and each match overwrites Prov.
                            ' A key in several lists therefore gets the amount of the last
                            ' matching list (250, 250, 500, 500, then 750), and a position in no
                            ' list keeps 0.
                            If InStr("," & "00205,20207,00602,04509,00207,01308,01403,", xPuestos.Trim) Then
                                Prov = 250 / mPERIODO.Dias
                                Prov = Prov * Sdo
                            End If


                            If InStr("," & "01308,02814,06907,07609,07708,00205,00404,03103,04512,06004,06303,14203,14208,14803,01866,018611,2012,", xPuestos.Trim) Then
                                Prov = 250 / mPERIODO.Dias
                                Prov = Prov * Sdo
                            End If

                            If InStr("," & "00204,20206,00604,02211,10101,01307,01402,", xPuestos.Trim) Then
                                ' Example: with Sdo 16 and 15 period days, 500 / 15 × 16 ≈ 533.33.
                                Prov = 500 / mPERIODO.Dias
                                Prov = Prov * Sdo
                            End If

                            If InStr("," & "01307,02813,02212,06906,07608,07707,00204,00403,03102,04511,06003,06302,14202,14207,14802,01867,018610,10105,", xPuestos.Trim) Then
                                Prov = 500 / mPERIODO.Dias
                                Prov = Prov * Sdo
                            End If

                            If InStr("," & "2005,00213,20203,00206,00203,14314,01306,02812,06905,07607,07706,00203,00402,00406,00411,03101,04510,06002,06301,14201,14801,14204,01868,01869,06641,2010,01501,01502,01503,04701,19803,06701,06702,018614,018615,018616,018617,01501,01502,01503,01505,01506,01306,01401,", xPuestos.Trim) Then
                                Prov = 750 / mPERIODO.Dias
                                Prov = Prov * Sdo
                            End If


                            ' Any non-zero DIASF plus DIASS zeroes the computed amount. This check
                            ' applies only on the non-captured path.
                            If .Item("DIASF").Total + .Item("DIASS").Total <> 0 Then
                                Prov = 0
                            End If
                        End If
                        ' Unlike 12A or 15A, this concept is not added to PGR1.
                        .Item("16").Total = Prov
                        .Item("16").Exento = 0
                        .Item("16").Gravado = .Item("16").Total - .Item("16").Exento

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 16A: capture-or-keep and fully taxable, but unlike 12A it is not added to PGR1.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16A").Capturado Then .Item("16A").Total = .Item("16A").Cap1
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 16B copies Cap1 into Total whether or not Capturado is set, so any Total set earlier
    ''' is replaced before the addition to PGR1.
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
    ''' Concept 16C repeats the 12A pattern: capture-or-keep, added to PGR1, nothing exempt.
    ''' </summary>
    Public Function P_16C_CAMAS_EXTRAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("16C").Capturado Then .Item("16C").Total = .Item("16C").Cap1
                .Item("PGR1").Total += .Item("16C").Total

                .Item("16C").Exento = 0
                .Item("16C").Gravado = .Item("16C").Total - .Item("16C").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("P_16C_CAMAS_EXTRAS : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 16D repeats the same capture-or-keep, add-to-PGR1, fully taxable pattern.
    ''' </summary>
    Public Function P_16D_TURNO_SENCILLO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("16D").Capturado Then .Item("16D").Total = .Item("16D").Cap1
                .Item("PGR1").Total += .Item("16D").Total

                .Item("16D").Exento = 0
                .Item("16D").Gravado = .Item("16D").Total - .Item("16D").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("P_16D_TURNO_SENCILLO : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 17: Total is Cap1 days at double daily wage plus Cap2. Half of it is exempt, capped
    ''' at 5 times the reference daily amount when Cap1 is below 2, or 10 times otherwise.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim xSueldoTope As Double
                    ' The reference amount is UMA_Diario when AplicaUma is exactly "SI", otherwise
                    ' SalarioMinimoDf; 17A, 17B and 18 choose it the same way.
                    xSueldoTope = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    ' PGR1 receives the full Total, exempt part included, because the addition
                    ' happens before the exemption is worked out.
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0

                    ''''        ZONA EXENTA   ''''''
                    If .Item("17").Cap1 < 2 Then
                        ' Example with a reference of 100: Cap1 1 and daily wage 400 give Total
                        ' 800, and half (400) is under the 500 cap, so 400 is exempt. Cap1 3 gives
                        ' 2400, and half (1200) is over 1000, so 1000 is exempt and 1400 taxable.
                        If .Item("17").Total / 2 > xSueldoTope * 5 Then
                            .Item("17").Exento = xSueldoTope * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > xSueldoTope * 10 Then
                            .Item("17").Exento = xSueldoTope * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    ' EX17 accumulates with += and is shared with 17A and 17B, so it holds the
                    ' combined exemption of whichever of them ran.
                    .Item("EX17").Total += .Item("17").Exento

                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento


                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 17A: when captured, Total is Cap1 days at single daily wage. The exemption is full
    ''' for workers at or below the reference amount, otherwise the half-with-cap rule used by 17
    ''' applies.
    ''' </summary>
    Public Function P_17A_DESC_FECT_X_VAC_SDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim xSueldoTope As Double
                    xSueldoTope = IIf(.Item("17A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                    If .Item("17A").Capturado Then
                        .Item("17A").Total = .Item("17A").Cap1 * mTRABAJADOR.SueldoDiario
                        ' DFXV.Total is overwritten, not accumulated, with the captured day count;
                        ' when not captured, both 17A.Total and DFXV keep their earlier values.
                        .Item("DFXV").Total = .Item("17A").Cap1
                    End If

                    ' Both parts are reset first, so a zero Total leaves Exento and Gravado at 0
                    ' and adds nothing to EX17.
                    .Item("17A").Exento = 0
                    .Item("17A").Gravado = 0
                    If .Item("17A").Total <> 0 Then
                        ' Example: with a reference of 100 and a daily wage of 90, the whole Total
                        ' is exempt. With wage 400 and Cap1 1, Total is 400 and half (200) is
                        ' under 500, so 200 is exempt and 200 taxable.
                        If mTRABAJADOR.SueldoDiario <= xSueldoTope Then
                            .Item("17A").Exento = .Item("17A").Total
                            .Item("17A").Gravado = 0
                        Else
                            If .Item("17A").Cap1 < 2 Then
                                If .Item("17A").Total / 2 > xSueldoTope * 5 Then
                                    .Item("17A").Exento = xSueldoTope * 5
                                Else
                                    .Item("17A").Exento = .Item("17A").Total / 2
                                End If
                            Else
                                If .Item("17A").Total / 2 > xSueldoTope * 10 Then
                                    .Item("17A").Exento = xSueldoTope * 10
                                Else
                                    .Item("17A").Exento = .Item("17A").Total / 2
                                End If
                            End If
                            .Item("17A").Gravado = .Item("17A").Total - .Item("17A").Exento
                        End If
                        .Item("EX17").Total += .Item("17A").Exento

                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("P_17A_DESC_FECT_X_VAC_SDO : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 17B: the captured Cap1 is the Total itself, an amount rather than days, and the 17A
    ''' exemption rules then apply. The 5× or 10× cap is chosen by whether Cap1 is below 2.
    ''' </summary>
    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim xSueldoTope As Double
                    xSueldoTope = IIf(.Item("17B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                    If .Item("17B").Capturado Then
                        .Item("17B").Total = .Item("17B").Cap1
                    End If

                    .Item("17B").Exento = 0
                    .Item("17B").Gravado = 0
                    ' Nothing is added to PGR1 for 17B; only EX17 receives the exempt part.
                    If .Item("17B").Total <> 0 Then
                        If mTRABAJADOR.SueldoDiario <= xSueldoTope Then
                            .Item("17B").Exento = .Item("17B").Total
                            .Item("17B").Gravado = 0
                        Else
                            If .Item("17B").Cap1 < 2 Then
                                If .Item("17B").Total / 2 > xSueldoTope * 5 Then
                                    .Item("17B").Exento = xSueldoTope * 5
                                Else
                                    .Item("17B").Exento = .Item("17B").Total / 2
                                End If
                            Else
                                If .Item("17B").Total / 2 > xSueldoTope * 10 Then
                                    .Item("17B").Exento = xSueldoTope * 10
                                Else
                                    .Item("17B").Exento = .Item("17B").Total / 2
                                End If
                            End If
                            .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
                        End If
                        .Item("EX17").Total += .Item("17B").Exento

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 18 uses the same double-wage formula as 17, gives full exemption at or below the
    ''' reference amount, and otherwise applies the half-with-cap rule. It is not added to PGR1.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim xSueldoTope As Double
                    xSueldoTope = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                    .Item("18").Exento = 0
                    If mTRABAJADOR.SueldoDiario <= xSueldoTope Then
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = 0
                    Else

                        ''''        ZONA EXENTA   ''''''
                        If .Item("18").Cap1 < 2 Then
                            If .Item("18").Total / 2 > xSueldoTope * 5 Then
                                .Item("18").Exento = xSueldoTope * 5
                            Else
                                .Item("18").Exento = .Item("18").Total / 2
                            End If
                        Else
                            If .Item("18").Total / 2 > xSueldoTope * 10 Then
                                .Item("18").Exento = xSueldoTope * 10
                            Else
                                .Item("18").Exento = .Item("18").Total / 2
                            End If
                        End If

                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End If
                    ' EX18 is assigned rather than accumulated, so after this line it holds only
                    ' this computation's exempt part.
                    .Item("EX18").Total = .Item("18").Exento


                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 19 does nothing when Cap1 and Cap2 are both 0 and the entry is not captured. A
    ''' non-zero Cap2 takes precedence over Cap1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then

                        Dim xSueldoTope As Double
                        If .Item("19").Cap2 <> 0 Then
                            ' Total is the count times daily wage times the PrimaDominical factor.
                            ' This Cap2 branch skips the exclusion checks of the Cap1 branch.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ' Exento_UMA is used as a flag here, not the "SI" text of the other
                            ' concepts; true selects UMA_Diario.
                            xSueldoTope = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            'si la prima es mayor a lo que exenta la transfiere a gravable
                            If .Item("19").Total > xSueldoTope * .Item("19").Cap2 Then
                                ' The exemption is capped at the reference amount per counted day,
                                ' and EX19 is assigned, not accumulated.
                                .Item("EX19").Total = xSueldoTope * .Item("19").Cap2
                                .Item("19").Exento = xSueldoTope * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' The exclusion lists in gPARAMS02 are searched for the comma-wrapped
                            ' key, so an entry matches only when commas surround it in the
                            ' parameter string, including the first and last entries.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then .Item("19").Capturado = False : GoTo l0
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then .Item("19").Capturado = False : GoTo l0
                            ' Any exclusion clears Capturado and jumps to l0, leaving Total,
                            ' Exento, Gravado and EX19 with the values they had before.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then .Item("19").Capturado = False : GoTo l0
                            'Si para el trabajador el Descanso es DOMINGO y trabaja en Domingo no se le paga doble
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : GoTo l0

                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            xSueldoTope = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            'si la prima es mayor a lo que exenta la transfiere a gravable
                            If .Item("19").Total > xSueldoTope * .Item("19").Cap1 Then
                                ' Example: reference 100, Cap1 2, wage 1000 and factor 0.25 give a
                                ' Total of 500, which exceeds 200, so 200 is exempt and 300
                                ' taxable. With wage 300, the Total of 150 is fully exempt.
                                .Item("EX19").Total = xSueldoTope * .Item("19").Cap1
                                .Item("19").Exento = xSueldoTope * .Item("19").Cap1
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
' Target of the exclusion jumps; reaching it ends the method with no further changes.
l0:
    End Function

End Class
