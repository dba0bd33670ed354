' Computes, for one worker and period, the Total of the concept entries keyed "12A" through "19"
' in mCONCEPTOS and splits each into Exento and Gravado, with Gravado equal to Total minus Exento
' wherever both are set. Amounts come either from the captured values Cap1 and Cap2 or from the
' worker's SueldoDiario, the period's Dias, day counters already stored in other entries such as
' DVIG or DIASF, and limits held in gPARAMS02. Several methods also add into shared accumulator
' entries (PGR1, EXEN, EX17), so those totals depend on every method that touches them. p_18 and
' p_19 instead assign EX18 and EX19 outright. Each method catches any exception, shows it in a
' MessageBox prefixed with a label, and returns, so any entries it wrote before the failure keep
' their new values.
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT.CORE

Partial Public Class CLS_BRISATIX
    Implements I_FORMULARIO

    ''' <summary>
    ''' When 12A is not captured, Total keeps whatever value the entry already holds, and that value
    ''' is still added to PGR1. The whole Total is taxable.
    ''' </summary>
    Function P_12A_BONOS_EJECT_2006(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("12A").Capturado Then .Item("12A").Total = .Item("12A").Cap1
                .Item("PGR1").Total += .Item("12A").Total
                .Item("12A").Exento = 0.0
                .Item("12A").Gravado = .Item("12A").Total - .Item("12A").Exento
            End With
        Catch ex As Exception
            ' The exception is reported and swallowed, so the caller continues with whatever was
            ' written before the failure.
            MessageBox.Show("P_12A_BONOS_EJECT_2006 : " & ex.Message)
        End Try
    End Function

    Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mIMPORTE As Double
            ' The sum of these four day counters is the number of days that the per-day rate is
            ' multiplied by below.
            Dim lKILOMETROS As Double = mCONCEPTOS.Item("DVIG").Total _
                                     + mCONCEPTOS.Item("DVAC").Total _
                                     + mCONCEPTOS.Item("DPEND").Total _
                                     + mCONCEPTOS.Item("DIASC").Total
            ' lPROVISION sums a second group of day counters. It matters only for the "XXXXX"
            ' branch, where any positive sum cancels the amount.
            Dim lPROVISION As Double = mCONCEPTOS.Item("DINCAP").Total
            lPROVISION += mCONCEPTOS.Item("DIASF").Total
            lPROVISION += mCONCEPTOS.Item("DIASJ").Total
            lPROVISION += mCONCEPTOS.Item("DIASM").Total
            lPROVISION += mCONCEPTOS.Item("DIAST").Total
            lPROVISION += mCONCEPTOS.Item("DIASP").Total
            lPROVISION += mCONCEPTOS.Item("DIASR").Total
            lPROVISION += mCONCEPTOS.Item("DIASS").Total
            lPROVISION += mCONCEPTOS.Item("DIASX").Total
            ' Only the innermost With applies to leading-dot accesses, so .Item always refers to
            ' mCONCEPTOS, and worker and period fields are named explicitly.
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("13").Capturado Then
                            .Item("13").Total = .Item("13").Cap1
                        Else
                            ' mIMPORTE starts at 0 and is set only by the branches below, so a
                            ' worker who matches none of them gets a Total of 0 when 13 is not
                            ' captured.
                            If mTRABAJADOR.ClavePuesto.Trim = "XXXXX" Then
                                ' The fixed amount is spread over the period's days. For example,
                                ' with Dias 15 and 15 counted days, 16 / 15 * 15 = 16, but the
                                ' result is 0 whenever lPROVISION is above 0. Because this is
                                ' Double division, a Dias of 0 gives infinity or NaN rather than
                                ' an exception.
                                mIMPORTE = 16.0 / mPERIODO.Dias
                                mIMPORTE = IIf(lPROVISION > 0.0, 0, mIMPORTE * lKILOMETROS)
                            Else
                                If mTRABAJADOR.TipoFactor.Trim = "SA" Then
                                    ' The trimmed ClavePuesto, wrapped in commas, must appear as a
                                    ' whole entry in this list. InStr returns 0 when it is absent,
                                    ' which the If treats as False. Example: with Dias 15 and 10
                                    ' counted days, 148.5 / 15 * 10 = 99.
                                    If InStr(",00203,00204,00205,00402,00403,00404,00405,00406,00410,01306,01307,01308,02812,02813,02814,03101,03102,03103,04510,04511,04512,06002,06003,06004,06301,06302,06303,06614,06905,06906,06907,07607,07608,07609,07706,07707,07708,14201,14202,14203,14204,14801,14802,14803,01865,01864,01863,01866,01867,01868,01869,018610,018611,06641,2010,2011,2012,20203,20206,20207,01306,01307,01308,01401,01402,01403,", "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                        mIMPORTE = 148.5 / mPERIODO.Dias
                                        mIMPORTE = mIMPORTE * lKILOMETROS
                                    End If
                                End If
                            End If
                            .Item("13").Total = mIMPORTE
                        End If
                        ' The whole amount is taxable for this concept.
                        .Item("13").Exento = 0.0
                        .Item("13").Gravado = mCONCEPTOS.Item("13").Total - mCONCEPTOS.Item("13").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function

    Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lMSIORE As Double, lGRATIFICACION As Double
            With mCONCEPTOS
                ' Cap1 is the taxable part and Cap2 the exempt part. Total is their sum, Cap1 is
                ' added to PGR1 and Cap2 to EXEN. Example: Cap1 300 and Cap2 100 give Total 400,
                ' Gravado 300 and Exento 100.
                If .Item("14").Cap1 <> 0.0 Then lGRATIFICACION = .Item("14").Cap1
                If .Item("14").Cap2 <> 0.0 Then lMSIORE = .Item("14").Cap2
                .Item("14").Total = lGRATIFICACION + lMSIORE
                .Item("PGR1").Total += lGRATIFICACION
                .Item("EXEN").Total += lMSIORE
                .Item("14").Exento = lMSIORE
                .Item("14").Gravado = lGRATIFICACION
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Both branches give Cap1 times double the daily wage, because a Cap1 of 0 yields
                ' 0 either way. Cap2 is then added as a flat amount. Example: Cap1 2, SueldoDiario
                ' 300 and Cap2 50 give 2 * 600 + 50 = 1250.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0.0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2.0)
                    Else
                        .Item("15").Total = 0.0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2.0)
                End If
                .Item("15").Total += .Item("15").Cap2
                .Item("15").Exento = 0.0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This follows the same pattern as 12A: a captured Cap1 replaces Total, otherwise the stored
    ''' Total stays, and either value is added to PGR1 as fully taxable.
    ''' </summary>
    Function P_15A_TRANSPORTE(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("15A").Capturado Then .Item("15A").Total = .Item("15A").Cap1
                .Item("PGR1").Total += .Item("15A").Total
                .Item("15A").Exento = 0.0
                .Item("15A").Gravado = .Item("15A").Total - .Item("15A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_15A_TRANSPORTE : " & ex.Message)
        End Try
    End Function

    Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mIMPORTE As Double
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("16").Capturado Then
                            ' Both captured values are checked in turn, so a nonzero Cap2
                            ' overrides the day-based amount from Cap1. If both are 0, mIMPORTE
                            ' stays 0.
                            If .Item("16").Cap1 <> 0.0 Then mIMPORTE = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                            If .Item("16").Cap2 <> 0.0 Then mIMPORTE = .Item("16").Cap2
                        Else
                            Dim Dias As Double = mPERIODO.Dias
                            ' Counted days are capped at the period length before DPEND is added,
                            ' so DPEND can take the total past Dias. Example: with Dias 15, DVIG
                            ' 14 and DVAC 2, the first sum is capped at 15 and DPEND 1 makes 16.
                            ' Only then is a negative result clamped to 0.
                            Dim Dias_trabajados As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DIASC").Total
                            Dias_trabajados = IIf(Dias_trabajados > Dias, Dias, Dias_trabajados)
                            Dias_trabajados += mCONCEPTOS.Item("DPEND").Total
                            Dias_trabajados = IIf(Dias_trabajados < 0.0, 0, Dias_trabajados)
                            Dim mPUESTO As String = "," & mTRABAJADOR.ClavePuesto.Trim & ","
                            ' A code matches only as a full comma-delimited entry, since the
                            ' trimmed code between commas is searched in lists that start with
                            ' a comma and whose entries all end in a comma. The blocks run in sequence and each match
                            ' overwrites mIMPORTE, so a code in several lists gets the last
                            ' matching rate. For example, 01307 appears in both 500 lists and
                            ' 01306 in the 750 list.
                            If InStr(",00205,20207,00602,04509,00207,01308,01403,", mPUESTO.Trim) Then
                                mIMPORTE = 250.0 / mPERIODO.Dias
                                mIMPORTE = mIMPORTE * Dias_trabajados
                            End If
                            If InStr(",01308,02814,06907,07609,07708,00205,00404,03103,04512,06004,06303,14203,14208,14803,01866,018611,2012,", mPUESTO.Trim) Then
                                mIMPORTE = 250.0 / mPERIODO.Dias
                                mIMPORTE = mIMPORTE * Dias_trabajados
                            End If
                            If InStr(",00204,20206,00604,02211,10101,01307,01402,", mPUESTO.Trim) Then
                                mIMPORTE = 500.0 / mPERIODO.Dias
                                mIMPORTE = mIMPORTE * Dias_trabajados
                            End If
                            If InStr(",01307,02813,02212,06906,07608,07707,00204,00403,03102,04511,06003,06302,14202,14207,14802,01867,018610,10105,", mPUESTO.Trim) Then
                                mIMPORTE = 500.0 / mPERIODO.Dias
                                mIMPORTE = mIMPORTE * Dias_trabajados
                            End If
                            If InStr(",20203,00206,00203,14314,01306,02812,06905,07607,07706,00203,00402,00406,00411,03101,04510,06002,06301,14201,14801,14204,01868,01869,06641,2010,01501,01502,01503,04701,19803,06701,06702,018614,018615,018616,018617,01501,01502,01503,01505,01506,01306,01401,", mPUESTO.Trim) Then
                                mIMPORTE = 750.0 / mPERIODO.Dias
                                mIMPORTE = mIMPORTE * Dias_trabajados
                            End If
                            ' The highest rate applies to a single code. Because this is the last
                            ' block, it would win over any earlier list that also held that code.
                            If InStr(",14218,", mPUESTO.Trim) Then
                                mIMPORTE = 1000.0 / mPERIODO.Dias
                                mIMPORTE = mIMPORTE * Dias_trabajados
                            End If
                            ' Any nonzero DIASF, DIASS or DIASP cancels the computed amount,
                            ' whichever rate matched. This check applies only to the non-captured
                            ' path.
                            If .Item("DIASF").Total + .Item("DIASS").Total + .Item("DIASP").Total <> 0.0 Then mIMPORTE = 0.0
                        End If
                        ' Example: for a code in the 500 lists, with Dias 15 and 16 counted days,
                        ' Total is 500 / 15 * 16 = 533.33, all of it taxable.
                        .Item("16").Total = mIMPORTE
                        .Item("16").Exento = 0.0
                        .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the neighbouring 16B, 16C and 16D, this concept adds nothing to PGR1. It only copies
    ''' a captured Cap1 into Total and marks it fully taxable.
    ''' </summary>
    Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16A").Capturado Then .Item("16A").Total = .Item("16A").Cap1
                .Item("16A").Exento = 0.0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function

    Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Total is always taken from Cap1, whether or not the entry is flagged as
                ' captured, so a Cap1 of 0 clears any stored Total.
                .Item("16B").Total = .Item("16B").Cap1
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0.0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces Total, otherwise the stored Total stays. Either way the amount is
    ''' added to PGR1 as fully taxable.
    ''' </summary>
    Function P_16C_CAMAS_EXTRAS(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("16C").Capturado Then .Item("16C").Total = .Item("16C").Cap1
                .Item("PGR1").Total += .Item("16C").Total
                .Item("16C").Exento = 0.0
                .Item("16C").Gravado = .Item("16C").Total - .Item("16C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_16C_CAMAS_EXTRAS : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This follows the same capture-or-keep pattern as 16C. Total is added to PGR1 and treated as
    ''' fully taxable.
    ''' </summary>
    Function P_16D_TURNO_SENCILLO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("16D").Capturado Then .Item("16D").Total = .Item("16D").Cap1
                .Item("PGR1").Total += .Item("16D").Total
                .Item("16D").Exento = 0.0
                .Item("16D").Gravado = .Item("16D").Total - .Item("16D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_16D_TURNO_SENCILLO : " & ex.Message)
        End Try
    End Function

    Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim SUELDOMINIMO As Double
                With mCONCEPTOS
                    ' The exemption base is the UMA daily value only when AplicaUma is exactly
                    ' "SI". Any other text selects SalarioMinimoDf.
                    SUELDOMINIMO = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Cap1 days are paid at double the daily wage, and Cap2 is added as a flat
                    ' amount.
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2.0 + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total

                    .Item("17").Exento = 0.0
                    ' Half of Total is exempt, capped at 5 times the base when Cap1 is below 2 and
                    ' at 10 times otherwise. Example: SueldoDiario 400, Cap1 1 and a base of 100
                    ' give Total 800. Half is 400, under the cap of 500, so Exento is 400 and
                    ' Gravado 400. Unlike 17A and 17B, there is no full exemption for low wages
                    ' here.
                    If .Item("17").Cap1 < 2.0 Then
                        If (.Item("17").Total / 2.0) > SUELDOMINIMO * 5.0 Then
                            .Item("17").Exento = SUELDOMINIMO * 5.0
                        Else
                            .Item("17").Exento = .Item("17").Total / 2.0
                        End If
                    Else
                        If (.Item("17").Total / 2.0) > SUELDOMINIMO * 10.0 Then
                            .Item("17").Exento = SUELDOMINIMO * 10.0
                        Else
                            .Item("17").Exento = .Item("17").Total / 2.0
                        End If
                    End If
                    ' EX17 accumulates the exempt parts of 17, 17A and 17B together.
                    .Item("EX17").Total += .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    Function P_17A_DESC_FECT_X_VAC_SDO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim SUELDOMINIMO As Double
                Dim mTRAB = mTRABAJADOR
                SUELDOMINIMO = IIf(.Item("17A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' When captured, Cap1 is a day count. It is paid at the single daily wage and also
                ' stored as the DFXV total.
                If .Item("17A").Capturado Then
                    .Item("17A").Total = .Item("17A").Cap1 * mTRAB.SueldoDiario
                    .Item("DFXV").Total = .Item("17A").Cap1
                End If
                .Item("17A").Exento = 0.0
                .Item("17A").Gravado = 0.0
                ' With a zero Total, the method leaves both parts at 0 and returns before touching
                ' EX17.
                If .Item("17A").Total = 0 Then Exit Function
                ' A daily wage at or below the base makes the whole Total exempt. Above it, the
                ' same half-of-Total rule with a 5x or 10x cap as concept 17 applies.
                If mTRAB.SueldoDiario <= SUELDOMINIMO Then
                    .Item("17A").Exento = .Item("17A").Total
                    .Item("17A").Gravado = 0
                Else
                    If .Item("17A").Cap1 < 2.0 Then
                        If (.Item("17A").Total / 2.0) > SUELDOMINIMO * 5.0 Then
                            .Item("17A").Exento = SUELDOMINIMO * 5.0
                        Else
                            .Item("17A").Exento = .Item("17A").Total / 2.0
                        End If
                    Else
                        If (.Item("17A").Total / 2.0) > SUELDOMINIMO * 10.0 Then
                            .Item("17A").Exento = SUELDOMINIMO * 10.0
                        Else
                            .Item("17A").Exento = .Item("17A").Total / 2.0
                        End If
                    End If
                    .Item("17A").Gravado = .Item("17A").Total - .Item("17A").Exento
                End If
                .Item("EX17").Total += .Item("17A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("P_17A_DESC_FECT_X_VAC_SDO : " & ex.Message)
        End Try
    End Function

    Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim SUELDOMINIMO As Double
                With mCONCEPTOS
                    SUELDOMINIMO = IIf(.Item("17B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Here a captured Cap1 is taken directly as the amount, not multiplied by the
                    ' wage. The Cap1 < 2 test below still chooses between the 5x and 10x caps.
                    If .Item("17B").Capturado Then .Item("17B").Total = .Item("17B").Cap1
                    .Item("17B").Exento = 0.0
                    .Item("17B").Gravado = 0.0

                    ' A zero Total returns with Exento and Gravado at 0, and EX17 stays unchanged.
                    If .Item("17B").Total = 0 Then Exit Function
                    If mTRABAJADOR.SueldoDiario <= SUELDOMINIMO Then
                        .Item("17B").Exento = .Item("17B").Total
                        .Item("17B").Gravado = 0
                    Else
                        If .Item("17B").Cap1 < 2.0 Then
                            If (.Item("17B").Total / 2.0) > SUELDOMINIMO * 5.0 Then
                                .Item("17B").Exento = SUELDOMINIMO * 5.0
                            Else
                                .Item("17B").Exento = .Item("17B").Total / 2.0
                            End If
                        Else
                            If (.Item("17B").Total / 2.0) > SUELDOMINIMO * 10.0 Then
                                .Item("17B").Exento = SUELDOMINIMO * 10.0
                            Else
                                .Item("17B").Exento = .Item("17B").Total / 2.0
                            End If
                        End If
                        .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
                    End If
                    .Item("EX17").Total += .Item("17B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try
    End Function


    Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim SUELDOMINIMO As Double
                With mCONCEPTOS
                    SUELDOMINIMO = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' This uses the same double-wage plus Cap2 formula as concept 17, but it adds
                    ' nothing to PGR1.
                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2.0 + .Item("18").Cap2
                    .Item("18").Exento = 0.0
                    ' A wage at or below the base makes the whole Total exempt. Example:
                    ' SueldoDiario 90, a base of 100 and Cap1 1 give Total 180, all of it exempt.
                    If mTRABAJADOR.SueldoDiario <= SUELDOMINIMO Then
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = 0
                    Else
                        If .Item("18").Cap1 < 2.0 Then
                            If (.Item("18").Total / 2.0) > SUELDOMINIMO * 5.0 Then
                                .Item("18").Exento = SUELDOMINIMO * 5.0
                            Else
                                .Item("18").Exento = .Item("18").Total / 2.0
                            End If
                        Else
                            If (.Item("18").Total / 2.0) > SUELDOMINIMO * 10.0 Then
                                .Item("18").Exento = SUELDOMINIMO * 10.0
                            Else
                                .Item("18").Exento = .Item("18").Total / 2.0
                            End If
                        End If
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End If
                    ' EX18 is assigned, not accumulated, so it always mirrors only this concept's
                    ' exempt amount.
                    .Item("EX18").Total = .Item("18").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The entry is processed only when a value was captured or flagged. If the
                    ' flag is set but both Cap1 and Cap2 are 0, neither branch below runs and
                    ' nothing is written.
                    If .Item("19").Cap1 <> 0.0 Or .Item("19").Cap2 <> 0.0 Or .Item("19").Capturado Then
                        Dim SUELDOMINIMO As Double
                        ' A nonzero Cap2 takes precedence and skips the exclusion checks that
                        ' apply to Cap1. Total is the days times the daily wage times the
                        ' PrimaDominical factor.
                        If .Item("19").Cap2 <> 0.0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ' Exento_UMA is used as a truth value here, unlike the "SI" text test
                            ' used for the other concepts.
                            SUELDOMINIMO = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The exempt amount is capped at one base amount per day. Example:
                            ' Cap2 2, SueldoDiario 500, a factor of 0.25 and a base of 100 give
                            ' Total 250. That exceeds 200, so Exento and EX19 are 200 and Gravado
                            ' is 50.
                            If .Item("19").Total > SUELDOMINIMO * .Item("19").Cap2 Then
                                .Item("EX19").Total = SUELDOMINIMO * .Item("19").Cap2
                                .Item("19").Exento = SUELDOMINIMO * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0.0 Then
                            'Validaciones de pago prima dominical por no ser para todos los trabajadores'
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," + mTRABAJADOR.TipoTrabajador.Trim + ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," + mTRABAJADOR.ClaveDepartamento.Trim + ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," + mTRABAJADOR.ClavePuesto.Trim + ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' Workers whose rest day is Sunday in either Descanso slot are
                            ' excluded in the same way.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' After the exclusions pass, the formula and the per-day exemption cap
                            ' are the same as in the Cap2 branch, but with Cap1 as the day count.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            SUELDOMINIMO = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > SUELDOMINIMO * .Item("19").Cap1 Then
                                .Item("EX19").Total = SUELDOMINIMO * .Item("19").Cap1  'PRIMA DOMINICAL'
                                .Item("19").Exento = SUELDOMINIMO * .Item("19").Cap1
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

End Class
