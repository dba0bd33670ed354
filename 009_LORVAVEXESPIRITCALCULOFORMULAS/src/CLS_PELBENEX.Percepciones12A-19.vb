' Computes a series of earnings concepts for one worker and one period. Each method reads captured
' inputs (Cap1, Cap2, Capturado) from the concept collection and writes that concept's Total,
' Exento and Gravado back into the same collection. Several methods also add into shared
' accumulator concepts such as PGR1, EXEN and EX17, so the collection carries state between calls,
' and running such a method twice for the same worker counts its amount twice; EX18 and EX19 are
' assigned rather than added. Exemption limits come from the global gPARAMS02 settings, using
' either UMA_Diario or SalarioMinimoDf as the daily base for each concept. Every method catches
' its own exceptions and shows the message in a MessageBox, so a failure leaves whatever values
' were already written and the caller carries on.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_PELBENEX
    Implements I_FORMULARIO

#Region "Percepciones"
    ''' <summary>
    ''' Uses the captured amount as the total when the concept is captured, and otherwise keeps the
    ''' Total already in the collection; it then adds that total to PGR1 and treats all of it as
    ''' taxable.
    ''' </summary>
    Public Function P_12A_BONOS_EJECT_2006(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("12A").Capturado Then
                    .Item("12A").Total = .Item("12A").Cap1
                End If
                ' The add to PGR1 happens even when 12A was not captured, so a Total left from
                ' earlier still counts toward the running sum.
                .Item("PGR1").Total += .Item("12A").Total
                .Item("12A").Exento = 0
                .Item("12A").Gravado = .Item("12A").Total - .Item("12A").Exento

            End With

        Catch ex As Exception
            ' The exception is shown and swallowed, so the caller sees no failure and any fields
            ' already written keep their values.
            MessageBox.Show("P_12A_BONOS_EJECT_2006 : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 13 either from the captured amount or, for certain position codes, as a fixed
    ''' amount per period prorated by paid days; unlike 12A it does not add into PGR1.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim DiasPagados As Double
                        Dim Incapacidades As Double
                        ' Paid days are the sum of the DVIG, DVAC, DPEND and DIASC totals with no
                        ' cap at the period length, so they can exceed mPERIODO.Dias.
                        DiasPagados = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total
                        ' Nine absence-type day counts are summed here; only the first position
                        ' branch below reads this sum, and any positive value there makes the
                        ' amount zero.
                        Incapacidades = mCONCEPTOS.Item("DINCAP").Total
                        Incapacidades += mCONCEPTOS.Item("DIASF").Total
                        Incapacidades += mCONCEPTOS.Item("DIASJ").Total
                        Incapacidades += mCONCEPTOS.Item("DIASM").Total
                        Incapacidades += mCONCEPTOS.Item("DIAST").Total
                        Incapacidades += mCONCEPTOS.Item("DIASP").Total
                        Incapacidades += mCONCEPTOS.Item("DIASR").Total
                        Incapacidades += mCONCEPTOS.Item("DIASS").Total
                        Incapacidades += mCONCEPTOS.Item("DIASX").Total

                        If mCONCEPTOS.Item("13").Capturado Then
                            mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                        Else
                            Dim Gratifica As Double
                            ' This branch is chosen by position code alone and takes precedence
                            ' over the TipoFactor test; if neither branch matches, Gratifica keeps
                            ' its default of zero and so does the total.
                            If mTRABAJADOR.ClavePuesto.Trim = "XXXXX" Then
                                Gratifica = 16 / mPERIODO.Dias
                                ' Example: with 15 period days and 15 paid days, 16 / 15 * 15
                                ' gives 16; with 10 paid days it gives about 10.67, and any
                                ' incapacity day makes it 0. A zero-day period makes the Double
                                ' division yield Infinity or NaN rather than throw.
                                Gratifica = CDbl(IIf(Incapacidades > 0, 0, Gratifica * DiasPagados))
                            ElseIf mTRABAJADOR.TipoFactor.Trim = "SA" Then
                                ' The position code is wrapped in commas and searched for in a
                                ' comma-bounded list, so only whole entries match; a code missing
                                ' from the list leaves Gratifica at zero even when the factor is
                                ' SA.
                                If InStr(",00203,00204,00205,00402,00403,00404,00405,00406,00410,01306,01307,01308,02812,02813,02814,03101,03102,03103,04510,04511,04512,06002,06003,06004,06301,06302,06303,06614,06905,06906,06907,07607,07608,07609,07706,07707,07708,14201,14202,14203,14204,14801,14802,14803,01865,01864,01863,01866,01867,01868,01869,018610,018611,06641,2010,2011,2012,20203,20206,20207,01306,01307,01308,01401,01402,01403,", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                    ' Example: 148.5 over a 15-day period with 10 paid days gives
                                    ' 9.9 * 10 = 99; absence days do not reduce the amount in this
                                    ' branch.
                                    Gratifica = 148.5 / mPERIODO.Dias
                                    Gratifica = Gratifica * DiasPagados
                                End If
                            End If
                            mCONCEPTOS.Item("13").Total = Gratifica
                        End If
                        ' Exento is forced to zero, so the whole amount is taxable.
                        mCONCEPTOS.Item("13").Exento = 0
                        mCONCEPTOS.Item("13").Gravado = mCONCEPTOS.Item("13").Total - mCONCEPTOS.Item("13").Exento
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Splits a captured retroactive payment into a taxable part from Cap1 and an exempt part from
    ''' Cap2, with no other formula; when nothing is captured, both parts are zero.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim Retroactivo, RetroactivoNG As Double
                If .Item("14").Cap1 <> 0 Then RetroactivoNG = .Item("14").Cap1
                If .Item("14").Cap2 <> 0 Then Retroactivo = .Item("14").Cap2

                ' Example: Cap1 = 300 and Cap2 = 200 give Total 500, Gravado 300 and Exento 200,
                ' while PGR1 grows by 300 and EXEN by 200.
                .Item("14").Total = RetroactivoNG + Retroactivo
                ' Only the taxable part goes into PGR1 and only the exempt part into EXEN, and
                ' both are running sums.
                .Item("PGR1").Total += RetroactivoNG
                .Item("EXEN").Total += Retroactivo
                .Item("14").Exento = Retroactivo
                .Item("14").Gravado = RetroactivoNG

            End With

        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Pays double turns as Cap1 turns at twice the daily wage, plus a flat extra amount from Cap2,
    ''' and all of it is taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Whether or not the concept is captured, the amount is Cap1 times twice
                ' SueldoDiario, so a Cap1 of zero yields zero in either branch.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                ' Example: Cap1 = 2 turns at a SueldoDiario of 300 gives 1200, and a Cap2 of 100
                ' brings Total to 1300.
                .Item("15").Total += .Item("15").Cap2
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Follows the same pattern as 12A: the captured amount or the existing Total is added to PGR1
    ''' and is fully taxable.
    ''' </summary>
    Public Function P_15A_TRANSPORTE(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Sets concept 16 from captured days or a captured amount, or otherwise from a fixed
    ''' per-period amount chosen by position list and prorated by paid days; it does not add into
    ''' PGR1.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim Comp As Double
                        ' When captured, Cap1 is a day count paid at SueldoDiario, and a nonzero
                        ' Cap2 replaces it as a flat amount; for example, Cap1 = 2 at 300 gives
                        ' 600, but Cap2 = 1000 makes it 1000.
                        If mCONCEPTOS.Item("16").Capturado Then
                            If mCONCEPTOS.Item("16").Cap1 <> 0 Then
                                Comp = mCONCEPTOS.Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                            End If
                            If mCONCEPTOS.Item("16").Cap2 <> 0 Then Comp = mCONCEPTOS.Item("16").Cap2
                        Else
                            Dim DiasPagados As Double
                            Dim DiasPeriodo As Double = mPERIODO.Dias
                            DiasPagados = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total
                            ' DVIG, DVAC and DIASC together are capped at the period length before
                            ' DPEND is added, so pending days can push the count past the period;
                            ' a negative result is then raised to zero.
                            DiasPagados = CDbl(IIf(DiasPagados > DiasPeriodo, DiasPeriodo, DiasPagados))
                            ' Example: in a 15-day period, 14 + 3 = 17 days are capped to 15, and
                            ' 2 pending days bring the count to 17.
                            DiasPagados += mCONCEPTOS.Item("DPEND").Total
                            DiasPagados = CDbl(IIf(DiasPagados < 0, 0, DiasPagados))
                            ' The code is looked up between commas, so it matches a whole list
                            ' entry only, and a blank code matches none.
                            Dim Factor1 As String = "," & mTRABAJADOR.ClavePuesto.Trim & ","

                            ' InStr returns a position, and any nonzero position counts as True,
                            ' so a match sets Comp; the lists are checked in order, and a later
                            ' matching list overwrites an earlier one, so the last match is the
                            ' one that stands.
                            If InStr(",00205,20207,00602,04509,00207,01308,01403,", Factor1.Trim) Then Comp = 250 / mPERIODO.Dias : Comp = Comp * DiasPagados
                            If InStr(",01308,02814,06907,07609,07708,00205,00404,03103,04512,06004,06303,14203,14208,14803,01866,018611,2012,", Factor1.Trim) Then Comp = 250 / mPERIODO.Dias : Comp = Comp * DiasPagados
                            ' Example: 500 over a 15-day period with 17 paid days gives about
                            ' 33.33 * 17 = 566.67.
                            If InStr(",00204,20206,00604,02211,10101,01307,01402,", Factor1.Trim) Then Comp = 500 / mPERIODO.Dias : Comp = Comp * DiasPagados
                            If InStr(",01307,02813,02212,06906,07608,07707,00204,00403,03102,04511,06003,06302,14202,14207,14802,01867,018610,10105,", Factor1.Trim) Then Comp = 500 / mPERIODO.Dias : Comp = Comp * DiasPagados
                            ' A code found in none of the lists leaves Comp at its default of
                            ' zero.
                            If InStr(",20203,00206,00203,14314,01306,02812,06905,07607,07706,00203,00402,00406,00411,03101,04510,06002,06301,14201,14801,14204,01868,01869,06641,2010,01501,01502,01503,04701,19803,06701,06702,018614,018615,018616,018617,01501,01502,01503,01505,01506,01306,01401,", Factor1.Trim) Then Comp = 750 / mPERIODO.Dias : Comp = Comp * DiasPagados
                            ' Any nonzero sum of DIASF and DIASS days cancels the whole amount,
                            ' whichever list matched; the captured branch has no such check.
                            If mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASS").Total <> 0 Then Comp = 0
                        End If
                        mCONCEPTOS.Item("16").Total = Comp
                        mCONCEPTOS.Item("16").Exento = 0
                        mCONCEPTOS.Item("16").Gravado = mCONCEPTOS.Item("16").Total - mCONCEPTOS.Item("16").Exento
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the captured amount or keeps the existing Total, treats it as fully taxable, and does
    ''' not touch PGR1.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("16A").Capturado Then
                    .Item("16A").Total = .Item("16A").Cap1
                End If
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Copies Cap1 into Total even when the concept is not flagged as captured, so a zero Cap1
    ''' clears any earlier Total before it is added to PGR1.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Follows the same pattern as 12A and 15A: the captured amount or the existing Total is added
    ''' to PGR1 and is fully taxable.
    ''' </summary>
    Public Function P_16C_CAMAS_EXTRAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Follows the same pattern as 16C, for concept 16D.
    ''' </summary>
    Public Function P_16D_TURNO_SENCILLO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Pays worked holidays at double the daily wage for each Cap1 day plus a flat Cap2 amount,
    ''' adds the total to PGR1, and exempts half of it up to a cap of 5 or 10 daily base amounts.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim VarSalarioMinimo As Double
                    ' The daily base is UMA_Diario when the concept's AplicaUma flag equals the
                    ' literal SI, and SalarioMinimoDf otherwise; 17A, 17B and 18 make the same
                    ' choice.
                    VarSalarioMinimo = CDbl(IIf(mCONCEPTOS.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0
                    ' Fewer than 2 days caps the exemption at 5 base days, and 2 or more caps it
                    ' at 10. Example: with base 100, SueldoDiario 300 and Cap1 1, Total is 600 and
                    ' half is 300, under the 500 cap, so Exento is 300 and Gravado 300; with
                    ' SueldoDiario 800, half is 800, which is capped to 500. Unlike 17A, 17B and
                    ' 18, there is no full exemption here for wages at or below the base.
                    If mCONCEPTOS.Item("17").Cap1 < 2 Then
                        If mCONCEPTOS.Item("17").Total / 2 > VarSalarioMinimo * 5 Then
                            .Item("17").Exento = VarSalarioMinimo * 5
                        Else
                            .Item("17").Exento = mCONCEPTOS.Item("17").Total / 2
                        End If
                    Else
                        If mCONCEPTOS.Item("17").Total / 2 > VarSalarioMinimo * 10 Then
                            .Item("17").Exento = VarSalarioMinimo * 10
                        Else
                            .Item("17").Exento = mCONCEPTOS.Item("17").Total / 2
                        End If
                    End If
                    ' EX17 also accumulates the exempt parts of 17A and 17B, so each call adds
                    ' once more to the same sum.
                    .Item("EX17").Total += .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Pays captured days at the single daily wage, records the day count in DFXV, and splits the
    ''' total into exempt and taxable parts using the same caps as 17.
    ''' </summary>
    Public Function P_17A_DESC_FECT_X_VAC_SDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    Dim VarSalarioMinimo As Double
                    Dim DiasFerVac As Double
                    VarSalarioMinimo = CDbl(IIf(mCONCEPTOS.Item("17A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    ' When not captured, Total keeps its prior value and DFXV is left unchanged,
                    ' but the exemption below still runs on that Total.
                    If mCONCEPTOS.Item("17A").Capturado Then
                        mCONCEPTOS.Item("17A").Total = mCONCEPTOS.Item("17A").Cap1 * mTRABAJADOR.SueldoDiario
                        DiasFerVac = mCONCEPTOS.Item("17A").Cap1
                        mCONCEPTOS.Item("DFXV").Total = DiasFerVac
                    End If

                    mCONCEPTOS.Item("17A").Exento = 0
                    mCONCEPTOS.Item("17A").Gravado = 0
                    If mCONCEPTOS.Item("17A").Total <> 0 Then
                        ' A worker earning at most the daily base gets the whole amount exempt;
                        ' for example, a SueldoDiario of 100 with a base of 100 makes a Total of
                        ' 200 fully exempt.
                        If .SueldoDiario <= VarSalarioMinimo Then
                            mCONCEPTOS.Item("17A").Exento = mCONCEPTOS.Item("17A").Total
                            mCONCEPTOS.Item("17A").Gravado = 0
                        Else
                            ' Cap1 is the day count here, so the 5-or-10 cap follows the number of
                            ' days.
                            If mCONCEPTOS.Item("17A").Cap1 < 2 Then
                                If mCONCEPTOS.Item("17A").Total / 2 > VarSalarioMinimo * 5 Then
                                    mCONCEPTOS.Item("17A").Exento = VarSalarioMinimo * 5
                                Else
                                    mCONCEPTOS.Item("17A").Exento = mCONCEPTOS.Item("17A").Total / 2
                                End If
                            Else
                                If mCONCEPTOS.Item("17A").Total / 2 > VarSalarioMinimo * 10 Then
                                    mCONCEPTOS.Item("17A").Exento = VarSalarioMinimo * 10
                                Else
                                    mCONCEPTOS.Item("17A").Exento = mCONCEPTOS.Item("17A").Total / 2
                                End If
                            End If
                            mCONCEPTOS.Item("17A").Gravado = mCONCEPTOS.Item("17A").Total - mCONCEPTOS.Item("17A").Exento
                        End If


                        ' Only a nonzero Total reaches EX17; a zero Total leaves both parts at
                        ' zero and the accumulator unchanged.
                        mCONCEPTOS.Item("EX17").Total += mCONCEPTOS.Item("17A").Exento
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("P_17A_DESC_FECT_X_VAC_SDO : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Treats Cap1 as a finished amount rather than a day count, and applies the same exemption
    ''' rules as 17A, adding the exempt part into EX17.
    ''' </summary>
    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim VarSalarioMinimo As Double
                    VarSalarioMinimo = CDbl(IIf(mCONCEPTOS.Item("17B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    If .Item("17B").Capturado Then .Item("17B").Total = .Item("17B").Cap1

                    .Item("17B").Exento = 0
                    .Item("17B").Gravado = 0
                    If .Item("17B").Total <> 0 Then
                        If mTRABAJADOR.SueldoDiario <= VarSalarioMinimo Then
                            .Item("17B").Exento = .Item("17B").Total
                            .Item("17B").Gravado = 0
                        Else
                            ' The 5-or-10 cap is chosen by Cap1, the same value taken as the
                            ' amount, so any Cap1 of 2 or more selects the 10-base cap.
                            If mCONCEPTOS.Item("17B").Cap1 < 2 Then
                                If mCONCEPTOS.Item("17B").Total / 2 > VarSalarioMinimo * 5 Then
                                    .Item("17B").Exento = VarSalarioMinimo * 5
                                Else
                                    .Item("17B").Exento = mCONCEPTOS.Item("17B").Total / 2
                                End If
                            Else
                                If mCONCEPTOS.Item("17B").Total / 2 > VarSalarioMinimo * 10 Then
                                    .Item("17B").Exento = VarSalarioMinimo * 10
                                Else
                                    .Item("17B").Exento = mCONCEPTOS.Item("17B").Total / 2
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
    ''' Pays worked rest days like concept 17, at double the daily wage per Cap1 day plus Cap2, with
    ''' full exemption at or below the daily base and otherwise half up to 5 or 10 base days; it
    ''' does not add into PGR1.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS


                    Dim VarSalarioMinimo As Double
                    VarSalarioMinimo = CDbl(IIf(mCONCEPTOS.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2
                    .Item("18").Exento = 0

                    ' Unlike 17A and 17B, this test runs even when Total is zero, which simply
                    ' gives zero exempt and zero taxable.
                    If mTRABAJADOR.SueldoDiario <= VarSalarioMinimo Then
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = 0
                    Else
                        If .Item("18").Cap1 < 2 Then
                            If mCONCEPTOS.Item("18").Total / 2 > VarSalarioMinimo * 5 Then
                                .Item("18").Exento = VarSalarioMinimo * 5
                            Else
                                .Item("18").Exento = mCONCEPTOS.Item("18").Total / 2
                            End If
                        Else
                            If mCONCEPTOS.Item("18").Total / 2 > VarSalarioMinimo * 10 Then
                                .Item("18").Exento = VarSalarioMinimo * 10
                            Else
                                .Item("18").Exento = mCONCEPTOS.Item("18").Total / 2
                            End If
                        End If


                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End If
                    ' EX18 is assigned rather than added, so it holds only this call's exempt part
                    ' and overwrites any earlier value.
                    .Item("EX18").Total = .Item("18").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the Sunday premium as a Sunday count from Cap2 or Cap1, times SueldoDiario, times
    ''' the PrimaDominical parameter, exempting up to one daily base per Sunday.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' Nothing is written unless a capture is nonzero or the concept is flagged as
                    ' captured; a captured concept with both counts at zero falls through both
                    ' branches and changes nothing.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then

                        ' A nonzero Cap2 takes priority over Cap1 and skips the exclusion checks
                        ' in the Cap1 branch.
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ' This concept chooses its base from the Exento_UMA flag rather than
                            ' from AplicaUma.
                            Dim Salario As Double = CDbl(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                            ' Example: SueldoDiario 400, PrimaDominical 0.25 and 2 Sundays give a
                            ' Total of 200; with a base of 80 the limit is 160, so Exento and EX19
                            ' become 160 and Gravado 40.
                            If .Item("19").Total > Salario * .Item("19").Cap2 Then
                                .Item("EX19").Total = Salario * .Item("19").Cap2
                                .Item("19").Exento = Salario * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' Each exclusion list comes from gPARAMS02 and is searched for the
                            ' code wrapped in commas, so entries must be comma-bounded, including
                            ' the first and last. A match clears Capturado and leaves the function
                            ' before Total, Exento, Gravado or EX19 are touched, so they keep
                            ' their earlier values.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then .Item("19").Capturado = False : Exit Function
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then .Item("19").Capturado = False : Exit Function
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then .Item("19").Capturado = False : Exit Function
                            ' A worker whose first or second rest day is the literal DOMINGO is
                            ' excluded in the same way.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : Exit Function
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim Salario As Double = CDbl(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                            ' As in the Cap2 branch, EX19 is assigned rather than added, so it
                            ' reflects only this concept's exempt amount.
                            If .Item("19").Total > Salario * .Item("19").Cap1 Then
                                .Item("EX19").Total = Salario * .Item("19").Cap1
                                .Item("19").Exento = Salario * .Item("19").Cap1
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
#End Region

End Class
End Namespace
