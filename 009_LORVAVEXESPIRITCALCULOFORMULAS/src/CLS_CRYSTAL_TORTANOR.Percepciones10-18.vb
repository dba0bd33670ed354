' Computes overtime and related payroll concepts for one worker and period by writing Total,
' Exento, Gravado and Cap1 into entries of mCONCEPTOS keyed by codes such as 10, 11, 17, 18, 10C
' and their EX counterparts. p_10_HORAS_EXTRAS_ first merges consecutive time rows of the same
' week into one record per week. It then walks those weeks and, for each week not marked
' truncated, prices double hours, triple hours, festive days, rest days and fixed hours through
' the private SUB_ helpers. The helpers return arrays holding total, exempt, taxed and running
' exempt amounts, and the caller draws each exempt amount from one weekly budget, consumed in that
' fixed order. p_15, p_17 and p_18 price their concepts on their own from captured quantities,
' splitting the total into a capped exempt half and a taxed remainder, with base amounts taken
' from gPARAMS02.
Imports LORVAVEX.ESPIRIT.DatosEspañol
Imports System.Math

Partial Public Class CLS_CRYSTAL_TORTANOR
    Implements I_FORMULARIO

#Region "INGRESOS FIJOS"

#Region "HORAS EXTRAS"

    ''' <summary>
    ''' Declared without a return type and never assigned a result; its work is the changes made to
    ''' mCONCEPTOS. Nothing happens when mCONCEPTOSHrs is Nothing, and any exception is shown in a
    ''' message box and swallowed, which can leave the concepts partly updated.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs IsNot Nothing Then
            Try
                Dim mP3 As CLS_PERIODO = mPERIODO
                With mCONCEPTOS
                    ' Only these three totals are reset. Cap1, Exento and the totals of 17, 18,
                    ' 10C, EX17, EX18 and EXEN keep what they held and are added onto below.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0

                    Dim mMontoExIniPer_10 As Double = 0
                    Dim mTiempoExTmp As CLS_TIEMPoEXTRA
                    Dim mTiempoEx As CLS_TIEMPoEXTRA
                    ' Holds one merged record per week, built by the loop below from the raw rows.
                    Dim mCOlTiempoEx As New CLS_TIEMPoEXTRA_COLLECTION
                    Dim mSemanaAct As Integer = 0

                    For Each mTiempoEx In mCONCEPTOSHrs
                        ' Rows are merged only while consecutive rows share a week. A change of
                        ' week starts a fresh record, so a week's rows are summed into a single
                        ' record only when they arrive together.
                        If mTiempoEx.Semana <> mSemanaAct Then
                            mTiempoExTmp = New CLS_TIEMPoEXTRA
                            ' The week number as text is stored here, and the Else branch fetches
                            ' the week's record by that same text.
                            mTiempoExTmp.ClaveConcepto = mTiempoEx.Semana.ToString()

                        Else
                            mTiempoExTmp = mCOlTiempoEx.Item(mTiempoEx.Semana.ToString())
                        End If

                        mTiempoExTmp.DescansoActuales += mTiempoEx.DescansoActuales
                        mTiempoExTmp.DescansoAnteriores += mTiempoEx.DescansoAnteriores
                        mTiempoExTmp.DescansoTotal += mTiempoEx.DescansoTotal
                        mTiempoExTmp.FestivoActual += mTiempoEx.FestivoActual
                        mTiempoExTmp.FestivoAnteriores += mTiempoEx.FestivoAnteriores
                        mTiempoExTmp.FestivoTotal += mTiempoEx.FestivoTotal
                        mTiempoExTmp.HorasExtraActuales += mTiempoEx.HorasExtraActuales
                        mTiempoExTmp.HorasExtraAnteriores += mTiempoEx.HorasExtraAnteriores
                        mTiempoExTmp.HorasExtraTotales += mTiempoEx.HorasExtraTotales
                        mTiempoExTmp.HorasExtra_fijas += mTiempoEx.HorasExtra_fijas
                        mTiempoExTmp.ClavePeriodo = mTiempoEx.ClavePeriodo
                        mTiempoExTmp.Semana = mTiempoEx.Semana
                        ' A merged week counts as truncated if any one of its rows is truncated.
                        mTiempoExTmp.IsSemanaTrunca = mTiempoExTmp.IsSemanaTrunca Or mTiempoEx.IsSemanaTrunca

                        ' Only a newly created record is added; later rows of the same week update
                        ' that same object in place.
                        If mTiempoEx.Semana <> mSemanaAct Then mCOlTiempoEx.Add(mTiempoExTmp)
                        mSemanaAct = mTiempoEx.Semana

                    Next
                    ' Reset so the pricing loop below detects week changes from the start.
                    mSemanaAct = 0

                    ' Base daily amount for the weekly exempt budget, chosen by concept 10's
                    ' Exento_UMA flag. Each helper picks its own base from the flag passed to it.
                    Dim mMonto_VEZ As Double = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim mMultU As Integer
                    Dim mHorasExtras_Dobles_Max As Double
                    Dim mTopeHorasDobles As Integer
                    Dim mMontoEX_HORAS_EXTRAS_DOBLES_P_ As Double

                    For Each mTiempoEx In mCOlTiempoEx
                        mMultU = IIf(Mid(mP3.Categoria, 1, 1) = "Q", 10, 5)
                        ' Weekly exempt budget, rebuilt for every week and then drawn down, in
                        ' order, by doubles, festive days, rest days and fixed hours. Example: a
                        ' base of 100 and a category not starting with Q give 5 × 100 = 500.
                        mMontoEX_HORAS_EXTRAS_DOBLES_P_ = (mMonto_VEZ * mMultU)

                        ' Horas extras dobles
                        If mTiempoEx.Semana <> mSemanaAct Then
                            ' The running exempt amount passed to the helpers restarts at a new
                            ' week. mSemanaAct is only updated for weeks that are not truncated,
                            ' so after a truncated week the comparison is still against the last
                            ' priced week.
                            mMontoExIniPer_10 = 0
                        End If

                        ' The multiplier is 1. SUB_HORAS_EXTRAS_DOBLES_P_ and SUB_HORAS_EXTRAS_FIJAS_P_
                        ' ignore it and SUB_FESTIVO_ overwrites it. Only
                        ' SUB_DESCANSO_ uses it, as a multiplier of its cap.
                        mHorasExtras_Dobles_Max = 1

                        ' Cap on hours paid double per week: 18 for categories starting with Q, 9
                        ' otherwise.
                        mTopeHorasDobles = IIf(Mid(mP3.Categoria, 1, 1) = "Q", 18, 9)

                        ' Splits the week's current hours at the cap. Example with a cap of 9: 12
                        ' hours give 9 double and 3 triple, and 7 hours give 7 double and 0
                        ' triple. The values are added to what the merged record already held.
                        mTiempoEx.HorasExtraDobles += IIf(mTiempoEx.HorasExtraActuales >= mTopeHorasDobles, mTopeHorasDobles, mTiempoEx.HorasExtraActuales)
                        mTiempoEx.HorasExtraTriples += IIf(mTiempoEx.HorasExtraActuales >= mTopeHorasDobles, mTiempoEx.HorasExtraActuales - mTopeHorasDobles, 0)

                        ' The flag is read from the week being processed, and decides for that
                        ' week whether anything below is computed.
                        If Not mTiempoEx.IsSemanaTrunca Then

                            ' Passes the running exempt amount so the helper can clip this week's
                            ' exemption. Slot 0 is the paid amount, slot 1 the exempt part and
                            ' slot 3 the running exempt amount after the call.
                            Dim mHrsXtras_P_ = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mTiempoEx.HorasExtraDobles, 0, mHorasExtras_Dobles_Max, mMontoExIniPer_10, .Item("10").Exento_UMA)
                            .Item("10").Cap1 += mTiempoEx.HorasExtraDobles
                            .Item("10").Total += mHrsXtras_P_(0)
                            ' This accumulator is carried forward to the festive, rest and fixed
                            ' calls of the same week.
                            mMontoExIniPer_10 += mHrsXtras_P_(3) ' AcumEx()

                            Dim mMontoExe As Double = mHrsXtras_P_(1)
                            If mMontoExe >= mMontoEX_HORAS_EXTRAS_DOBLES_P_ Then ' Si el monto del exento es mayor o igual a los 5 UMAs
                                ' The exempt part reaches the budget, so only the budget is booked
                                ' and nothing is left for later concepts this week. Example: a
                                ' budget of 500 and an exempt part of 700 book 500.
                                .Item("EX10").Total += mMontoEX_HORAS_EXTRAS_DOBLES_P_
                                .Item("10").Exento += mMontoEX_HORAS_EXTRAS_DOBLES_P_
                                ' Gravado is recomputed from the cumulative Total and Exento, so
                                ' it reflects all weeks priced so far.
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                mMontoEX_HORAS_EXTRAS_DOBLES_P_ = 0
                            Else
                                ' The exempt part is below the budget, so all of it is booked and
                                ' the budget shrinks. Example: a budget of 500 and an exempt part
                                ' of 300 leave 200 for festive days.
                                .Item("EX10").Total += mHrsXtras_P_(1)
                                .Item("10").Exento += mHrsXtras_P_(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                mMontoEX_HORAS_EXTRAS_DOBLES_P_ -= mHrsXtras_P_(1)
                                mMontoEX_HORAS_EXTRAS_DOBLES_P_ = IIf(mMontoEX_HORAS_EXTRAS_DOBLES_P_ <= 0, 0, mMontoEX_HORAS_EXTRAS_DOBLES_P_)
                            End If

                            ' Horas extra Triples
                            Dim mHrsXtras_T_ = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mTiempoEx.HorasExtraTriples)
                            ' Triple hours are fully taxed. The helper leaves slot 1 at 0 and
                            ' Exento is forced to 0, so they never draw on the budget.
                            .Item("11").Cap1 += mTiempoEx.HorasExtraTriples
                            .Item("11").Total += mHrsXtras_T_(0)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            ' Festivos
                            Dim mFestivo_ = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mTiempoEx.FestivoActual, 0, mHorasExtras_Dobles_Max, mMontoExIniPer_10, .Item("17").Exento_UMA)
                            ' Festive days use concept 17's own Exento_UMA flag and a day-scaled
                            ' cap inside the helper, while the exemption booked here is still
                            ' limited by the shared weekly budget.
                            .Item("17").Cap1 += mTiempoEx.FestivoActual
                            .Item("17").Total += mFestivo_(0)
                            mMontoExIniPer_10 += mFestivo_(3) 'AcumEx()

                            mMontoExe = mFestivo_(1)
                            ' With budget left and festive days worked, the exempt amount
                            ' from SUB_FESTIVO_ is booked, cut to the remaining budget, and
                            ' the budget is then spent. When the budget is already 0, nothing is
                            ' exempt and the festive total stays fully taxable.
                            If mMontoExe >= mMontoEX_HORAS_EXTRAS_DOBLES_P_ Or (mMontoEX_HORAS_EXTRAS_DOBLES_P_ > 0 And .Item("17").Total <> 0 And mTiempoEx.FestivoActual > 0) Then
                                If mMontoEX_HORAS_EXTRAS_DOBLES_P_ > 0 Then
                                    .Item("EX17").Total += Min(mFestivo_(1), mMontoEX_HORAS_EXTRAS_DOBLES_P_)
                                    .Item("17").Exento += Min(mFestivo_(1), mMontoEX_HORAS_EXTRAS_DOBLES_P_)
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    mMontoEX_HORAS_EXTRAS_DOBLES_P_ = 0
                                ElseIf .Item("17").Total <> 0 And mMontoExe > 0 Then
                                    .Item("EX17").Total += 0
                                    .Item("17").Exento += 0
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    mMontoEX_HORAS_EXTRAS_DOBLES_P_ = 0
                                End If
                            ElseIf mMontoExe <> 0 Then
                                .Item("EX17").Total += mMontoExe
                                .Item("17").Exento += mMontoExe
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                mMontoEX_HORAS_EXTRAS_DOBLES_P_ -= mMontoExe
                                mMontoEX_HORAS_EXTRAS_DOBLES_P_ = IIf(mMontoEX_HORAS_EXTRAS_DOBLES_P_ <= 0, 0, mMontoEX_HORAS_EXTRAS_DOBLES_P_)
                            ElseIf .Item("17").Total <> 0 And mMontoExe > 0 Then
                                .Item("EX17").Total += 0
                                .Item("17").Exento += 0
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                mMontoEX_HORAS_EXTRAS_DOBLES_P_ = 0
                            End If

                            ' descanso
                            Dim mDescanso_ = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mTiempoEx.DescansoActuales, 0, mHorasExtras_Dobles_Max, mMontoExIniPer_10, .Item("18").Exento_UMA)
                            ' Rest days are priced with nExentos 1, so the helper's cap is five
                            ' bases however many days were worked.
                            .Item("18").Cap1 += mTiempoEx.DescansoActuales
                            .Item("18").Total += mDescanso_(0)
                            mMontoExIniPer_10 += mDescanso_(3) ' AcumEx()

                            mMontoExe = mDescanso_(1)
                            ' Same split as for festive days: the budget is met, the budget is
                            ' partly used, or none is booked. When the budget is already 0, or no
                            ' rest-day exemption arose while concept 18 holds a nonzero total, the
                            ' last branch books nothing and sets the budget to 0.
                            If mMontoExe >= mMontoEX_HORAS_EXTRAS_DOBLES_P_ And mMontoEX_HORAS_EXTRAS_DOBLES_P_ > 0 Then
                                .Item("EX18").Total += mMontoEX_HORAS_EXTRAS_DOBLES_P_
                                .Item("18").Exento += mMontoEX_HORAS_EXTRAS_DOBLES_P_
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                mMontoEX_HORAS_EXTRAS_DOBLES_P_ = 0

                            ElseIf mMontoExe > 0 And mMontoEX_HORAS_EXTRAS_DOBLES_P_ > 0 And mMontoExe < mMontoEX_HORAS_EXTRAS_DOBLES_P_ Then
                                .Item("EX18").Total += mDescanso_(1)
                                .Item("18").Exento += mDescanso_(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                mMontoEX_HORAS_EXTRAS_DOBLES_P_ -= mDescanso_(1)
                                mMontoEX_HORAS_EXTRAS_DOBLES_P_ = IIf(mMontoEX_HORAS_EXTRAS_DOBLES_P_ <= 0, 0, mMontoEX_HORAS_EXTRAS_DOBLES_P_)
                            ElseIf .Item("18").Total <> 0 And mMontoExe >= 0 Then
                                .Item("EX18").Total += 0
                                .Item("18").Exento += 0
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                mMontoEX_HORAS_EXTRAS_DOBLES_P_ = 0
                            End If

                            '-------------------------------------------------------------------
                            ' Horas extra fijas
                            Dim mHorasExtras_fijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mTiempoEx.HorasExtra_fijas, 0, mHorasExtras_Dobles_Max, mMontoExIniPer_10, .Item("10C").Exento_UMA)
                            ' Fixed hours book their exemption into EX10, sharing that total with
                            ' double hours, while Exento and Gravado go to 10C.
                            .Item("10C").Cap1 += mTiempoEx.HorasExtra_fijas
                            .Item("10C").Total += mHorasExtras_fijas(0)
                            ' Slot 1 equals slot 3 in every branch of SUB_HORAS_EXTRAS_FIJAS_P_,
                            ' so the accumulator grows by this week's fixed-hours exemption.
                            mMontoExIniPer_10 += mHorasExtras_fijas(1) ' AcumEx()

                            mMontoExe = mHorasExtras_fijas(1)
                            ' Same budget rules as rest days. This is the last concept to draw on
                            ' the week's budget.
                            If mMontoExe >= mMontoEX_HORAS_EXTRAS_DOBLES_P_ And mMontoEX_HORAS_EXTRAS_DOBLES_P_ > 0 Then
                                .Item("EX10").Total += mMontoEX_HORAS_EXTRAS_DOBLES_P_
                                .Item("10C").Exento += mMontoEX_HORAS_EXTRAS_DOBLES_P_
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                mMontoEX_HORAS_EXTRAS_DOBLES_P_ = 0

                            ElseIf mMontoExe > 0 And mMontoEX_HORAS_EXTRAS_DOBLES_P_ > 0 And mMontoExe < mMontoEX_HORAS_EXTRAS_DOBLES_P_ Then
                                .Item("EX10").Total += mHorasExtras_fijas(1)
                                .Item("10C").Exento += mHorasExtras_fijas(1)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                mMontoEX_HORAS_EXTRAS_DOBLES_P_ -= mHorasExtras_fijas(1)
                                mMontoEX_HORAS_EXTRAS_DOBLES_P_ = IIf(mMontoEX_HORAS_EXTRAS_DOBLES_P_ <= 0, 0, mMontoEX_HORAS_EXTRAS_DOBLES_P_)

                            ElseIf .Item("10C").Total <> 0 And mMontoExe >= 0 Then
                                .Item("EX10").Total += 0
                                .Item("10C").Exento += 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                mMontoEX_HORAS_EXTRAS_DOBLES_P_ = 0
                            End If

                            ' Marks the week as priced. This step is skipped for truncated weeks.
                            mSemanaAct = mTiempoEx.Semana
                        End If
                    Next

                    ' EXEN is added to rather than set, so it keeps any amount it held before.
                    ' EX10 carries both double and fixed hours.
                    .Item("EXEN").Total += .Item("EX10").Total

                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Prices double hours and splits them into exempt and taxed parts. Slot 0 is the total paid,
    ''' slot 1 the exempt part, slot 2 the taxed part and slot 3 the running exempt amount including
    ''' AcumEx.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mHrsXtras(4) As Double
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP3 As CLS_PERIODO = mPERIODO

            If Horas > 0 Then
                Dim mMontoExeVeces As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mMult As Double = IIf(Mid(mP3.Categoria, 1, 1) = "Q", 10, 5)
                ' The cap is the base times 10 for categories starting with Q and times 5
                ' otherwise, matching the caller's weekly budget.
                Dim mMontoEx As Double = mMontoExeVeces * mMult

                ' The hourly rate is the daily wage over 8 hours, doubled. Example: a daily wage
                ' of 400 and 9 hours give 400 / 8 × 2 × 9 = 900.
                Dim mMontoTotal = mT.SueldoDiario() / 8 * 2 * (Horas)
                mHrsXtras(0) = mMontoTotal

                ' At or below SalarioMinimoDf the whole amount is exempt; otherwise half is
                ' exempt, up to the cap. Example with a cap of 500: a total of 900 gives an exempt
                ' half of 450 and a taxed part of 450, while a total of 1200 gives 500 exempt and
                ' 700 taxed.
                If mT.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mHrsXtras(1) = mMontoTotal
                    mHrsXtras(3) = mMontoTotal
                Else
                    If mMontoTotal / 2 <= mMontoEx Then
                        mHrsXtras(1) = mMontoTotal / 2
                        mHrsXtras(2) = mMontoTotal / 2
                        mHrsXtras(3) = mMontoTotal / 2
                    Else
                        mHrsXtras(1) = mMontoEx
                        mHrsXtras(2) = mMontoTotal - mMontoEx
                        mHrsXtras(3) = mMontoEx
                    End If
                End If

                ' Clips against what was already exempted this week. Example: AcumEx 300, slot 3
                ' of 450 and a cap of 500 make the exempt part 200 and slot 3 500.
                If AcumEx + mHrsXtras(3) > mMontoEx Then
                    mHrsXtras(1) = mMontoEx - AcumEx
                    If mHrsXtras(1) < 0 Then
                        mHrsXtras(1) = 0
                    End If
                    mHrsXtras(3) = mMontoEx
                Else
                    mHrsXtras(3) = (AcumEx + mHrsXtras(3))
                End If

            End If
            ' Zero or negative hours return an array of zeros. If an exception occurs before this
            ' assignment, the function returns Nothing after the message.
            SUB_HORAS_EXTRAS_DOBLES_P_ = mHrsXtras
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices triple hours at the daily wage / 8 × 3 per hour with no exemption: slots 0 and 2 hold
    ''' the amount and slot 1 stays 0. Example: a wage of 400 and 3 hours give 450.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim mHrsXtras(3) As Double
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            If Horas > 0 Then
                mHrsXtras(0) = mT.SueldoDiario() / 8 * 3 * (Horas)
                mHrsXtras(2) = mHrsXtras(0)
                mHrsXtras(2) = mHrsXtras(0)
            End If
            SUB_HORAS_EXTRAS_TRIPLES_01_ = mHrsXtras
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices festive days at twice the daily wage per day. It uses the same exempt and taxed split
    ''' and AcumEx clip as double hours, but with a cap of five bases per started day.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mHrsXtras(4) As Double
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            If Dias > 0 Then
                Dim VarMontoEXUMAS As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The nExentos argument is overwritten by the days rounded up: 1.5 gives 2 and 2
                ' gives 2.
                nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))

                ' Example: a base of 100 and 1.5 days give a cap of 500 × 2 = 1000.
                Dim mMontoEx As Double = (VarMontoEXUMAS * 5) * nExentos

                ' Example: a daily wage of 400 and 1.5 days give 400 × 2 × 1.5 = 1200, so the half
                ' of 600 is exempt under a cap of 1000.
                Dim mMontoTotal = (mT.SueldoDiario() * 2) * Dias
                mHrsXtras(0) = mMontoTotal

                If mT.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mHrsXtras(1) = mMontoTotal
                    mHrsXtras(3) = mMontoTotal
                Else
                    If mMontoTotal / 2 <= mMontoEx Then
                        mHrsXtras(1) = mMontoTotal / 2
                        mHrsXtras(2) = mMontoTotal / 2
                        mHrsXtras(3) = mMontoTotal / 2
                    Else
                        mHrsXtras(1) = mMontoEx
                        mHrsXtras(2) = mMontoTotal - mMontoEx
                        mHrsXtras(3) = mMontoEx
                    End If
                End If


                ' Same clip as for double hours, but against the day-based cap, so AcumEx built up
                ' by double hours reduces the festive exemption.
                If AcumEx + mHrsXtras(3) > mMontoEx Then
                    mHrsXtras(1) = mMontoEx - AcumEx
                    If mHrsXtras(1) < 0 Then
                        mHrsXtras(1) = 0
                    End If
                    mHrsXtras(3) = mMontoEx
                Else
                    mHrsXtras(3) = AcumEx + mHrsXtras(3)
                End If
            End If
            SUB_FESTIVO_ = mHrsXtras
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices rest days like festive days, but the cap is five bases times the nExentos argument
    ''' and there is no AcumEx clip, so slot 3 holds only this call's exempt part. Example: nExentos
    ''' 1, a base of 100, a wage of 400 and 2 days give a total of 1600, whose half of 800 exceeds
    ''' 500, so 500 is exempt and 1100 taxed.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mHrsXtras(4) As Double
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            If Dias > 0 Then
                Dim mMontoEx As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos

                Dim mMontoTotal = (mT.SueldoDiario() * 2) * Dias
                mHrsXtras(0) = mMontoTotal

                If mT.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mHrsXtras(1) = mMontoTotal
                    mHrsXtras(3) = mMontoTotal
                Else
                    If mMontoTotal / 2 <= mMontoEx Then
                        mHrsXtras(1) = mMontoTotal / 2
                        mHrsXtras(2) = mMontoTotal / 2
                        mHrsXtras(3) = mMontoTotal / 2
                    Else
                        mHrsXtras(1) = mMontoEx
                        mHrsXtras(2) = mMontoTotal - mMontoEx
                        mHrsXtras(3) = mMontoEx
                    End If
                End If
            End If
            SUB_DESCANSO_ = mHrsXtras
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices fixed overtime at the daily wage / 7 per hour, doubled, with a cap of five bases
    ''' whatever the category and no AcumEx clip. Example: a wage of 350 and 4 hours give 50 × 2 × 4
    ''' = 400, and above the minimum 200 is exempt.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mHrsXtras(4) As Double
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            If Horas > 0 Then
                Dim mMontoEx As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5

                Dim mMontoTotal = mT.SueldoDiario() / 7 * 2 * (Horas)
                mHrsXtras(0) = mMontoTotal

                If mT.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mHrsXtras(1) = mMontoTotal
                    mHrsXtras(3) = mMontoTotal
                Else
                    If mMontoTotal / 2 <= mMontoEx Then
                        mHrsXtras(1) = mMontoTotal / 2
                        mHrsXtras(2) = mMontoTotal / 2
                        mHrsXtras(3) = mMontoTotal / 2
                    Else
                        mHrsXtras(1) = mMontoEx
                        mHrsXtras(2) = mMontoTotal - mMontoEx
                        mHrsXtras(3) = mMontoEx
                    End If
                End If
            End If
            SUB_HORAS_EXTRAS_FIJAS_P_ = mHrsXtras
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

#Region "INCAPACIDAD"

#End Region

    ''' <summary>
    ''' Prices double shifts. With Capturado, Cap1 shifts at twice the daily wage come first, then a
    ''' Cap2 amount taken as is, else 0; without Capturado only Cap1 is used. The result is fully
    ''' taxed. Example: Cap1 of 1.5 and a wage of 400 give 1200.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTD As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mTD.Item("15").Capturado = True Then
                If mTD.Item("15").Cap1 <> 0 Then
                    mTD.Item("15").Total = mTD.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario() * 2)
                ElseIf mTD.Item("15").Cap2 <> 0 Then
                    mTD.Item("15").Total = mTD.Item("15").Cap2
                Else
                    mTD.Item("15").Total = 0
                End If
            Else
                mTD.Item("15").Total = mTD.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario() * 2)
            End If
            mTD.Item("15").Exento = 0
            mTD.Item("15").Gravado = mTD.Item("15").Total - mTD.Item("15").Exento
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_ : " & ex.Message)
        End Try
    End Function

#Region "FESTIVO TRABAJADO"

    ''' <summary>
    ''' Prices festive days worked without the weekly budget: Cap1 days at twice the wage, plus Cap2
    ''' added as an amount. The base follows AplicaUma being "SI" rather than the Exento_UMA flag
    ''' used in p_10_HORAS_EXTRAS_.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mFT As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS

                Dim mExento_uma As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                .Item("17").Total = .Item("17").Cap1 * mFT.SueldoDiario * 2 + .Item("17").Cap2
                ' PGR1 is added to, so each call adds this total again.
                .Item("PGR1").Total += .Item("17").Total

                .Item("17").Exento = 0

                ' Half the total is exempt, capped at five bases below 2 days and ten bases from 2
                ' days. Example with a base of 100 and a wage of 400: Cap1 of 1 gives a total of
                ' 800 and 400 exempt under a cap of 500, while Cap1 of 3 gives 2400, whose half of
                ' 1200 exceeds 1000, so 1000 is exempt.
                If .Item("17").Cap1 < 2 Then
                    If (.Item("17").Total / 2) > (mExento_uma * 5) Then
                        .Item("17").Exento = (mExento_uma * 5)
                    Else
                        .Item("17").Exento = (.Item("17").Total / 2)
                    End If
                Else
                    If (.Item("17").Total / 2) > (mExento_uma * 10) Then
                        .Item("17").Exento = (mExento_uma * 10)
                    Else
                        .Item("17").Exento = (.Item("17").Total / 2)
                    End If
                End If
                ' EX17 is set rather than added to, replacing any festive exemption already booked
                ' in the same collection.
                .Item("EX17").Total = .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "DESCANSO TRABAJADO"

    ''' <summary>
    ''' Applies the same exempt rule as concept 17 to rest days worked, without touching PGR1. Total
    ''' is only recomputed when Capturado; otherwise the existing Total is split as it stands.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mFT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP3 As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                Dim mExento_uma As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If .Item("18").Capturado = True Then
                    If .Item("18").Cap1 <> 0 Then
                        ' Cap1 days take precedence over a Cap2 amount; unlike concept 17, the two
                        ' are not summed.
                        .Item("18").Total = .Item("18").Cap1 * mFT.SueldoDiario * 2
                    ElseIf .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = (.Item("18").Cap2)
                    Else
                        .Item("18").Total = 0
                    End If
                End If

                .Item("18").Exento = 0
                If .Item("18").Cap1 < 2 Then
                    If (.Item("18").Total / 2) > (mExento_uma * 5) Then
                        .Item("18").Exento = (mExento_uma * 5)
                    Else
                        .Item("18").Exento = (.Item("18").Total / 2)
                    End If
                Else
                    If (.Item("18").Total / 2) > (mExento_uma * 10) Then
                        .Item("18").Exento = (mExento_uma * 10)
                    Else
                        .Item("18").Exento = (.Item("18").Total / 2)
                    End If
                End If
                ' EX18 is overwritten in the same way as EX17.
                .Item("EX18").Total = .Item("18").Exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
