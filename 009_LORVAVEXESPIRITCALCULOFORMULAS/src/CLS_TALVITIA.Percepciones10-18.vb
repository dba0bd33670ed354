' Computes overtime, double-shift, worked-holiday and worked-rest-day pay for one worker and
' period, writing totals and exempt/taxable splits into the concept collection under codes such as
' "10", "11", "17", "18", "10C" and their "EX" counterparts. p_10_HORAS_EXTRAS_ merges the time
' records by week, splits each week's extra hours into doubles and triples, and calls private
' helpers that each return a Double array holding amount, exempt part, taxable part and running
' exempt total. A per-week exempt budget, built from a daily UMA or minimum-wage value, is used up
' in turn by doubles, holidays, rest days and fixed hours. p_15, p_17 and p_18 compute their
' concepts directly from captured quantities. Errors are shown in a message box and not raised to
' the caller.
Imports System.Data.SqlClient
Imports LORVAVEX.Data
Imports LORVAVEX.ESPIRIT
Imports System.Net.Mime.MediaTypeNames
Imports System.Windows.Forms
Partial Public Class CLS_TALVITIA
    Implements I_FORMULARIO

#Region "CONCEPTOS"

#End Region

#Region "****************HORAS EXTRAS PERIODO****************"
    ''' <summary>
    ''' Returns no value; all results land in mCONCEPTOS. Does nothing when mCONCEPTOSHrs is
    ''' Nothing. Concepts 17, 18 and 10C, and EX17 and EX18, are added to here, not assigned. So
    ''' p_17_FESTIVOTRABAJADO_ and p_18_DESCANSOTRABAJADO_, which assign EX17 and EX18, overwrite or
    ''' are added onto depending on which runs first.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mTIEMPOEXTRA As CLS_TIEMPoEXTRA
        Dim mTIEMPOEXTRA_NEG As CLS_TIEMPoEXTRA
        Dim mTIEMPOEXTRA_COLL As CLS_TIEMPoEXTRA_COLLECTION

        Dim HRSDIAS(), HRSDIAS2(), HRSDIAS3(), HRSDIAS4(), HRSDIAS5(), HRSDIAS6() As Double

        Dim CantHoras, HayRestantes As Double

        Dim HEDTipo, HETTipo, SemActual, SemActualCon, SemAnterior, Semtipo, SemanasP10 As Integer


        Dim regreso As Double

        Dim HED, Regresados, HorasFijas As Integer

        Dim Sem10, Senti10, senct10, senpt10, Salida, cont As Integer

        Dim Limite, HrsDobles, HrsDoblesTot, MontoHra, ResiduoExentoUma, Acum7Reg, Acumhrs, Acum18, Acum10, SumaEx, UMAd As Double
        If mCONCEPTOSHrs IsNot Nothing Then
            Try
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ' Only concepts 10, EX10 and 11 are zeroed; the other concepts this method adds to
                ' keep whatever they held before the call.
                mCON.Item("10").Total = 0
                mCON.Item("EX10").Total = 0
                mCON.Item("11").Total = 0
                Acumhrs = 0


                ' Weekly aggregates are built in a fresh collection keyed by the week number as
                ' text, so the input collection is never changed.
                mTIEMPOEXTRA_COLL = New CLS_TIEMPoEXTRA_COLLECTION
                cont = 0

                ' cont counts input records, not weeks. It later feeds Acum10, which the rest-day
                ' helper uses as a multiplier.
                For Each mTIEMPOEXTRA_NEG In mCONCEPTOSHrs
                    cont += 1

                    ' A record is merged into the previous aggregate only when its week equals the
                    ' week of the record just before it. The first record is compared against 0.
                    If mTIEMPOEXTRA_NEG.Semana <> SemActualCon Then
                        mTIEMPOEXTRA = New CLS_TIEMPoEXTRA
                        mTIEMPOEXTRA.ClaveConcepto = mTIEMPOEXTRA_NEG.Semana.ToString
                    Else
                        ' Same week as the previous record, so the aggregate already added under
                        ' this week's key is fetched and added onto.
                        mTIEMPOEXTRA = mTIEMPOEXTRA_COLL.Item(mTIEMPOEXTRA_NEG.Semana.ToString)
                    End If


                    With mTIEMPOEXTRA
                        .DescansoActuales += mTIEMPOEXTRA_NEG.DescansoActuales
                        .DescansoAnteriores += mTIEMPOEXTRA_NEG.DescansoAnteriores
                        .DescansoTotal += mTIEMPOEXTRA_NEG.DescansoTotal

                        .FestivoActual += mTIEMPOEXTRA_NEG.FestivoActual
                        .FestivoAnteriores += mTIEMPOEXTRA_NEG.FestivoAnteriores
                        .FestivoTotal += mTIEMPOEXTRA_NEG.FestivoTotal

                        .HorasExtraActuales += mTIEMPOEXTRA_NEG.HorasExtraActuales
                        .HorasExtraAnteriores += mTIEMPOEXTRA_NEG.HorasExtraAnteriores
                        .HorasExtraTotales += mTIEMPOEXTRA_NEG.HorasExtraTotales

                        .HorasExtra_fijas += mTIEMPOEXTRA_NEG.HorasExtra_fijas

                        .ClavePeriodo = mTIEMPOEXTRA_NEG.ClavePeriodo
                        .Semana = mTIEMPOEXTRA_NEG.Semana
                        ' A week counts as truncated if any of its merged records is truncated.
                        ' Truncated weeks are skipped entirely in the second loop.
                        .IsSemanaTrunca = .IsSemanaTrunca Or mTIEMPOEXTRA_NEG.IsSemanaTrunca

                        ' Added only when newly created, so a run of consecutive records for one
                        ' week produces a single entry.
                        If mTIEMPOEXTRA_NEG.Semana <> SemActualCon Then mTIEMPOEXTRA_COLL.Add(mTIEMPOEXTRA)
                    End With

                    SemActualCon = mTIEMPOEXTRA_NEG.Semana


                Next

                SemAnterior = 0


                ' Concept 10's Exento_UMA flag decides whether the exempt budget is based on the
                ' daily UMA or on the minimum wage. The same base is used for every week.
                UMAd = IIf(mCON.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                For Each mTIEMPOEXTRA_NEG In mTIEMPOEXTRA_COLL
                    ' A period category starting with "Q" allows 10 days' worth of exemption per
                    ' week; any other category allows 5.
                    SemanasP10 = IIf(Mid(mPER.Categoria, 1, 1) = "Q", 10, 5)
                    ' The budget is reset for every week. Example with a base of 100 and a "Q"
                    ' category: 100 * 10 = 1000, shared by doubles, holidays, rest days and fixed
                    ' hours in that order.
                    HrsDoblesTot = UMAd * SemanasP10
                    SemActual = mTIEMPOEXTRA_NEG.Semana
                    ' Acumhrs carries the exempt amount already used within the current week into
                    ' each helper call.
                    If SemActual <> SemAnterior Then
                        Acumhrs = 0
                    End If
                    Acum10 = cont
                    ' The first 9 extra hours of a week are paid double and the rest triple. For
                    ' example, 12 hours gives 9 doubles and 3 triples, and 6 hours gives 6 doubles
                    ' and 0 triples.
                    HED = 9
                    mTIEMPOEXTRA_NEG.HorasExtraDobles += IIf(mTIEMPOEXTRA_NEG.HorasExtraActuales >= HED, HED, mTIEMPOEXTRA_NEG.HorasExtraActuales)
                    mTIEMPOEXTRA_NEG.HorasExtraTriples += IIf(mTIEMPOEXTRA_NEG.HorasExtraActuales >= HED, mTIEMPOEXTRA_NEG.HorasExtraActuales - HED, 0)
                    If mTIEMPOEXTRA_NEG.IsSemanaTrunca = False Then

                        ' The returned array holds the amount in (0), the exempt part in (1) and
                        ' the running exempt total in (3). Those indexes drive the budget
                        ' bookkeeping below.
                        HRSDIAS = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mTIEMPOEXTRA_NEG.HorasExtraDobles, 0, Acum10, Acumhrs, mCON.Item("10").Exento_UMA)

                        mCON.Item("10").Cap1 += mTIEMPOEXTRA_NEG.HorasExtraDobles
                        mCON.Item("10").Total += HRSDIAS(0)
                        Acumhrs += HRSDIAS(3)
                        regreso = HRSDIAS(1)
                        ' If the helper's exempt part meets or exceeds what is left of the week's
                        ' budget, only the remainder is exempted and the budget is exhausted.
                        ' Otherwise the full exempt part is taken and the budget shrinks by it,
                        ' never below 0.
                        If regreso >= HrsDoblesTot Then
                            mCON.Item("EX10").Total += HrsDoblesTot
                            mCON.Item("10").Exento += HrsDoblesTot
                            mCON.Item("10").Gravado = mCON.Item("10").Total - mCON.Item("10").Exento

                            HrsDoblesTot = 0
                        Else
                            mCON.Item("EX10").Total += HRSDIAS(1)
                            mCON.Item("10").Exento += HRSDIAS(1)
                            mCON.Item("10").Gravado = mCON.Item("10").Total - mCON.Item("10").Exento
                            HrsDoblesTot -= HRSDIAS(1)
                            HrsDoblesTot = IIf(HrsDoblesTot <= 0, 0, HrsDoblesTot)


                        End If

                        ' Triple hours get no exemption. The whole amount from element (0) is
                        ' taxable, and Exento of 11 is forced to 0.
                        HRSDIAS2 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mTIEMPOEXTRA_NEG.HorasExtraTriples)

                        mCON.Item("11").Cap1 += mTIEMPOEXTRA_NEG.HorasExtraTriples
                        mCON.Item("11").Total += HRSDIAS2(0)
                        mCON.Item("11").Exento = 0
                        mCON.Item("11").Gravado = mCON.Item("11").Total - mCON.Item("11").Exento

                        ' The holiday helper receives day counts, not hours, and computes its own
                        ' cap from the rounded-up day count. Its exempt part is then trimmed
                        ' against the week budget left over after doubles.
                        HRSDIAS3 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mTIEMPOEXTRA_NEG.FestivoActual, 0, Acum10, Acumhrs, mCON.Item("17").Exento_UMA)

                        mCON.Item("17").Cap1 += mTIEMPOEXTRA_NEG.FestivoActual
                        mCON.Item("17").Total += HRSDIAS3(0)
                        Acumhrs += HRSDIAS3(3)

                        regreso = HRSDIAS3(1)
                        ' With budget left, the remainder is exempted and the budget is exhausted.
                        ' With none left and a nonzero 17 total, only Gravado is refreshed;
                        ' nothing is added to Exento.
                        If regreso >= HrsDoblesTot Then
                            If HrsDoblesTot > 0 Then
                                mCON.Item("EX17").Total += HrsDoblesTot
                                mCON.Item("17").Exento += HrsDoblesTot
                                mCON.Item("17").Gravado = mCON.Item("17").Total - mCON.Item("17").Exento
                                HrsDoblesTot = 0
                            Else
                                If mCON.Item("17").Total <> 0 Then
                                    mCON.Item("EX17").Total += 0
                                    mCON.Item("17").Exento += 0
                                    mCON.Item("17").Gravado = mCON.Item("17").Total - mCON.Item("17").Exento
                                    HrsDoblesTot = 0
                                End If
                            End If


                        Else
                            ' A nonzero exempt part smaller than the remaining budget is taken
                            ' whole, and the budget is reduced by it.
                            If (regreso <> 0) Then
                                mCON.Item("EX17").Total += regreso
                                mCON.Item("17").Exento += regreso
                                mCON.Item("17").Gravado = mCON.Item("17").Total - mCON.Item("17").Exento
                                HrsDoblesTot -= regreso
                                HrsDoblesTot = IIf(HrsDoblesTot <= 0, 0, HrsDoblesTot)
                            Else
                                If (mCON.Item("17").Total <> 0 And regreso > 0) Then
                                    mCON.Item("EX17").Total += 0
                                    mCON.Item("17").Exento += 0
                                    mCON.Item("17").Gravado = mCON.Item("17").Total - mCON.Item("17").Exento
                                    HrsDoblesTot = 0
                                End If
                            End If


                        End If

                        ' The rest-day helper's cap is base * 5 * Acum10, where Acum10 is the
                        ' input record count. With 3 records and a base of 100, the cap is 1500.
                        HRSDIAS4 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mTIEMPOEXTRA_NEG.DescansoActuales, 0, Acum10, Acumhrs, mCON.Item("18").Exento_UMA)
                        mCON.Item("18").Cap1 += mTIEMPOEXTRA_NEG.DescansoActuales
                        mCON.Item("18").Total += HRSDIAS4(0)
                        Acumhrs += HRSDIAS4(3)
                        regreso = HRSDIAS4(1)
                        ' Exempt is applied only while budget remains. A part that meets or
                        ' exceeds the budget takes exactly the remainder.
                        If (regreso >= HrsDoblesTot) And HrsDoblesTot > 0 Then
                            mCON.Item("EX18").Total += HrsDoblesTot
                            mCON.Item("18").Exento += HrsDoblesTot
                            mCON.Item("18").Gravado = mCON.Item("18").Total - mCON.Item("18").Exento
                            HrsDoblesTot = 0

                        Else
                            If (regreso > 0 And HrsDoblesTot > 0 And (regreso < HrsDoblesTot)) Then
                                mCON.Item("EX18").Total += HRSDIAS4(1)
                                mCON.Item("18").Exento += HRSDIAS4(1)
                                mCON.Item("18").Gravado = mCON.Item("18").Total - mCON.Item("18").Exento
                                HrsDoblesTot -= HRSDIAS4(1)
                                HrsDoblesTot = IIf(HrsDoblesTot <= 0, 0, HrsDoblesTot)

                            Else
                                ' When the budget is already spent or the exempt part is 0, no
                                ' exemption is added; only Gravado is refreshed and the budget
                                ' stays at 0.
                                If (mCON.Item("18").Total <> 0 And regreso >= 0) Then
                                    mCON.Item("EX18").Total += 0
                                    mCON.Item("18").Exento += 0
                                    mCON.Item("18").Gravado = mCON.Item("18").Total - mCON.Item("18").Exento
                                    HrsDoblesTot = 0
                                End If
                            End If


                        End If


                        ' Fixed extra hours go to concept 10C, but their exempt amounts are added
                        ' to EX10, not to a separate EX concept.
                        HRSDIAS5 = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mTIEMPOEXTRA_NEG.HorasExtra_fijas, 0, Acum10, Acumhrs, mCON.Item("10C").Exento_UMA)
                        mCON.Item("10C").Cap1 += mTIEMPOEXTRA_NEG.HorasExtra_fijas
                        mCON.Item("10C").Total += HRSDIAS5(0)
                        ' For fixed hours the running exempt total grows by element (1), because
                        ' this helper leaves element (3) equal to its own exempt part without
                        ' adding AcumEx.
                        Acumhrs += HRSDIAS5(1)

                        regreso = HRSDIAS5(1)
                        If (regreso >= HrsDoblesTot) And HrsDoblesTot > 0 Then
                            mCON.Item("EX10").Total += HrsDoblesTot
                            mCON.Item("10C").Exento += HrsDoblesTot
                            mCON.Item("10C").Gravado = mCON.Item("10C").Total - mCON.Item("10C").Exento
                            HrsDoblesTot = 0

                        Else
                            If (regreso > 0 And HrsDoblesTot > 0 And (regreso < HrsDoblesTot)) Then
                                mCON.Item("EX10").Total += HRSDIAS5(1)
                                mCON.Item("10C").Exento += HRSDIAS5(1)
                                mCON.Item("10C").Gravado = mCON.Item("10C").Total - mCON.Item("10C").Exento
                                HrsDoblesTot -= HRSDIAS5(1)
                                HrsDoblesTot = IIf(HrsDoblesTot <= 0, 0, HrsDoblesTot)

                            Else
                                If (mCON.Item("10C").Total <> 0 And regreso >= 0) Then
                                    mCON.Item("EX10").Total += 0
                                    mCON.Item("10C").Exento += 0
                                    mCON.Item("10C").Gravado = mCON.Item("10C").Total - mCON.Item("10C").Exento
                                    HrsDoblesTot = 0
                                End If
                            End If


                        End If

                        ' SemAnterior is updated only for weeks that were processed. After a
                        ' truncated week, the next week is still compared to the last
                        ' non-truncated one.
                        SemAnterior = mTIEMPOEXTRA_NEG.Semana

                    End If

                Next


                ' EXEN accumulates the exempt totals of overtime, holidays and rest days. Calling
                ' this method twice adds them twice.
                mCON.Item("EXEN").Total += mCON.Item("EX10").Total
                mCON.Item("EXEN").Total += mCON.Item("EX17").Total
                mCON.Item("EXEN").Total += mCON.Item("EX18").Total
            Catch ex As Exception
                ' On any error the message is shown and the concepts keep whatever partial values
                ' were written before the failure.
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If


    End Function

    ''' <summary>
    ''' Returns 5 elements: (0) double-time pay, (1) exempt, (2) taxable, (3) running exempt total
    ''' including AcumEx. All are 0 when Horas is 0 or less. MontoAnterior and nExentos do not
    ''' affect the result.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Sumados(4) As Double
        Dim mTRABJDR As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim SemDias, Resultado As Double
        Dim _UMA As Double
        Dim ExTopeT As Double
        Try

            mTRABJDR = mTRABAJADOR
            mPER = mPERIODO

            If Horas > 0 Then

                _UMA = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The cap matches the caller's weekly budget: base * 10 for a "Q" category, base *
                ' 5 otherwise.
                SemDias = IIf(Mid(mPER.Categoria, 1, 1) = "Q", 10, 5)
                ExTopeT = _UMA * SemDias
                ' Hourly rate is the daily wage over 8 hours, doubled. Example: wage 400 and 9
                ' hours gives 400 / 8 * 2 * 9 = 900.
                Sumados(0) = mTRABJDR.SueldoDiario / 8 * 2 * Horas

                ' A worker at or below the minimum daily wage has the whole amount exempt and
                ' nothing taxable.
                If mTRABJDR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Sumados(1) = Sumados(0)
                    Sumados(3) = Sumados(0)
                Else
                    ' Otherwise half the amount is exempt up to the cap. Example: 900 gives half
                    ' 450; with a cap of 500, exempt is 450 and taxable is 450. With a cap of 400,
                    ' exempt is 400 and taxable is 500.
                    If Sumados(0) / 2 <= ExTopeT Then
                        Sumados(1) = Sumados(0) / 2
                        Sumados(2) = Sumados(0) / 2
                        Sumados(3) = Sumados(0) / 2
                    Else
                        Sumados(1) = ExTopeT
                        Sumados(2) = Sumados(0) - ExTopeT
                        Sumados(3) = ExTopeT
                    End If
                End If

                ' Exempt is then trimmed so the week's running total never exceeds the cap.
                ' Example: AcumEx 200 plus 450 is over 500, so exempt becomes 300 and (3) becomes
                ' 500. The taxable element (2) is not recomputed after this trim.
                If ((AcumEx + Sumados(3)) > ExTopeT) Then
                    Sumados(1) = ExTopeT - AcumEx
                    If (Sumados(1) < 0) Then
                        Sumados(1) = 0
                    End If
                    Sumados(3) = ExTopeT
                Else
                    Sumados(3) = (AcumEx + Sumados(3))
                End If

            End If

            Return Sumados

        Catch ex As Exception
            ' After the message the function returns Nothing, so the caller's indexing of the
            ' array fails and lands in its own handler.
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Returns 4 elements with the triple-time pay in (0) and the same value as taxable in (2); (1)
    ''' stays 0. Example: wage 400 and 2 hours gives 400 / 8 * 3 * 2 = 300.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim Sumados(3) As Double
        Dim mTRABJDR As CLS_TRABAJADORc


        Try

            mTRABJDR = mTRABAJADOR
            '********PAGO NORMAL
            If Horas > 0 Then
                Sumados(0) = mTRABJDR.SueldoDiario / 8 * 3 * Horas
                Sumados(2) = Sumados(0)

                Sumados(2) = Sumados(0)
            End If

            Return Sumados


        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Works on days rather than hours. It returns the same 5-element layout as the doubles helper,
    ''' but its cap depends on the number of holiday days instead of the period category.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Sumados(4) As Double
        Dim mTRABJDR As CLS_TRABAJADORc
        Dim DIAS_FESTIVOS_Semanal, SemDias, Resultado As Double
        Dim _UMA As Double


        Try

            mTRABJDR = mTRABAJADOR

            If Dias > 0 Then

                _UMA = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The passed nExentos is replaced by the day count rounded up. Example: 1.5 days
                ' gives 2, and 2 days stays 2.
                nExentos = IIf((Dias - Convert.ToDouble(Decimal.Truncate(Dias)) > 0), Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                ' Cap is base * 5 per rounded-up day. Example: base 100 and 2 days gives 1000.
                DIAS_FESTIVOS_Semanal = _UMA * 5 * nExentos
                ' Each holiday day pays double the daily wage. Example: wage 400 and 1.5 days
                ' gives 1200, half 600, which is within a cap of 1000, so 600 is exempt.
                Sumados(0) = mTRABJDR.SueldoDiario * 2 * Dias


                If mTRABJDR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Sumados(1) = Sumados(0)
                    Sumados(3) = Sumados(0)
                Else
                    If Sumados(0) / 2 <= DIAS_FESTIVOS_Semanal Then
                        Sumados(1) = Sumados(0) / 2
                        Sumados(2) = Sumados(0) / 2
                        Sumados(3) = Sumados(0) / 2
                    Else
                        Sumados(1) = DIAS_FESTIVOS_Semanal
                        Sumados(2) = Sumados(0) - DIAS_FESTIVOS_Semanal
                        Sumados(3) = DIAS_FESTIVOS_Semanal
                    End If
                End If

                ' As with doubles, exempt is trimmed so AcumEx plus this exemption does not pass
                ' the holiday cap, and (3) reports the new running total.
                If ((AcumEx + Sumados(3)) > DIAS_FESTIVOS_Semanal) Then
                    Sumados(1) = DIAS_FESTIVOS_Semanal - AcumEx
                    If (Sumados(1) < 0) Then
                        Sumados(1) = 0
                    End If
                    Sumados(3) = DIAS_FESTIVOS_Semanal
                Else
                    Sumados(3) = (AcumEx + Sumados(3))
                End If

            End If

            Return Sumados

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same calculation as the holiday helper, except the cap multiplier is the nExentos argument
    ''' as given, with no rounding of the day count. A 0 argument makes the cap 0.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Sumados(4) As Double
        Dim mTRABJDR As CLS_TRABAJADORc
        Dim DIAS_DESCANSOS_Semanal, SemDias, Resultado As Double
        Dim _UMA As Double

        Try

            mTRABJDR = mTRABAJADOR

            If Dias > 0 Then

                _UMA = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Example: base 100 and nExentos 3 gives a cap of 1500.
                DIAS_DESCANSOS_Semanal = _UMA * 5 * nExentos
                Sumados(0) = mTRABJDR.SueldoDiario * 2 * Dias


                If mTRABJDR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Sumados(1) = Sumados(0)
                    Sumados(3) = Sumados(0)
                Else
                    If Sumados(0) / 2 <= DIAS_DESCANSOS_Semanal Then
                        Sumados(1) = Sumados(0) / 2
                        Sumados(2) = Sumados(0) / 2
                        Sumados(3) = Sumados(0) / 2
                    Else
                        Sumados(1) = DIAS_DESCANSOS_Semanal
                        Sumados(2) = Sumados(0) - DIAS_DESCANSOS_Semanal
                        Sumados(3) = DIAS_DESCANSOS_Semanal
                    End If
                End If

                If ((AcumEx + Sumados(3)) > DIAS_DESCANSOS_Semanal) Then
                    Sumados(1) = DIAS_DESCANSOS_Semanal - AcumEx
                    If (Sumados(1) < 0) Then
                        Sumados(1) = 0
                    End If
                    Sumados(3) = DIAS_DESCANSOS_Semanal
                Else
                    Sumados(3) = (AcumEx + Sumados(3))
                End If

            End If

            Return Sumados

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Returns the same layout, but (3) is only this call's exempt part. AcumEx is not applied, so
    ''' the cap of base * 5 is checked against this amount alone.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Sumados(4) As Double
        Dim mTRABJDR As CLS_TRABAJADORc
        Dim HorasSemanal, Resultado As Double
        Dim _UMA As Double

        Try

            mTRABJDR = mTRABAJADOR

            If Horas > 0 Then

                ' The cap is always 5 days of the chosen base, whatever the period category.
                _UMA = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5
                HorasSemanal = _UMA


                ' Fixed hours use the daily wage over 7, doubled. Example: wage 350 and 4 hours
                ' gives 350 / 7 * 2 * 4 = 400.
                Sumados(0) = mTRABJDR.SueldoDiario / 7 * 2 * Horas

                ' At or below the minimum daily wage everything is exempt. Otherwise half is
                ' exempt up to the cap, and the rest is taxable.
                If mTRABJDR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Sumados(1) = Sumados(0)
                    Sumados(3) = Sumados(0)
                Else
                    If Sumados(0) / 2 <= HorasSemanal Then
                        Sumados(1) = Sumados(0) / 2
                        Sumados(2) = Sumados(0) / 2
                        Sumados(3) = Sumados(0) / 2
                    Else
                        Sumados(1) = HorasSemanal
                        Sumados(2) = Sumados(0) - HorasSemanal
                        Sumados(3) = HorasSemanal
                    End If
                End If

            End If

            Return Sumados

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Double shifts are fully taxable. Returns no value and writes concept 15 in place.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' For a captured concept, a nonzero quantity in Cap1 is paid at twice the daily wage.
            ' Otherwise Cap2 is taken as a ready amount, and with both 0 the total is 0.
            If mCON.Item("15").Capturado Then
                If mCON.Item("15").Cap1 <> 0 Then
                    mCON.Item("15").Total = mCON.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                ElseIf mCON.Item("15").Cap2 <> 0 Then
                    mCON.Item("15").Total = mCON.Item("15").Cap2
                Else
                    mCON.Item("15").Total = 0
                End If
            Else
                ' When not captured, only Cap1 is used. Example: 2 shifts at wage 400 gives 2 *
                ' 800 = 1600.
                mCON.Item("15").Total = mCON.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)

            End If
            ' Exento is always 0, so Gravado equals Total.
            mCON.Item("15").Exento = 0
            mCON.Item("15").Gravado = mCON.Item("15").Total - mCON.Item("15").Exento
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes worked-holiday pay and its exemption, and adds the total to PGR1 on every call.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' AplicaUma must be exactly "SI" to use the daily UMA; any other text selects the
            ' minimum wage.
            Dim UMA As Double = IIf(mCON.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Cap1 days at double daily wage plus any fixed amount in Cap2. Example: 1 day at wage
            ' 400 and Cap2 0 gives 800.
            mCON.Item("17").Total = (mCON.Item("17").Cap1 * mTRAB.SueldoDiario * 2) + mCON.Item("17").Cap2
            ' PGR1 is added to, not assigned, so repeated calls for the same worker accumulate.
            mCON.Item("PGR1").Total += mCON.Item("17").Total
            mCON.Item("17").Exento = 0
            ' Fewer than 2 days caps the exempt half at 5 days of the base; 2 or more caps it at
            ' 10. Example: total 800 gives half 400; with base 100 the cap is 500, so 400 is
            ' exempt.
            If mCON.Item("17").Cap1 < 2 Then
                If (mCON.Item("17").Total / 2) > UMA * 5 Then
                    mCON.Item("17").Exento = UMA * 5
                Else
                    mCON.Item("17").Exento = (mCON.Item("17").Total / 2)
                End If
            Else
                If (mCON.Item("17").Total / 2) > UMA * 10 Then
                    mCON.Item("17").Exento = UMA * 10
                Else
                    mCON.Item("17").Exento = (mCON.Item("17").Total / 2)
                End If
            End If
            ' EX17 is assigned here, replacing any amount p_10_HORAS_EXTRAS_ may have added to it.
            mCON.Item("EX17").Total = mCON.Item("17").Exento
            mCON.Item("17").Gravado = mCON.Item("17").Total - mCON.Item("17").Exento
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes worked-rest-day pay and its exemption with the same half-up-to-cap rule as
    ''' holidays.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim UMA As Double = IIf(mCON.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Total is recomputed only for a captured concept. Otherwise the existing Total is
            ' kept and only its exemption is recalculated.
            If mCON.Item("18").Capturado Then
                If mCON.Item("18").Cap1 <> 0 Then
                    mCON.Item("18").Total = mCON.Item("18").Cap1 * mTRAB.SueldoDiario * 2
                ElseIf mCON.Item("18").Cap2 <> 0 Then
                    mCON.Item("18").Total = mCON.Item("18").Cap2
                Else
                    mCON.Item("18").Total = 0
                End If
            End If
            mCON.Item("18").Exento = 0
            ' When Total came from Cap2, Cap1 is 0, so the smaller cap of 5 days of the base
            ' applies.
            If mCON.Item("18").Cap1 < 2 Then
                If (mCON.Item("18").Total / 2) > UMA * 5 Then
                    mCON.Item("18").Exento = UMA * 5
                Else
                    mCON.Item("18").Exento = (mCON.Item("18").Total / 2)
                End If
            Else
                If (mCON.Item("18").Total / 2) > UMA * 10 Then
                    mCON.Item("18").Exento = UMA * 10
                Else
                    mCON.Item("18").Exento = (mCON.Item("18").Total / 2)
                End If
            End If
            ' EX18 is assigned, overwriting any amount added earlier by p_10_HORAS_EXTRAS_.
            mCON.Item("EX18").Total = mCON.Item("18").Exento
            mCON.Item("18").Gravado = mCON.Item("18").Total - mCON.Item("18").Exento
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try

    End Function
#End Region

End Class
