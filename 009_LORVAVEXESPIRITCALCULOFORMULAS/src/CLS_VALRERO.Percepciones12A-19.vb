' Computes one worker's earning concepts for a payroll period, each method reading and rewriting
' entries of the concepts collection keyed by code strings. In most methods, Total comes either
' from captured values (Capturado with Cap1/Cap2) or from a formula using SueldoDiario, period
' days and day-count concepts, and is then split into Exento and Gravado so that Gravado is Total
' minus Exento. Several methods add to shared accumulator entries such as "PGR1", "EXEN" and
' "EX17", so calling one of them twice in the same pass counts its amount twice; "EX18" and "EX19"
' are assigned rather than added to. Exemption caps come from gPARAMS02, taking either UMA_Diario
' or SalarioMinimoDf per concept. Each method catches its own exceptions and shows a message box,
' so a failure partway leaves that concept's entries half updated while the caller can go on to
' the next concept.
Partial Public Class CLS_VALRERO
    Implements I_FORMULARIO

#Region "PERCEPCIONES"

#Region "BONOS"

    ''' <summary>
    ''' Takes Cap1 as Total only when captured; otherwise the Total already stored on "12A" is kept.
    ''' Either way it is added in full to the "PGR1" accumulator and is entirely taxable.
    ''' </summary>
    Public Function P_12A_BONOS_EJECT_2006(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Without a capture nothing resets Total here, so a value left from earlier
                ' processing still flows into PGR1 and Gravado.
                If .ITEM("12A").Capturado Then .ITEM("12A").Total = .ITEM("12A").Cap1
                .ITEM("PGR1").Total += .ITEM("12A").Total
                .ITEM("12A").Exento = 0
                .ITEM("12A").Gravado = .ITEM("12A").Total - .ITEM("12A").Exento
            End With
        Catch ex As Exception  ' v2.5.2.8 354 capturar excepcion
            MessageBox.Show("P_12A_BONOS_EJECT_2006 : " & ex.Message)
        End Try
    End Function
#End Region
#End Region

#Region "DIAS FESTIVOS Y DESCANSOS "

    ''' <summary>
    ''' Builds concept "13" from a per-day rate times a day count, choosing the rate by ClavePuesto
    ''' and TipoFactor; a captured Cap1 replaces the formula, and the result is wholly taxable.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        '.  VIGENTES  .  +  .   ACUMULADOS  .  +   PENDIENTES  + IRREGULARES   
                        Dim mTOTAL_DFV As Double = .ITEM("DVIG").Total + .ITEM("DVAC").Total + .ITEM("DPEND").Total + .ITEM("DIASC").Total
                        ' Sums nine absence-type day concepts; the total is only consulted in the
                        ' "XXXXX" branch, where any positive count drops the amount to zero.
                        Dim mINCAPACIDADES As Double
                        mINCAPACIDADES = .ITEM("DINCAP").Total
                        mINCAPACIDADES += .ITEM("DIASF").Total
                        mINCAPACIDADES += .ITEM("DIASJ").Total
                        mINCAPACIDADES += .ITEM("DIASM").Total
                        mINCAPACIDADES += .ITEM("DIAST").Total
                        mINCAPACIDADES += .ITEM("DIASP").Total
                        mINCAPACIDADES += .ITEM("DIASR").Total
                        mINCAPACIDADES += .ITEM("DIASS").Total
                        mINCAPACIDADES += .ITEM("DIASX").Total

                        Dim mTOTAL_GRATIFICACIONES As Double

                        ' A captured Cap1 is used as the amount and skips both rate branches, so
                        ' mTOTAL_GRATIFICACIONES stays unused on this path.
                        If .ITEM("13").Capturado Then
                            .ITEM("13").Total = .ITEM("13").Cap1
                        Else
                            If mTRABAJADOR.ClavePuesto.Trim = "XXXXX" Then
                                ' Spreads a fixed amount of 16 over the period days and multiplies
                                ' by the day total; for example, Dias = 15 and mTOTAL_DFV = 15
                                ' give 16 / 15 * 15 = 16, unless absence days are present, which
                                ' give 0.
                                mTOTAL_GRATIFICACIONES = (16 / mPERIODO.Dias)
                                mTOTAL_GRATIFICACIONES = IIf(mINCAPACIDADES > 0, 0, (mTOTAL_GRATIFICACIONES * mTOTAL_DFV))
                            ElseIf mTRABAJADOR.TipoFactor.Trim = "SA" AndAlso InStr("," & "00203,00204,00205,00402,00403,00404,00405,00406,00410,01306,01307,01308,02812,02813,02814,03101,03102,03103,04510,04511,04512,06002,06003,06004,06301,06302,06303,06614,06905,06906,06907,07607,07608,07609,07706,07707,07708,14201,14202,14203,14204,14801,14802,14803,01865,01864,01863,01866,01867,01868,01869,018610,018611,06641,2010,2011,2012,20203,20206,20207,01306,01307,01308,01401,01402,01403" & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                ' Reached only when TipoFactor is "SA" and the trimmed key,
                                ' wrapped in commas, matches a whole entry of the list. For
                                ' example, Dias = 30 and mTOTAL_DFV = 20 give 148.5 / 30 * 20 =
                                ' 99.
                                mTOTAL_GRATIFICACIONES = (148.5 / mPERIODO.Dias)
                                mTOTAL_GRATIFICACIONES *= mTOTAL_DFV
                            End If
                            ' When neither branch matches, the local is still 0, so Total is
                            ' overwritten with 0 rather than keeping any earlier value.
                            .ITEM("13").Total = mTOTAL_GRATIFICACIONES
                        End If
                        .ITEM("13").Exento = 0
                        .ITEM("13").Gravado = .ITEM("13").Total - .ITEM("13").Exento

                    End With
                End With
            End With
        Catch ex As Exception    ' v2.5.2.8 354 capturar excepcion
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Splits the two captured amounts: Cap1 is the taxable part and goes to PGR1, while Cap2 is
    ''' the exempt part and goes to EXEN. For example, Cap1 = 1000 and Cap2 = 200 give Total 1200,
    ''' PGR1 +1000, EXEN +200, Exento 200 and Gravado 1000.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mCAP1 As Double, mCAP2 As Double
                If .ITEM("14").Cap1 <> 0 Then mCAP1 = .ITEM("14").Cap1
                If .ITEM("14").Cap2 <> 0 Then mCAP2 = .ITEM("14").Cap2
                ' Zero captures leave both locals at their default 0, so Total becomes 0 and the
                ' accumulators gain nothing.
                .ITEM("14").Total = mCAP1 + mCAP2
                .ITEM("PGR1").Total += mCAP1
                .ITEM("EXEN").Total += mCAP2
                .ITEM("14").Exento = mCAP2
                .ITEM("14").Gravado = mCAP1
            End With
        Catch ex As Exception    ' v2.5.2.8 354 capturar excepcion
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 days at double SueldoDiario plus a fixed Cap2 amount, all taxable; unlike 12A,
    ''' nothing is added to PGR1. For example, Cap1 = 2, SueldoDiario = 300 and Cap2 = 50 give 2 *
    ''' 600 + 50 = 1250.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .ITEM("15").Capturado Then
                    If .ITEM("15").Cap1 <> 0 Then .ITEM("15").Total = .ITEM("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2) Else .ITEM("15").Total = 0
                Else
                    .ITEM("15").Total = .ITEM("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                ' Cap2 is added on both paths, after Total has been reassigned, so it is counted
                ' once per call.
                .ITEM("15").Total += .ITEM("15").Cap2
                .ITEM("15").Exento = 0
                .ITEM("15").Gravado = .ITEM("15").Total - .ITEM("15").Exento
            End With
        Catch ex As Exception    ' v2.5.2.8 354 capturar excepcion
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as 12A: a captured Cap1 replaces Total, the whole amount is added to PGR1 and
    ''' none of it is exempt.
    ''' </summary>
    Public Function P_15A_TRANSPORTE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .ITEM("15A").Capturado Then .ITEM("15A").Total = .ITEM("15A").Cap1
                .ITEM("PGR1").Total += .ITEM("15A").Total
                .ITEM("15A").Exento = 0
                .ITEM("15A").Gravado = .ITEM("15A").Total - .ITEM("15A").Exento
            End With
        Catch ex As Exception  ' v2.5.2.8 354 capturar excepcion
            MessageBox.Show("P_15A_TRANSPORTE : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When captured, Cap1 counts days at SueldoDiario, but a nonzero Cap2 is checked second and
    ''' replaces that with a fixed amount. When not captured, a flat amount chosen by ClavePuesto is
    ''' prorated over days worked, and any DIASF or DIASS days cancel it entirely.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mTOTAL_GRATIFICACIONES As Double


                        If .ITEM("16").Capturado Then
                            If .ITEM("16").Cap1 <> 0 Then mTOTAL_GRATIFICACIONES = .ITEM("16").Cap1 * (mTRABAJADOR.SueldoDiario)
                            If .ITEM("16").Cap2 <> 0 Then mTOTAL_GRATIFICACIONES = .ITEM("16").Cap2
                        Else
                            Dim mTOTAL_DIAS_MES As Double = mPERIODO.Dias
                            Dim mDIAS_TRABAJADOS As Double
                            ' Days worked are capped at the period length before DPEND is added,
                            ' so pending days can push the count past Dias. Negative results are
                            ' then floored at 0. For example, Dias = 30 with DVIG 28 and DPEND 2
                            ' gives 30.
                            mDIAS_TRABAJADOS = .ITEM("DVIG").Total + .ITEM("DVAC").Total + .ITEM("DIASC").Total
                            mDIAS_TRABAJADOS = IIf(mDIAS_TRABAJADOS > mTOTAL_DIAS_MES, mTOTAL_DIAS_MES, mDIAS_TRABAJADOS)
                            mDIAS_TRABAJADOS += mCONCEPTOS.ITEM("DPEND").Total
                            mDIAS_TRABAJADOS = IIf(mDIAS_TRABAJADOS < 0, 0, mDIAS_TRABAJADOS)
                            ' The key between commas matches only a whole listed code: "01861" is
                            ' not found in "018611," nor "1307" in "01307,".
                            Dim mPTO As String = "," & mTRABAJADOR.ClavePuesto.Trim & ","
                            ' The lists are tested in order without Else, so a key found in
                            ' several lists takes the rate of the last matching one. A key in no
                            ' list leaves the amount at 0.
                            If InStr("," & "00205,20207,00602,04509,00207,01308,01403,", mPTO.Trim) <> 0 Then
                                mTOTAL_GRATIFICACIONES = (250 / mPERIODO.Dias)
                                mTOTAL_GRATIFICACIONES *= mDIAS_TRABAJADOS
                            End If
                            If InStr("," & "01308,02814,06907,07609,07708,00205,00404,03103,04512,06004,06303,14203,14208,14803,01866,018611,2012,", mPTO.Trim) <> 0 Then
                                mTOTAL_GRATIFICACIONES = (250 / mPERIODO.Dias)
                                mTOTAL_GRATIFICACIONES *= mDIAS_TRABAJADOS
                            End If

                            ' For example, key "01307" with Dias = 30 and 30 days worked matches
                            ' this list and gets 500 / 30 * 30 = 500.
                            If InStr("," & "00204,20206,00604,02211,10101,01307,01402,", mPTO.Trim) <> 0 Then
                                mTOTAL_GRATIFICACIONES = (500 / mPERIODO.Dias)
                                mTOTAL_GRATIFICACIONES *= mDIAS_TRABAJADOS
                            End If
                            If InStr("," & "01307,02813,02212,06906,07608,07707,00204,00403,03102,04511,06003,06302,14202,14207,14802,01867,018610,10105,", mPTO.Trim) <> 0 Then
                                mTOTAL_GRATIFICACIONES = (500 / mPERIODO.Dias)
                                mTOTAL_GRATIFICACIONES *= mDIAS_TRABAJADOS
                            End If
                            ' This is the highest prorated rate. With Dias = 30 and 15 days
                            ' worked, a listed key gets 750 / 30 * 15 = 375.
                            If InStr("," & "20203,00206,00203,14314,01306,02812,06905,07607,07706,00203,00402,00406,00411,03101,04510,06002,06301,14201,14801,14204,01868,01869,06641,2010,01501,01502,01503,04701,19803,06701,06702,018614,018615,018616,018617,01501,01502,01503,01505,01506,01306,01401,", mPTO.Trim) <> 0 Then
                                mTOTAL_GRATIFICACIONES = (750 / mPERIODO.Dias)
                                mTOTAL_GRATIFICACIONES *= mDIAS_TRABAJADOS
                            End If

                            ' The test is on the sum of the two day concepts being nonzero, not on
                            ' each one, and it applies after every list has been checked.
                            If mCONCEPTOS.ITEM("DIASF").Total + mCONCEPTOS.ITEM("DIASS").Total <> 0 Then mTOTAL_GRATIFICACIONES = 0
                        End If
                        ' Total is always overwritten, so a capture with both Cap1 and Cap2 at
                        ' zero, or an unlisted key, stores 0.
                        mCONCEPTOS.ITEM("16").Total = mTOTAL_GRATIFICACIONES
                        .ITEM("16").Exento = 0
                        .ITEM("16").Gravado = .ITEM("16").Total - .ITEM("16").Exento

                    End With
                End With
            End With
        Catch ex As Exception   ' v2.5.2.8 354 capturar excepcion
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured Cap1 replaces Total; otherwise the existing Total stays. The amount is fully
    ''' taxable and, unlike 16B, is not added to PGR1.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .ITEM("16A").Capturado Then .ITEM("16A").Total = .ITEM("16A").Cap1
                .ITEM("16A").Exento = 0
                .ITEM("16A").Gravado = .ITEM("16A").Total - .ITEM("16A").Exento
            End With
        Catch ex As Exception        ' v2.5.2.8 354 capturar excepcion
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies Cap1 into Total whether or not the concept is marked captured, then adds it to PGR1
    ''' as fully taxable.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .ITEM("16B").Total = .ITEM("16B").Cap1
                .ITEM("PGR1").Total += .ITEM("16B").Total
                .ITEM("16B").Exento = 0
                .ITEM("16B").Gravado = .ITEM("16B").Total - .ITEM("16B").Exento
            End With
        Catch ex As Exception        ' v2.5.2.8 354 capturar excepcion
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-then-accumulate pattern as 12A, with the whole amount added to PGR1 as taxable.
    ''' </summary>
    Public Function P_16C_CAMAS_EXTRAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .ITEM("16C").Capturado Then .ITEM("16C").Total = .ITEM("16C").Cap1
                .ITEM("PGR1").Total += .ITEM("16C").Total
                .ITEM("16C").Exento = 0
                .ITEM("16C").Gravado = .ITEM("16C").Total - .ITEM("16C").Exento
            End With
        Catch ex As Exception  ' v2.5.2.8 354 capturar excepcion
            MessageBox.Show("P_16C_CAMAS_EXTRAS : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-then-accumulate pattern as 12A and 16C.
    ''' </summary>
    Public Function P_16D_TURNO_SENCILLO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .ITEM("16D").Capturado Then .ITEM("16D").Total = .ITEM("16D").Cap1
                .ITEM("PGR1").Total += .ITEM("16D").Total
                .ITEM("16D").Exento = 0
                .ITEM("16D").Gravado = .ITEM("16D").Total - .ITEM("16D").Exento
            End With
        Catch ex As Exception        ' v2.5.2.8 354 capturar excepcion
            MessageBox.Show("P_16D_TURNO_SENCILLO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 days at double SueldoDiario plus Cap2, and adds the whole amount to PGR1 before
    ''' the exemption is worked out. Half the total is exempt, capped at 5 times mUMA when Cap1 is
    ''' under 2 and at 10 times otherwise. For example, Cap1 = 1, SueldoDiario = 500 and mUMA = 80
    ''' give Total 1000; the half (500) exceeds the cap of 400, so Exento is 400 and Gravado is 600.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' AplicaUma must be exactly "SI" to use UMA_Diario; any other text selects
                    ' SalarioMinimoDf.
                    Dim mUMA As Double = IIf(.ITEM("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .ITEM("17").Total = (.ITEM("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .ITEM("17").Cap2 ' triple / doble + compensatorio
                    .ITEM("PGR1").Total += .ITEM("17").Total
                    .ITEM("17").Exento = 0
                    If .ITEM("17").Cap1 < 2 Then
                        If .ITEM("17").Total / 2 > mUMA * 5 Then
                            .ITEM("17").Exento = mUMA * 5
                        Else
                            .ITEM("17").Exento = .ITEM("17").Total / 2
                        End If
                    Else
                        If .ITEM("17").Total / 2 > mUMA * 10 Then
                            .ITEM("17").Exento = mUMA * 10
                        Else
                            .ITEM("17").Exento = .ITEM("17").Total / 2
                        End If
                    End If
                    ' EX17 is shared with 17A and 17B, so it accumulates the exempt parts of all
                    ' three concepts.
                    .ITEM("EX17").Total += .ITEM("17").Exento
                    .ITEM("17").Gravado = .ITEM("17").Total - .ITEM("17").Exento
                End With
            End With
        Catch ex As Exception ' v2.5.2.8 354 capturar excepcion
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 counts days at single SueldoDiario and also copies the day count into
    ''' "DFXV". The total is fully exempt when SueldoDiario is at or below mUMA; otherwise the
    ''' half-total rule with caps of 5 or 10 times mUMA applies, as in concept 17. The amount is not
    ''' added to PGR1.
    ''' </summary>
    Public Function P_17A_DESC_FECT_X_VAC_SDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' DESCANSO FECTIVOS POR DESCANCO EN VACACIPONES
        Try
            With mTRABAJADOR


                With mCONCEPTOS
                    ' A>   " DFXV              DESCANSO     FECT.    x    VAC-SDO"
                    Dim mUMA As Double = IIf(.ITEM("17A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Without a capture the stored Total is kept and DFXV is left untouched.
                    If .ITEM("17A").Capturado Then
                        .ITEM("17A").Total = .ITEM("17A").Cap1 * mTRABAJADOR.SueldoDiario
                        .ITEM("DFXV").Total = .ITEM("17A").Cap1
                    End If
                    .ITEM("17A").Exento = 0
                    .ITEM("17A").Gravado = 0
                    ' A zero Total leaves Exento and Gravado at 0 and adds nothing to EX17.
                    If .ITEM("17A").Total <> 0 Then
                        ' A worker earning no more than the reference daily value gets the whole
                        ' amount exempt, whatever the day count.
                        If mTRABAJADOR.SueldoDiario <= mUMA Then
                            .ITEM("17A").Exento = .ITEM("17A").Total
                            .ITEM("17A").Gravado = 0
                        Else
                            If .ITEM("17A").Cap1 < 2 Then
                                If .ITEM("17A").Total / 2 > mUMA * 5 Then
                                    .ITEM("17A").Exento = mUMA * 5
                                Else
                                    .ITEM("17A").Exento = .ITEM("17A").Total / 2
                                End If
                            Else
                                If .ITEM("17A").Total / 2 > mUMA * 10 Then
                                    .ITEM("17A").Exento = mUMA * 10
                                Else
                                    .ITEM("17A").Exento = .ITEM("17A").Total / 2
                                End If
                            End If
                            .ITEM("17A").Gravado = .ITEM("17A").Total - .ITEM("17A").Exento
                        End If
                        .ITEM("EX17").Total += .ITEM("17A").Exento
                    End If
                End With
            End With
        Catch ex As Exception
            ' v2.5.2.8 354 capturar excepcion
            MessageBox.Show("P_17A_DESC_FECT_X_VAC_SDO : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Like 17A, except that a captured Cap1 is taken as the amount itself rather than as days.
    ''' Because Cap1 also selects the tier, any captured amount of 2 or more uses the 10 times mUMA
    ''' cap; for example, Cap1 = 1500 with mUMA = 100 gives a half of 750, which is under the cap of
    ''' 1000, so Exento is 750.
    ''' </summary>
    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mUMA As Double = IIf(.ITEM("17B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If .ITEM("17B").Capturado Then .ITEM("17B").Total = .ITEM("17B").Cap1
                    .ITEM("17B").Exento = 0
                    .ITEM("17B").Gravado = 0
                    If .ITEM("17B").Total <> 0 Then
                        If mTRABAJADOR.SueldoDiario <= mUMA Then
                            .ITEM("17B").Exento = .ITEM("17B").Total
                            .ITEM("17B").Gravado = 0
                        Else
                            If .ITEM("17B").Cap1 < 2 Then
                                If .ITEM("17B").Total / 2 > mUMA * 5 Then
                                    .ITEM("17B").Exento = mUMA * 5
                                Else
                                    .ITEM("17B").Exento = .ITEM("17B").Total / 2
                                End If

                            Else
                                If .ITEM("17B").Total / 2 > mUMA * 10 Then
                                    .ITEM("17B").Exento = mUMA * 10
                                Else
                                    .ITEM("17B").Exento = .ITEM("17B").Total / 2
                                End If
                            End If
                            .ITEM("17B").Gravado = .ITEM("17B").Total - .ITEM("17B").Exento
                        End If
                        .ITEM("EX17").Total += .ITEM("17B").Exento
                    End If
                End With
            End With
        Catch ex As Exception          ' v2.5.2.8 354 capturar excepcion
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is always recomputed from Cap1 days at double SueldoDiario plus Cap2, with no capture
    ''' check, and it is not added to PGR1. There is no zero-Total guard, so a low SueldoDiario sets
    ''' Exento equal to Total even when Total is 0.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mUMA As Double = IIf(.ITEM("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .ITEM("18").Total = (.ITEM("18").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .ITEM("18").Cap2
                    .ITEM("18").Exento = 0
                    ' On this path Gravado is set to 0; otherwise it is derived after the capped
                    ' half-total exemption. For example, Cap1 = 3, SueldoDiario = 400, Cap2 = 0
                    ' and mUMA = 100 give Total 2400, a half of 1200 above the cap of 1000, so
                    ' Exento is 1000 and Gravado is 1400.
                    If mTRABAJADOR.SueldoDiario <= mUMA Then
                        .ITEM("18").Exento = .ITEM("18").Total
                        .ITEM("18").Gravado = 0
                    Else
                        If .ITEM("18").Cap1 < 2 Then
                            If .ITEM("18").Total / 2 > mUMA * 5 Then
                                .ITEM("18").Exento = mUMA * 5
                            Else
                                .ITEM("18").Exento = .ITEM("18").Total / 2
                            End If
                        Else
                            If .ITEM("18").Total / 2 > mUMA * 10 Then
                                .ITEM("18").Exento = mUMA * 10
                            Else
                                .ITEM("18").Exento = .ITEM("18").Total / 2

                            End If
                        End If
                        .ITEM("18").Gravado = .ITEM("18").Total - .ITEM("18").Exento
                    End If
                    ' Assigns rather than adds, so EX18 holds only this concept's exempt part from
                    ' the latest call.
                    .ITEM("EX18").Total = .ITEM("18").Exento
                End With
            End With
        Catch ex As Exception             ' v2.5.2.8 354 capturar excepcion
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices Sundays at SueldoDiario times PrimaDominical, exempting up to mUMA per Sunday
    ''' counted. Cap2 takes precedence and bypasses every exclusion, while the Cap1 path first
    ''' checks the exclusion lists and the rest days. For example, Cap1 = 1, SueldoDiario = 600,
    ''' PrimaDominical = 0.25 and mUMA = 108 give Total 150, so Exento and EX19 are 108 and Gravado
    ''' is 42.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' If Capturado is set but both Cap1 and Cap2 are zero, neither inner branch
                    ' runs and the stored values are left as they were.
                    If .ITEM("19").Cap1 <> 0 Or .ITEM("19").Cap2 <> 0 Or .ITEM("19").Capturado Then
                        If .ITEM("19").Cap2 <> 0 Then
                            .ITEM("19").Total = .ITEM("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ' Here the choice uses the Exento_UMA flag directly, unlike the
                            ' AplicaUma = "SI" text test used by concepts 17 to 18.
                            Dim mUMA As Double = IIf(.ITEM("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The exempt ceiling scales with the number of Sundays in Cap2, so two
                            ' Sundays allow twice mUMA.
                            If .ITEM("19").Total > mUMA * .ITEM("19").Cap2 Then
                                .ITEM("EX19").Total = mUMA * .ITEM("19").Cap2
                                .ITEM("19").Exento = mUMA * .ITEM("19").Cap2
                                .ITEM("19").Gravado = .ITEM("19").Total - .ITEM("19").Exento
                            Else
                                .ITEM("EX19").Total = .ITEM("19").Total
                                .ITEM("19").Exento = .ITEM("19").Total
                                .ITEM("19").Gravado = .ITEM("19").Total - .ITEM("19").Exento
                            End If
                        Else
                            If .ITEM("19").Cap1 <> 0 Then
                                ' The key is wrapped in commas, so it matches only a whole entry;
                                ' an entry at either end of a parameter list is found only if that
                                ' list itself starts and ends with a comma.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then .ITEM("19").Capturado = False : Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then .ITEM("19").Capturado = False : Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then .ITEM("19").Capturado = False : Exit Function
                                ' A worker whose rest day is Sunday is excluded like the lists
                                ' above: Capturado is cleared and the method exits before Total,
                                ' Exento, Gravado or EX19 are touched.
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then .ITEM("19").Capturado = False : Exit Function
                                .ITEM("19").Total = .ITEM("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                Dim mUMA As Double = IIf(.ITEM("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If .ITEM("19").Total > mUMA * .ITEM("19").Cap1 Then
                                    ' EX19 is assigned, not accumulated, so it mirrors this
                                    ' concept's Exento after each call.
                                    .ITEM("EX19").Total = mUMA * .ITEM("19").Cap1
                                    .ITEM("19").Exento = mUMA * .ITEM("19").Cap1
                                    .ITEM("19").Gravado = .ITEM("19").Total - .ITEM("19").Exento
                                Else
                                    .ITEM("EX19").Total = .ITEM("19").Total
                                    .ITEM("19").Exento = .ITEM("19").Total
                                    .ITEM("19").Gravado = .ITEM("19").Total - .ITEM("19").Exento
                                End If
                            End If

                        End If
                    End If
                End With
            End With
        Catch ex As Exception       ' v2.5.2.8 354 capturar excepcion
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function


#End Region
End Class
