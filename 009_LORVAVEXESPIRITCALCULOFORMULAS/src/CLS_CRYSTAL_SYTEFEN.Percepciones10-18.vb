' Works out the pay for overtime, fixed overtime, double shifts and worked holidays or rest days,
' and splits each amount into an exempt part and a taxed part stored on the matching concept in
' the concepts collection. p_10_HORAS_EXTRAS_ first merges consecutive time entries into one
' record per week. For each week that is not marked truncated, it calls the double, triple,
' holiday, rest-day and fixed-hour helpers in a fixed order. The helpers return arrays of total,
' exempt, taxed and running-exempt amounts, and one weekly exemption budget is used up across
' those concepts in that order. The p_15, p_17 and p_18 methods work from captured quantities
' alone, and each failure is shown in a message box instead of being raised.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Espirit_INVERT.BdProcess
Imports MinetraLogic

Partial Public Class CLS_CRYSTAL_SYTEFEN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Declared without a return type, so it returns Object and always ends with Nothing; its
    ''' results are written into mCONCEPTOS. It needs the concept keys 10, EX10, 11, 17, EX17, 18,
    ''' EX18, 10C and EXEN to exist in mCONCEPTOS.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)


        ' With no time entries it leaves every concept untouched, including the totals that are
        ' otherwise cleared below.
        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If

        Try
            Dim mTIEMPOS As CLS_TIEMPoEXTRA
            Dim mTIEMPOSs As CLS_TIEMPoEXTRA
            Dim mSemanaAnterior As Integer

            With mPERIODO
                With mCONCEPTOS

                    'primera._10_
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0

                    Dim mTotalDiasAcumulados As Double = 0
                    Dim mTotalTiempos As New CLS_TIEMPoEXTRA_COLLECTION
                    Dim nAx As Integer = 0
                    ' Entries are merged into one record per week by summing every counter into
                    ' it, and IsSemanaTrunca is ORed in. The merge only works when entries of the
                    ' same week arrive one after another, because a week is only looked up again
                    ' when it matches the previous entry.
                    For Each mTIEMPOS In mCONCEPTOSHrs
                        ' After the loop nAx holds the count of raw entries across all weeks, not
                        ' the number of weeks.
                        nAx += 1
                        If mTIEMPOS.Semana <> mSemanaAnterior Then
                            mTIEMPOSs = New CLS_TIEMPoEXTRA
                            mTIEMPOSs.ClaveConcepto = mTIEMPOS.Semana.ToString()
                        Else
                            ' A repeat of the previous week reuses the record already stored under
                            ' that week's number as its key, so the sums below go into it.
                            mTIEMPOSs = mTotalTiempos.Item(mTIEMPOS.Semana.ToString())
                        End If

                        mTIEMPOSs.DescansoActuales = mTIEMPOSs.DescansoActuales + mTIEMPOS.DescansoActuales
                        mTIEMPOSs.DescansoAnteriores = mTIEMPOSs.DescansoAnteriores + mTIEMPOS.DescansoAnteriores
                        mTIEMPOSs.DescansoTotal = mTIEMPOSs.DescansoTotal + mTIEMPOS.DescansoTotal

                        mTIEMPOSs.FestivoActual = mTIEMPOSs.FestivoActual + mTIEMPOS.FestivoActual
                        mTIEMPOSs.FestivoAnteriores = mTIEMPOSs.FestivoAnteriores + mTIEMPOS.FestivoAnteriores
                        mTIEMPOSs.FestivoTotal = mTIEMPOSs.FestivoTotal + mTIEMPOS.FestivoTotal

                        mTIEMPOSs.HorasExtraActuales = mTIEMPOSs.HorasExtraActuales + mTIEMPOS.HorasExtraActuales
                        mTIEMPOSs.HorasExtraAnteriores = mTIEMPOSs.HorasExtraAnteriores + mTIEMPOS.HorasExtraAnteriores
                        mTIEMPOSs.HorasExtraTotales = mTIEMPOSs.HorasExtraTotales + mTIEMPOS.HorasExtraTotales

                        mTIEMPOSs.HorasExtra_fijas = mTIEMPOSs.HorasExtra_fijas + mTIEMPOS.HorasExtra_fijas
                        mTIEMPOSs.IsSemanaTrunca = mTIEMPOSs.IsSemanaTrunca Or mTIEMPOS.IsSemanaTrunca

                        mTIEMPOSs.ClavePeriodo = mTIEMPOS.ClavePeriodo
                        mTIEMPOSs.Semana = mTIEMPOS.Semana
                        ' The record is added only when it was created for a new week; a reused
                        ' record is already in the collection.
                        If mTIEMPOS.Semana <> mSemanaAnterior Then mTotalTiempos.Add(mTIEMPOSs)
                        mSemanaAnterior = mTIEMPOS.Semana
                    Next

                    '/********************************
                    mSemanaAnterior = 0

                    Dim mDias As Integer
                    ' The daily base is the UMA when concept 10 is flagged Exento_UMA, otherwise
                    ' the minimum wage.
                    Dim mUmaDiario As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim mMontoUma As Double

                    For Each mTIEMPOS In mTotalTiempos
                        '20AGO2014 SE MODIFICA PARA CONSIDERAR EXCEDENTES CUANDO LA CAT SEA MAYOR A Q
                        mDias = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        ' mMontoUma is the exemption budget for one week, shared in turn by
                        ' concepts 10, 17, 18 and 10C. For example, with a daily base of 100, a
                        ' category starting with Q gives 100 × 10 = 1000, and any other category
                        ' gives 100 × 5 = 500.
                        mMontoUma = mUmaDiario * mDias


                        ' The running exempt sum passed to the helpers starts over whenever the
                        ' week changes.
                        If mTIEMPOS.Semana <> mSemanaAnterior Then
                            mTotalDiasAcumulados = 0
                        End If
                        ' Every helper receives the same entry count. SUB_DESCANSO_ multiplies its
                        ' limit by it, while SUB_FESTIVO_ replaces it with its own rounded-up day
                        ' count.
                        Dim mNumExentos As Double = nAx

                        Dim mLimiteHrExtra As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)

                        ' The week's current overtime hours are split at the limit of 9, or 18 for
                        ' a Q category. For example, 12 hours with a limit of 9 gives 9 double
                        ' hours here and 3 triple hours on the next line; 6 hours gives 6 double
                        ' hours and 0 triple hours.
                        mTIEMPOS.HorasExtraDobles = mTIEMPOS.HorasExtraDobles + IIf(mTIEMPOS.HorasExtraActuales >= mLimiteHrExtra, mLimiteHrExtra, mTIEMPOS.HorasExtraActuales)
                        mTIEMPOS.HorasExtraTriples = mTIEMPOS.HorasExtraTriples + IIf(mTIEMPOS.HorasExtraActuales >= mLimiteHrExtra, mTIEMPOS.HorasExtraActuales - mLimiteHrExtra, 0)

                        ' A truncated week still has its hours split above, but it gets no amounts
                        ' and does not update mSemanaAnterior.
                        If mTIEMPOS.IsSemanaTrunca = False Then
                            Dim mCalculo5() As Double
                            ' Each helper returns index 0 as the gross amount, 1 as the exempt
                            ' amount, 2 as the taxed amount and 3 as the running exempt sum. Index
                            ' 3 is added to mTotalDiasAcumulados so that the next helper sees the
                            ' exemption already granted this week.
                            mCalculo5 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mTIEMPOS.HorasExtraDobles, 0, mNumExentos, mTotalDiasAcumulados, .Item("10").Exento_UMA)
                            .Item("10").Cap1 = .Item("10").Cap1 + mTIEMPOS.HorasExtraDobles
                            .Item("10").Total = .Item("10").Total + mCalculo5(0)

                            mTotalDiasAcumulados = mTotalDiasAcumulados + mCalculo5(3)

                            Dim mLimite As Double = mCalculo5(1)
                            ' When the helper's exempt amount covers the remaining budget, only
                            ' the budget is exempted and the budget drops to zero. Otherwise the
                            ' whole exempt amount is taken and subtracted from the budget. For
                            ' example, with a budget of 500 and an exempt amount of 450, 450 is
                            ' exempted and 50 is left for the holiday step.
                            If mLimite >= mMontoUma Then
                                .Item("EX10").Total = .Item("EX10").Total + mMontoUma
                                .Item("10").Exento = .Item("10").Exento + mMontoUma
                                ' Gravado is recomputed from the running Total and Exento of the
                                ' concept, so it reflects every week processed so far.
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                mMontoUma = 0
                            Else
                                .Item("EX10").Total = .Item("EX10").Total + mCalculo5(1)
                                .Item("10").Exento = .Item("10").Exento + mCalculo5(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                mMontoUma = mMontoUma - mCalculo5(1)
                                mMontoUma = IIf(mMontoUma <= 0, 0, mMontoUma)
                            End If

                            '***************************************************************
                            '***************************************************************

                            Dim mCalculo7() As Double
                            ' Triple hours carry no exemption: their whole amount is added to
                            ' concept 11, and Exento is forced to 0.
                            mCalculo7 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mTIEMPOS.HorasExtraTriples)
                            .Item("11").Cap1 = .Item("11").Cap1 + mTIEMPOS.HorasExtraTriples
                            .Item("11").Total = .Item("11").Total + mCalculo7(0)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            '***************************************************************
                            '***************************************************************
                            Dim mCalculo6() As Double
                            ' The holiday helper is handed concept 17's own UMA flag, but the
                            ' budget it draws on is still the one set from concept 10.
                            mCalculo6 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mTIEMPOS.FestivoActual, 0, mNumExentos, mTotalDiasAcumulados, .Item("17").Exento_UMA)
                            .Item("17").Cap1 = .Item("17").Cap1 + mTIEMPOS.FestivoActual
                            .Item("17").Total = .Item("17").Total + mCalculo6(0)
                            mTotalDiasAcumulados = mTotalDiasAcumulados + mCalculo6(3)
                            mLimite = mCalculo6(1)
                            'Aqui se considerara el UMA
                            If mLimite >= mMontoUma And mMontoUma > 0 Then
                                .Item("EX17").Total = .Item("EX17").Total + mMontoUma

                                .Item("17").Exento = .Item("17").Exento + mMontoUma
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                mMontoUma = 0
                            ElseIf mLimite > 0 And mMontoUma > 0 And mLimite < mMontoUma Then
                                .Item("EX17").Total = .Item("EX17").Total + mCalculo6(1)
                                .Item("17").Exento = .Item("17").Exento + mCalculo6(1)
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                mMontoUma = mMontoUma - mCalculo6(1)
                                mMontoUma = IIf(mMontoUma <= 0, 0, mMontoUma)
                            ElseIf .Item("17").Total <> 0 And mLimite > 0 Then
                                .Item("EX17").Total = .Item("EX17").Total + 0
                                .Item("17").Exento = .Item("17").Exento + 0
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                mMontoUma = 0
                            End If

                            '***************************************************************
                            '***************************************************************
                            Dim mCalculo8() As Double
                            ' The rest-day step repeats the holiday step against concept 18 and
                            ' the budget that remains.
                            mCalculo8 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mTIEMPOS.DescansoActuales, 0, mNumExentos, mTotalDiasAcumulados, .Item("18").Exento_UMA)
                            .Item("18").Cap1 = .Item("18").Cap1 + mTIEMPOS.DescansoActuales
                            .Item("18").Total = .Item("18").Total + mCalculo8(0)
                            mTotalDiasAcumulados = mTotalDiasAcumulados + mCalculo8(3)
                            mLimite = mCalculo8(1)
                            'Aqui se considerara el UMA
                            If mLimite >= mMontoUma And mMontoUma > 0 Then
                                .Item("EX18").Total = .Item("EX18").Total + mMontoUma

                                .Item("18").Exento = .Item("18").Exento + mMontoUma
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                mMontoUma = 0
                            ElseIf mLimite > 0 And mMontoUma > 0 And mLimite < mMontoUma Then
                                .Item("EX18").Total = .Item("EX18").Total + mCalculo8(1)
                                .Item("18").Exento = .Item("18").Exento + mCalculo8(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                mMontoUma = mMontoUma - mCalculo8(1)
                                mMontoUma = IIf(mMontoUma <= 0, 0, mMontoUma)
                            ElseIf .Item("18").Total <> 0 And mLimite > 0 Then
                                .Item("EX18").Total = .Item("EX18").Total + 0
                                .Item("18").Exento = .Item("18").Exento + 0
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                mMontoUma = 0
                            End If

                            '***************************************************************
                            '***************************************************************

                            Dim mCalculo9() As Double
                            ' Fixed overtime is stored on concept 10C, but its exempt share is
                            ' added to EX10, so EX10 ends up covering both concepts 10 and 10C.
                            mCalculo9 = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mTIEMPOS.HorasExtra_fijas, 0, mNumExentos, mTotalDiasAcumulados, .Item("10C").Exento_UMA)
                            .Item("10C").Cap1 = .Item("10C").Cap1 + mTIEMPOS.HorasExtra_fijas
                            .Item("10C").Total = .Item("10C").Total + mCalculo9(0)
                            mTotalDiasAcumulados = mTotalDiasAcumulados + mCalculo9(1)

                            mLimite = mCalculo9(1)
                            'Aqui se considerara el UMA
                            If mLimite >= mMontoUma And mMontoUma > 0 Then
                                .Item("EX10").Total = .Item("EX10").Total + mMontoUma

                                .Item("10C").Exento = .Item("10C").Exento + mMontoUma
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                mMontoUma = 0
                            ElseIf mLimite > 0 And mMontoUma > 0 And mLimite < mMontoUma Then
                                .Item("EX10").Total = .Item("EX10").Total + mCalculo9(1)
                                .Item("10C").Exento = .Item("10C").Exento + mCalculo9(1)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                mMontoUma = mMontoUma - mCalculo9(1)
                                mMontoUma = IIf(mMontoUma <= 0, 0, mMontoUma)
                            ElseIf .Item("10C").Total <> 0 And mLimite >= 0 Then
                                .Item("EX10").Total = .Item("EX10").Total + 0
                                .Item("10C").Exento = .Item("10C").Exento + 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                mMontoUma = 0
                            End If

                            ' The week is recorded only after all steps have run, which is what
                            ' resets the running exempt sum on the next different week.
                            mSemanaAnterior = mTIEMPOS.Semana
                        End If

                    Next
                    '*******************************************
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX10").Total
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX17").Total
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX18").Total
                    '************************************************************

                End With
            End With

        Catch ex As Exception
            ' Any error is shown and swallowed. Amounts written before the failure stay in the
            ' collection, and the method still returns normally.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " + ex.Message)
        End Try

    End Function
