' Computes payroll amounts for overtime, holidays and rest days worked, restaurant vouchers and
' double shifts, writing each result into a shared concept collection keyed by strings such as
' "10", "17" or "EX10". Each result is split into an exempt part and a taxable part, capped by
' multiples of a daily base taken from gPARAMS02: the UMA daily value or the minimum wage,
' depending on a per-concept flag. p_10_HORAS_EXTRAS_ merges overtime rows into one record per
' week. For each week it calls the private helpers, which return arrays of amount, exempt, taxed
' and running exempt, and it spends one weekly exempt budget on overtime, holiday and rest pay in
' that order. Every function catches its own exceptions and shows them in a message box, and none
' of the public functions assigns a return value, so callers always receive Nothing.
Imports LORVAVEX.ESPIRIT.CALCULO.CLASSES
Imports Espirit_INVERT

Partial Public Class CLS_ZENROZO
    Implements I_FORMULARIO


#Region "HORAS EXTRAS"
    ''' <summary>
    ''' Prices overtime, holiday and rest-day time week by week from the rows in mCONCEPTOSHrs,
    ''' adding amounts, exempt and taxed parts to concepts 10, 11, 17 and 18 and their EX
    ''' counterparts, then adding the exempt totals into EXEN.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' With no rows, nothing is reset or written and the caller gets Nothing.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try

            With mPERIODO
                With mCONCEPTOS
                    '-----------------CONFIGURACION DE DATOS------------------
                    .Item("10").Total = 0
                    ' Only these three totals are reset here; Cap1 and Exento of 10, and all
                    ' values of 17, 18, EX17 and EX18, are added to below, so they build on
                    ' whatever they held on entry.
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    ' Running exempt amount passed into each helper and replaced by slot 3 of its
                    ' result, so dobles, festivo and descanso within one week share one
                    ' accumulator.
                    Dim SalarioAcumEx As Double = 0
                    '---------------------------------------------------------
                    Dim IE As CLS_TIEMPoEXTRA
                    Dim aux As CLS_TIEMPoEXTRA
                    ' Holds one aggregate per week, keyed by the week number as text.
                    Dim Cc As CLS_TIEMPoEXTRA_COLLECTION = New CLS_TIEMPoEXTRA_COLLECTION
                    Dim SEMANAX As Integer = 0
                    ' Counts input rows, not weeks; it later becomes Semanas for the helpers.
                    Dim CONTADOR As Integer = 0
                    For Each IE In mCONCEPTOSHrs
                        CONTADOR = CONTADOR + 1
                        ' Only consecutive rows with the same week are merged, so the rows are
                        ' expected in week order; SEMANAX starts at 0 and then follows the week of
                        ' the previous row.
                        If IE.Semana <> SEMANAX Then
                            aux = New CLS_TIEMPoEXTRA
                            aux.ClaveConcepto = IE.Semana.ToString
                        Else
                            ' Same week as the previous row: fetch the aggregate created for it
                            ' and keep adding to it.
                            aux = Cc(IE.Semana.ToString)
                        End If
                        With aux
                            .DescansoActuales += IE.DescansoActuales
                            .DescansoAnteriores += IE.DescansoAnteriores
                            .DescansoTotal += IE.DescansoTotal
                            .FestivoActual += IE.FestivoActual
                            .FestivoAnteriores += IE.FestivoAnteriores
                            .FestivoTotal += IE.FestivoTotal
                            .HorasExtraActuales += IE.HorasExtraActuales
                            .HorasExtraAnteriores += IE.HorasExtraAnteriores
                            .HorasExtraTotales += IE.HorasExtraTotales
                            .HorasExtra_fijas += IE.HorasExtra_fijas
                            .ClavePeriodo = IE.ClavePeriodo
                            .Semana = IE.Semana
                            ' ORing makes a single truncated row mark its whole week as truncated.
                            .IsSemanaTrunca = .IsSemanaTrunca Or IE.IsSemanaTrunca
                        End With
                        ' Added to Cc only when created, so a week's aggregate is stored once even
                        ' though several rows feed it.
                        If IE.Semana <> SEMANAX Then Cc.Add(aux)
                        SEMANAX = IE.Semana
                    Next


                    SEMANAX = 0
                    ' The base is chosen from concept 10's flag once and used for the whole weekly
                    ' budget, including the holiday and rest parts.
                    Dim m_Tope As Double = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim Semanas As Double
                    Dim DiasProporcionales As Integer
                    For Each IE In Cc
                        ' Declared inside the loop, so each week starts with a fresh exempt budget
                        ' of five daily bases, e.g. a base of 100 gives 500. Dobles, festivo and
                        ' descanso draw from it in that order.
                        Dim SumTop As Double = m_Tope * 5
                        ' A new week restarts the running exempt amount the helpers accumulate.
                        If IE.Semana <> SEMANAX Then
                            SalarioAcumEx = 0
                        End If

                        With mPERIODO
                            ' Semanas is the total row count. The dobles helper ignores it, the
                            ' festivo helper recomputes its own value, and only the descanso
                            ' helper multiplies its cap by it.
                            Semanas = CONTADOR
                            DiasProporcionales = IIf(Mid(.Categoria, 1, 1) = "Q", 18, 9)
                        End With

                        ' The first nine extra hours of a week are paid double and the rest
                        ' triple, e.g. 12 hours give 9 double and 3 triple.
                        Dim XX As Integer = 9
                        IE.HorasExtraDobles += IIf(IE.HorasExtraActuales >= XX, XX, IE.HorasExtraActuales)
                        IE.HorasExtraTriples += IIf(IE.HorasExtraActuales >= XX, IE.HorasExtraActuales - XX, 0)
                        ' A week with any row marked truncated is not priced.
                        If IE.IsSemanaTrunca = False Then
                            Dim lMontos_1() As Double
                            ' Result slots: 0 is the amount, 1 the exempt part, 2 the taxed part
                            ' and 3 the running exempt amount.
                            lMontos_1 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, IE.HorasExtraDobles, 0, Semanas, SalarioAcumEx, .Item("10").Exento_UMA)
                            mCONCEPTOS.Item("10").Cap1 += IE.HorasExtraDobles
                            mCONCEPTOS.Item("10").Total += lMontos_1(0)
                            SalarioAcumEx = lMontos_1(3)
                            Dim TOTALHORASEXTRAS = lMontos_1(1)
                            ' The exempt part counted here is limited to what is left of the
                            ' weekly budget. If the helper's exempt part reaches the budget, the
                            ' whole remainder is used and nothing is left for festivo or descanso.
                            If TOTALHORASEXTRAS >= SumTop Then
                                mCONCEPTOS.Item("EX10").Total += SumTop
                                mCONCEPTOS.Item("10").Exento += SumTop
                                mCONCEPTOS.Item("10").Gravado = mCONCEPTOS.Item("10").Total - mCONCEPTOS.Item("10").Exento
                                SumTop = 0
                            Else
                                mCONCEPTOS.Item("EX10").Total += lMontos_1(1)
                                mCONCEPTOS.Item("10").Exento += lMontos_1(1)
                                mCONCEPTOS.Item("10").Gravado = mCONCEPTOS.Item("10").Total - mCONCEPTOS.Item("10").Exento
                                SumTop -= lMontos_1(1)
                                SumTop = IIf(SumTop <= 0, 0, SumTop)
                            End If
                            Dim lMontos_2() As Double
                            ' Triple hours are fully taxable; their Exento is forced to 0, so
                            ' Gravado equals Total.
                            lMontos_2 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, IE.HorasExtraTriples)
                            mCONCEPTOS.Item("11").Cap1 += IE.HorasExtraTriples
                            mCONCEPTOS.Item("11").Total += lMontos_2(0)
                            mCONCEPTOS.Item("11").Exento = 0
                            mCONCEPTOS.Item("11").Gravado = mCONCEPTOS.Item("11").Total - mCONCEPTOS.Item("11").Exento
                            Dim lMontosFestivo() As Double
                            ' Holiday pay uses concept 17's own flag for its helper cap, but its
                            ' exemption still comes out of the overtime budget SumTop.
                            lMontosFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, IE.FestivoActual, 0, Semanas, SalarioAcumEx, .Item("17").Exento_UMA)
                            mCONCEPTOS.Item("17").Cap1 += IE.FestivoActual
                            mCONCEPTOS.Item("17").Total += lMontosFestivo(0)
                            SalarioAcumEx = lMontosFestivo(3)
                            Dim aux7 = lMontosFestivo(1)
                            ' Branches: budget left and exemption at least as large takes the
                            ' remainder. Budget exhausted adds no exemption. A nonzero exemption
                            ' below the budget is taken whole. A zero exemption falls to the last
                            ' branch.
                            If aux7 >= SumTop Then
                                If SumTop > 0 Then
                                    mCONCEPTOS.Item("EX17").Total += SumTop
                                    mCONCEPTOS.Item("17").Exento += SumTop
                                    mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                                    SumTop = 0
                                Else
                                    ' With no budget left, nothing is added to the exempt totals;
                                    ' Gravado is only recomputed so it matches the new Total.
                                    If mCONCEPTOS.Item("17").Total <> 0 Then
                                        mCONCEPTOS.Item("EX17").Total += 0
                                        mCONCEPTOS.Item("17").Exento += 0
                                        mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                                        SumTop = 0
                                    End If
                                End If
                            ElseIf aux7 <> 0 Then
                                mCONCEPTOS.Item("EX17").Total += aux7
                                mCONCEPTOS.Item("17").Exento += aux7
                                mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                                SumTop -= aux7
                                SumTop = IIf(SumTop <= 0, 0, SumTop)
                            Else
                                ' A zero holiday exemption while concept 17 already carries a
                                ' total sets SumTop to 0, so the rest-day step below gets no
                                ' exemption in this week.
                                If mCONCEPTOS.Item("17").Total <> 0 Then
                                    mCONCEPTOS.Item("EX17").Total += 0
                                    mCONCEPTOS.Item("17").Exento += 0
                                    mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                                    SumTop = 0
                                End If
                            End If


                            Dim lMontosDesc() As Double
                            ' Rest-day pay passes Semanas, the input row count, which the descanso
                            ' helper uses to scale its cap.
                            lMontosDesc = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, IE.DescansoActuales, 0, Semanas, SalarioAcumEx, .Item("18").Exento_UMA)
                            mCONCEPTOS.Item("18").Cap1 += IE.DescansoActuales
                            mCONCEPTOS.Item("18").Total += lMontosDesc(0)
                            SalarioAcumEx = lMontosDesc(3)
                            Dim aux8 = lMontosDesc(1)
                            If aux8 >= SumTop Then
                                mCONCEPTOS.Item("EX18").Total += SumTop
                                mCONCEPTOS.Item("18").Exento += SumTop
                                mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento
                                SumTop = 0
                            Else
                                mCONCEPTOS.Item("EX18").Total += lMontosDesc(1)
                                mCONCEPTOS.Item("18").Exento += lMontosDesc(1)
                                mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento
                                SumTop -= lMontosDesc(1)
                                SumTop = IIf(SumTop <= 0, 0, SumTop)
                            End If
                            ' SEMANAX is updated only for priced weeks; truncated weeks leave it
                            ' untouched.
                            SEMANAX = IE.Semana
                        End If
                    Next


                    ' EXEN is increased by the full EX totals, including any values EX17 and EX18
                    ' held before this call.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With
            End With
        Catch ex As Exception
            ' Any failure stops the remaining weeks and leaves concepts partly updated. This
            ' includes a helper that returned Nothing, whose indexing raises here.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices double-time hours. It returns the amount, its exempt and taxed parts, and the running
    ''' exempt amount capped at TOPE; all slots stay 0 when Horas is not positive.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal Horas As Double,
                                         ByVal MontoAnterior As Double,
                                         ByVal nExentos As Integer,
                                         ByVal AcumEx As Double,
                                         ByVal ExentoUMA As Boolean
                                         ) As Double()
        Dim mMontos(4) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Dim m_Tope As Double = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Categories starting with "Q" get a cap of ten daily bases, all others five.
                    Dim AUX As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                    Dim TOPE As Double = m_Tope * AUX


                    ' Hourly rate is the daily salary over 8, doubled, e.g. 800 daily and 9 hours
                    ' give 800/8*2*9 = 1800.
                    mMontos(0) = .SueldoDiario / 8 * 2 * Horas
                    ' Earners at or below the minimum wage have the whole amount exempt, and slot
                    ' 2 stays 0.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mMontos(1) = mMontos(0)
                        mMontos(3) = mMontos(0)
                    ElseIf mMontos(0) / 2 <= TOPE Then
                        mMontos(1) = mMontos(0) / 2
                        mMontos(2) = mMontos(0) / 2
                        mMontos(3) = mMontos(0) / 2
                    Else
                        mMontos(1) = TOPE
                        mMontos(2) = mMontos(0) - TOPE
                        mMontos(3) = TOPE
                    End If
                    ' Caps the week's running exempt at TOPE. With AcumEx 300 and 500 new exempt,
                    ' slot 1 becomes 500-300 = 200 and slot 3 becomes 500; slot 2 is not adjusted.
                    If (AcumEx + mMontos(3) > TOPE) Then
                        mMontos(1) = TOPE - AcumEx
                        If (mMontos(1) < 0) Then mMontos(1) = 0
                        mMontos(3) = TOPE
                    Else
                        mMontos(3) = AcumEx + mMontos(3)
                    End If
                End If
                Return mMontos
            End With
        Catch ex As Exception
            ' On failure the message is shown and the function returns Nothing.
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices triple-time hours at the daily salary over 8 times 3. Slot 2 holds the whole amount
    ''' as taxed and slot 1 stays 0, e.g. 800 daily and 3 hours give 900.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal Horas As Double
                                                  ) As Double()
        Dim mMontos(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    mMontos(0) = .SueldoDiario / 8 * 3 * Horas
                    mMontos(2) = mMontos(0)

                    mMontos(2) = mMontos(0)
                End If
                Return mMontos
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "DIAS FESTIVOS Y DESCANSOS"
    ''' <summary>
    ''' Prices holidays worked at twice the daily salary per day, with the same split and
    ''' running-exempt cap as the double-time helper. The cap is five daily bases per started day.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal Dias As Double,
                                  ByVal MontoAnterior As Double,
                                  ByVal nExentos As Double,
                                  ByVal AcumEx As Double,
                                  ByVal ExentoUMA As Boolean
                                  ) As Double()
        Dim mMontos(4) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim Tope As Double = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' nExentos is overwritten with Dias rounded up, so 1.5 days gives 2 and 2 days
                    ' gives 2; the value passed in is ignored.
                    nExentos = IIf((Dias - Convert.ToDouble(Decimal.Truncate(Dias))) > 0, (Decimal.Truncate(Dias) + 1), Decimal.Truncate(Dias))
                    Tope = Tope * 5 * nExentos
                    mMontos(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mMontos(1) = mMontos(0)
                        mMontos(3) = mMontos(0)
                    ElseIf mMontos(0) / 2 <= Tope Then
                        mMontos(1) = mMontos(0) / 2
                        mMontos(2) = mMontos(0) / 2
                        mMontos(3) = mMontos(0) / 2
                    Else
                        mMontos(1) = Tope
                        mMontos(2) = mMontos(0) - Tope
                        mMontos(3) = Tope
                    End If
                    ' Same accumulation rule as for double time, but against this helper's own
                    ' Tope.
                    If (AcumEx + mMontos(3) > Tope) Then
                        mMontos(1) = Tope - AcumEx
                        If (mMontos(1) < 0) Then mMontos(1) = 0
                        mMontos(3) = Tope
                    Else
                        mMontos(3) = AcumEx + mMontos(3)
                    End If
                End If
                Return mMontos
            End With

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices rest days worked at twice the daily salary per day. The cap is five daily bases times
    ''' the nExentos supplied by the caller.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal Dias As Double,
                                ByVal MontoAnterior As Double,
                                ByVal nExentos As Double,
                                ByVal AcumEx As Double,
                                ByVal ExentoUMA As Boolean
                                ) As Double()
        Dim mMontos(4) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim Dia__ As Double = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' With nExentos 0 the cap is 0, so a salary above the minimum wage gets no
                    ' exempt part.
                    Dim Tope = Dia__ * 5 * nExentos
                    mMontos(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mMontos(1) = mMontos(0)
                        mMontos(3) = mMontos(0)
                    ElseIf mMontos(0) / 2 <= Tope Then
                        mMontos(1) = mMontos(0) / 2
                        mMontos(2) = mMontos(0) / 2
                        mMontos(3) = mMontos(0) / 2
                    Else
                        mMontos(1) = Tope
                        mMontos(2) = mMontos(0) - Tope
                        mMontos(3) = Tope
                    End If
                    If (AcumEx + mMontos(3) > Tope) Then
                        mMontos(1) = Tope - AcumEx
                        If (mMontos(1) < 0) Then mMontos(1) = 0
                        mMontos(3) = Tope
                    Else
                        mMontos(3) = AcumEx + mMontos(3)
                    End If
                End If
                Return mMontos
            End With

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Prices fixed overtime hours at the daily salary over 7, doubled, with at most five daily
    ''' bases exempt. Unlike the other helpers it does not apply AcumEx, so slot 3 is only this
    ''' call's exempt part.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal Horas As Double,
                                ByVal MontoAnterior As Double,
                                ByVal nExentos As Integer,
                                ByVal AcumEx As Double,
                                ByVal ExentoUMA As Boolean
                                ) As Double()
        Dim mMontos(4) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Dim Baux = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5
                    mMontos(0) = .SueldoDiario / 7 * 2 * Horas
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mMontos(1) = mMontos(0)
                        mMontos(3) = mMontos(0)
                    ElseIf mMontos(0) / 2 <= Baux Then
                        mMontos(1) = mMontos(0) / 2
                        mMontos(2) = mMontos(0) / 2
                        mMontos(3) = mMontos(0) / 2
                    Else
                        mMontos(1) = Baux
                        mMontos(2) = mMontos(0) - Baux
                        mMontos(3) = Baux
                    End If
                End If
                Return mMontos
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function
#Region "TIKETS RESTAURANTE"
    ''' <summary>
    ''' Sets the restaurant voucher concept from the captured amount, capping its exempt part by a
    ''' base prorated over the days paid in the period.
    ''' </summary>
    Public Function p_12_TiketRestaurant(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                Dim TOPE As Double = IIf(.Item("12").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The monthly base is 30.4 daily bases, then prorated by the paid days, e.g. a
                ' base of 100 over 15 days gives 100*30.4/30*15 ≈ 1520.
                TOPE = TOPE * 30.4
                TOPE = (TOPE / 30) * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)
                If .Item("12").Capturado = True Then
                    ' Only captured vouchers in a month-start period are written; otherwise
                    ' concepts 12, 67 and EX12 keep their previous values.
                    If mPERIODO.IsMesInicio = True Then
                        .Item("12").Total = .Item("12").Cap1
                        ' Concept 67 receives the same captured amount as concept 12.
                        .Item("67").Total = .Item("12").Cap1
                        If .Item("12").Total > TOPE Then
                            .Item("12").Exento = TOPE
                            .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                        Else
                            .Item("12").Exento = .Item("12").Total
                            .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                        End If
                        .Item("EX12").Total = .Item("12").Exento
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_TiketRestaurant : " & ex.Message)
        End Try
    End Function

#End Region
#Region "TURNOS DOBLES"
    ''' <summary>
    ''' Prices double shifts as a count in Cap1 at twice the daily salary, or as a fixed amount in
    ''' Cap2 when Cap1 is 0 and the concept is captured.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                        ) As Object
        Try
            With mCONCEPTOS
                If .Item("15").Capturado = True Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = (.Item("15").Cap1 * ((mTRABAJADOR.SueldoDiario) * 2))
                    ElseIf .Item("15").Cap2 <> 0 Then
                        .Item("15").Total = .Item("15").Cap2
                    Else
                        .Item("15").Total = 0
                    End If
                Else 'Caso de que se capture un doble conceptos
                    ' A concept that is not captured is still priced from Cap1, so a Cap1 of 0
                    ' gives a Total of 0.
                    .Item("15").Total = (.Item("15").Cap1 * ((mTRABAJADOR.SueldoDiario) * 2))
                End If
                ' Double shifts are fully taxable.
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "DESCANSOS LABORADOS"
    ''' <summary>
    ''' Prices holidays worked from a day count (Cap1) plus an extra amount (Cap2), adds the total
    ''' to PGR1 and splits exempt from taxed. Its assignments replace any concept 17 and EX17 values
    ''' written earlier by p_10_HORAS_EXTRAS_.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                         ) As Object
        Try
            With mCONCEPTOS
                Dim TOPE As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                .Item("PGR1").Total += .Item("17").Total
                .Item("17").Exento = 0
                ' Half the total is exempt, capped at five daily bases below 2 days and ten from 2
                ' days, e.g. 1 day at 500 daily gives 1000, and with a base of 100 the full 500
                ' half is exempt.
                If .Item("17").Cap1 < 2 Then
                    If (.Item("17").Total / 2) > (TOPE * 5) Then
                        .Item("17").Exento = TOPE * 5
                    Else
                        .Item("17").Exento = (.Item("17").Total / 2)
                    End If
                Else
                    If (.Item("17").Total / 2) > (TOPE * 10) Then
                        .Item("17").Exento = TOPE * 10
                    Else
                        .Item("17").Exento = (.Item("17").Total / 2)
                    End If
                End If
                .Item("EX17").Total = .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "DESCANSOS TRABAJADO"
    ''' <summary>
    ''' Prices rest days worked like the double-shift concept and splits exempt from taxed with the
    ''' same caps as concept 17, without touching PGR1.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                         ) As Object
        Try
            With mCONCEPTOS
                Dim TOPE As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' When not captured, Total keeps its previous value and only the exempt split
                ' below is recomputed from it.
                If .Item("18").Capturado = True Then
                    If .Item("18").Cap1 <> 0 Then
                        .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2
                    ElseIf .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    Else
                        .Item("18").Total = 0
                    End If
                End If
                .Item("18").Exento = 0
                ' Cap1 below 2 allows up to five daily bases exempt, and ten otherwise; the exempt
                ' part is never more than half the total.
                If .Item("18").Cap1 < 2 Then
                    If (.Item("18").Total / 2) > (TOPE * 5) Then
                        .Item("18").Exento = TOPE * 5
                    Else
                        .Item("18").Exento = (.Item("18").Total / 2)
                    End If
                Else
                    If (.Item("18").Total / 2) > (TOPE * 10) Then
                        .Item("18").Exento = TOPE * 10
                    Else
                        .Item("18").Exento = (.Item("18").Total / 2)
                    End If
                End If
                .Item("EX18").Total = .Item("18").Exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
#End Region
End Class