#Region "DOBLE"

    ''' <summary>
    ''' 2014-11-20 Se elimina el paso por refrerencia de mCONCEPTOS
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        ' The array has five slots, 0 through 4. When Horas is zero or negative, every slot stays
        ' 0, so the caller adds nothing.
        Dim retValue(4) As Double
        Try

            Dim mLimiteExentoSDO As Double
            With mTRABAJADOR
                With mPERIODO

                    If Horas > 0 Then
                        '*********************************************************************
                        '20AGO2014 SE MODIFICA PARA CONSIDERAR EXCEDENTES CUANDO LA CAT ES MAYOR A Q 

                        Dim mUma As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The exempt cap is the daily base times 10 for a category starting with
                        ' Q, or times 5 otherwise, matching the weekly budget in the caller.
                        Dim mVeces As Double = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)

                        mLimiteExentoSDO = mUma * mVeces

                        '*********************************************************************
                        retValue(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas

                        ' At or below the minimum wage the whole amount is exempt and the taxed
                        ' slot stays 0. Above it, half the amount is exempt up to the cap. For
                        ' example, 900 with a cap of 500 gives 450 exempt and 450 taxed; 1200
                        ' gives 500 exempt and 700 taxed.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            retValue(1) = retValue(0)
                            retValue(3) = retValue(0)
                        Else
                            If retValue(0) / 2 <= mLimiteExentoSDO Then
                                retValue(1) = retValue(0) / 2
                                retValue(2) = retValue(0) / 2
                                retValue(3) = retValue(0) / 2
                            Else
                                retValue(1) = mLimiteExentoSDO
                                retValue(2) = retValue(0) - (mLimiteExentoSDO)
                                retValue(3) = (mLimiteExentoSDO)
                            End If
                        End If

                        ' The exemption already granted this week (AcumEx) is counted against the
                        ' same cap. For example, with AcumEx 300, a new 450 and a cap of 500, 750
                        ' is over the cap, so only 200 is exempt and the running sum becomes 500.
                        ' A negative remainder is raised to 0.
                        If (AcumEx + retValue(3)) > mLimiteExentoSDO Then
                            retValue(1) = (mLimiteExentoSDO) - AcumEx
                            If retValue(1) < 0 Then
                                retValue(1) = 0
                            End If
                            retValue(3) = (mLimiteExentoSDO)
                        Else
                            retValue(3) = AcumEx + retValue(3)
                        End If

                        '/**********************************************************************************

                    End If
                End With
            End With
            Return retValue

        Catch ex As Exception
            ' On error the message is shown and the function returns Nothing, so the caller's
            ' indexing of the result then fails inside the caller's own Try.
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
        End Try

    End Function
#End Region

#Region "TRIPLES"
    ''' <summary>
    ''' Triple hours use the daily wage divided by 8 times 3. For example, a wage of 400 and 3 hours
    ''' gives 450. Slot 2 (taxed) equals the total, and slots 1 and 3 stay 0, so none of it is
    ''' exempt.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim retValue(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    retValue(0) = ((.SueldoDiario / 8) * 3) * Horas
                    retValue(2) = retValue(0)
                    retValue(2) = retValue(0)
                End If
            End With
            Return retValue
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " + ex.Message)
        End Try
    End Function
#End Region

#Region "FESTIVO"
    ''' <summary>
    ''' The day count received in nExentos is replaced by the days rounded up. For example, 1.5 days
    ''' becomes 2 and 2 days stays 2, so the cap is the daily base × 5 × 2.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim retValue(4) As Double
        Try
            Dim mLimiteExentoFest As Double
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim mUMA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    nExentos = IIf(Dias - Convert.ToDouble(Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    mLimiteExentoFest = mUMA * 5 * nExentos

                    ' Holiday pay is a double daily wage per day. For example, a wage of 400 and
                    ' 1.5 days gives 1200; half of that is 600, which with a daily base of 100 and
                    ' a cap of 1000 is fully exempt.
                    retValue(0) = (.SueldoDiario * 2) * Dias

                    ' The same split as for double hours: at or below the minimum wage everything
                    ' is exempt, otherwise half is exempt up to the cap. Unlike the double-hour
                    ' helper, the running sum in slot 3 does not add AcumEx.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        retValue(1) = retValue(0)
                        retValue(3) = retValue(0)
                    Else
                        If retValue(0) / 2 <= mLimiteExentoFest Then
                            retValue(1) = retValue(0) / 2
                            retValue(2) = retValue(0) / 2
                            retValue(3) = retValue(0) / 2
                        Else
                            retValue(1) = mLimiteExentoFest
                            retValue(2) = retValue(0) - (mLimiteExentoFest)
                            retValue(3) = (mLimiteExentoFest)
                        End If
                    End If


                End If
            End With
            Return retValue
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " + ex.Message)
        End Try
    End Function
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim retValue(4) As Double
        Try
            Dim mLimiteExentoFest As Double
            With mTRABAJADOR
                If Dias > 0 Then
                    ' Unlike the holiday helper, the cap is multiplied by the nExentos received
                    ' from the caller, which p_10_HORAS_EXTRAS_ sets to its raw entry count. For
                    ' example, with a base of 100 and 3 entries, the cap is 1500.
                    mLimiteExentoFest = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
                    retValue(0) = (.SueldoDiario * 2) * Dias

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        retValue(1) = retValue(0)
                        retValue(3) = retValue(0)
                    Else
                        If retValue(0) / 2 <= mLimiteExentoFest Then
                            retValue(1) = retValue(0) / 2
                            retValue(2) = retValue(0) / 2
                            retValue(3) = retValue(0) / 2
                        Else
                            retValue(1) = mLimiteExentoFest
                            retValue(2) = retValue(0) - (mLimiteExentoFest)
                            retValue(3) = (mLimiteExentoFest)
                        End If
                    End If
                End If
            End With
            Return retValue
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " + ex.Message)
        End Try
    End Function
#End Region
#Region "FIJAS"
    ''' <summary>
    ''' Fixed overtime uses the daily wage divided by 7 times 2, with a cap of the daily base × 5
    ''' regardless of category. For example, a wage of 350 and 4 hours gives 50 × 2 × 4 = 400; half
    ''' of that, 200, is exempt under a cap of 500.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim retValue(4) As Double
        Try

            Dim mLimiteExentoSDO As Double
            With mTRABAJADOR
                '/********************************
                If Horas > 0 Then
                    mLimiteExentoSDO = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5
                    retValue(0) = ((.SueldoDiario / 7) * 2) * Horas

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        retValue(1) = retValue(0)
                        retValue(3) = retValue(0)
                    Else
                        If retValue(0) / 2 <= mLimiteExentoSDO Then
                            retValue(1) = retValue(0) / 2
                            retValue(2) = retValue(0) / 2
                            retValue(3) = retValue(0) / 2
                        Else
                            retValue(1) = mLimiteExentoSDO
                            retValue(2) = retValue(0) - (mLimiteExentoSDO)
                            retValue(3) = (mLimiteExentoSDO)
                        End If
                    End If
                End If
            End With
            Return retValue

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " + ex.Message)
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Double shifts are fully taxed. A captured concept uses Cap1 days at twice the daily wage,
    ''' falls back to Cap2 as a direct amount, and is 0 when neither is set; an uncaptured one
    ''' always uses Cap1. For example, Cap1 = 2 and a wage of 400 give 1600.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado = True Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    ElseIf .Item("15").Cap2 <> 0 Then
                        .Item("15").Total = .Item("15").Cap2
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_ : " + ex.Message)
        End Try
    End Function

    Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'EXENTOSDESCANSOS 02072014
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim mMontoUma As Double
                    ' The daily base is the UMA only when the concept's AplicaUma is exactly "SI";
                    ' any other value uses the minimum wage.
                    mMontoUma = IIf(mCONCEPTOS.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The total is Cap1 days at twice the daily wage plus the direct amount in
                    ' Cap2, and it is also added to PGR1, so each call adds to PGR1 again.
                    .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2


                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0

                    ' Fewer than 2 captured days allow half the total up to 5 daily bases; 2 or
                    ' more allow up to 10. For example, a wage of 400, Cap1 = 1 and a base of 100
                    ' give a total of 800, of which 400 is exempt (under 500) and 400 taxed.
                    If .Item("17").Cap1 < 2 Then
                        If (.Item("17").Total / 2) > (mMontoUma * 5) Then
                            .Item("17").Exento = (mMontoUma * 5)
                        Else
                            .Item("17").Exento = (.Item("17").Total / 2)
                        End If
                    Else
                        If (.Item("17").Total / 2) > (mMontoUma * 10) Then
                            .Item("17").Exento = (mMontoUma * 10)
                        Else
                            .Item("17").Exento = (.Item("17").Total / 2)
                        End If

                    End If

                    ' EX17 is overwritten here, while p_10_HORAS_EXTRAS_ adds to it, so the result
                    ' depends on which of the two runs last.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = (.Item("17").Total - .Item("17").Exento)

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " + ex.Message)
        End Try
    End Function
    '-----------------------------------------------------------------
    '29ABR2015 CONCEPTO  de hrs Desc
    '-----------------------------------------------------------------
    Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'EXENTOSDESCANSOS 02072014
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim mMontoUma As Double
                    mMontoUma = IIf(mCONCEPTOS.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' When the concept is not captured, its Total is left as it was and only the
                    ' exemption below is recomputed from it.
                    If .Item("18").Capturado = True Then

                        If .Item("18").Cap1 <> 0 Then
                            .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2
                        ElseIf .Item("18").Cap2 <> 0 Then
                            .Item("18").Total = .Item("18").Cap2
                        Else : .Item("18").Total = 0
                        End If
                    End If
                    .Item("18").Exento = 0

                    ' The exemption follows the same rule as concept 17: half the total, capped at
                    ' 5 daily bases below 2 days and at 10 daily bases from 2 days on. For
                    ' example, Cap1 = 3, a wage of 400 and a base of 100 give a total of 2400, of
                    ' which 1000 is exempt and 1400 taxed.
                    If .Item("18").Cap1 < 2 Then
                        If (.Item("18").Total / 2) > (mMontoUma * 5) Then
                            .Item("18").Exento = (mMontoUma * 5)
                        Else
                            .Item("18").Exento = (.Item("18").Total / 2)
                        End If
                    Else
                        If (.Item("18").Total / 2) > (mMontoUma * 10) Then
                            .Item("18").Exento = (mMontoUma * 10)
                        Else
                            .Item("18").Exento = (.Item("18").Total / 2)
                        End If
                    End If


                    ' EX18 is replaced rather than added to, and Gravado is whatever part of the
                    ' total is left after the exemption.
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = (.Item("18").Total - .Item("18").Exento)

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " + ex.Message)
        End Try
    End Function

End Class
