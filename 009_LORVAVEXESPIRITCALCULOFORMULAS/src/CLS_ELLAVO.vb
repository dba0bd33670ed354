' Computes individual payroll concepts for one worker in one period. Each method reads captured
' inputs (Capturado, Cap1, Cap2) from the concept collection and writes the concept's Total,
' Exento and Gravado back into it. Every public p_ method also adds to the shared PGR1
' accumulator, and exempt parts of overtime, holidays, rest days and the retroactive concept are
' added to EXEN; these accumulators are only added to here, never reset. p_10_HORAS_EXTRAS_ merges
' overtime records by week and runs each week through private helpers that return amount arrays,
' with one exemption cap per week shared by its categories in a fixed order. Errors are caught in
' each method and shown in a message box instead of being propagated.
Imports System.Windows.Forms

Partial Public Class CLS_ELLAVO

    ''' <summary>
    ''' Pays Cap1 days at the daily salary plus the flat amount Cap2, but only when the concept was
    ''' captured; otherwise the existing Total is kept. Example: Cap1 = 3, SueldoDiario = 400 and
    ''' Cap2 = 50 give 3 * 400 + 50 = 1250. The declaration has no return type and no return value
    ''' is assigned, so callers receive Nothing.
    ''' </summary>
    Public Function p_07_NivelacionPuesto(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1 * mTRABAJADOR.SueldoDiario + .Item("07").Cap2
                End If

                ' PGR1 receives the Total even when it was not recomputed, so calling this twice
                ' in one calculation adds it twice.
                .Item("PGR1").Total += .Item("07").Total

                ' The concept is fully taxable: Exento is forced to zero, so Gravado equals Total.
                .Item("07").Exento = 0#
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With

        Catch ex As Exception
            ' The error is reported and swallowed, so the caller continues with whatever values
            ' were already written.
            MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as p_07 except that each Cap1 day is paid at double the daily salary: Cap1 = 1,
    ''' SueldoDiario = 400 and Cap2 = 0 give 800.
    ''' </summary>
    Public Function p_08_DescDespensa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2) + .Item("08").Cap2
                End If

                .Item("PGR1").Total += .Item("08").Total

                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Handles overtime, worked holidays, worked rest days and fixed overtime. It first merges the
    ''' records by week. Then, for each week that is not truncated, it prices the amounts through
    ''' the SUB_ helpers and splits them into exempt and taxable parts under a weekly cap of five
    ''' times the GetSalarioMinimo_ value. The categories spend that cap in order: doubles,
    ''' holidays, rest days, then fixed hours. A category later in that order only gets the
    ''' exemption the earlier ones left.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Without overtime records nothing is touched, not even the resets below.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim nSemana As Integer
                    Dim oHoras As CLS_TIEMPoEXTRA
                    Dim oHoras0 As CLS_TIEMPoEXTRA

                    ' Only 10, EX10 and 11 are reset here; 17, 18, 10C, EX17 and EX18 are only
                    ' added to, so their starting values come from outside this method.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    Dim AcumExentos As Double = 0
                    Dim ColHorasExtra As New CLS_TIEMPoEXTRA_COLLECTION
                    ' nItems counts raw records, not weeks; it later becomes the count argument
                    ' that multiplies the helpers' own cap.
                    Dim nItems As Integer = 0
                    For Each oHoras In mCONCEPTOSHrs
                        nItems += 1
                        ' A record joins the current group only when its week equals nSemana, the
                        ' week of the record before it. Records of one week must therefore be
                        ' adjacent to be merged. Each group is keyed by its week number as text.
                        If oHoras.Semana <> nSemana Then
                            oHoras0 = New CLS_TIEMPoEXTRA
                            oHoras0.ClaveConcepto = oHoras.Semana.ToString
                        Else
                            ' The lookup relies on the group having been added under this same key
                            ' when its week started.
                            oHoras0 = ColHorasExtra.Item(oHoras.Semana.ToString)
                        End If

                        oHoras0.DescansoActuales += oHoras.DescansoActuales
                        oHoras0.DescansoAnteriores += oHoras.DescansoAnteriores
                        oHoras0.DescansoTotal += oHoras.DescansoTotal
                        oHoras0.FestivoActual += oHoras.FestivoActual
                        oHoras0.FestivoAnteriores += oHoras.FestivoAnteriores
                        oHoras0.FestivoTotal += oHoras.FestivoTotal
                        oHoras0.HorasExtraActuales += oHoras.HorasExtraActuales
                        oHoras0.HorasExtraAnteriores += oHoras.HorasExtraAnteriores
                        oHoras0.HorasExtraTotales += oHoras.HorasExtraTotales
                        oHoras0.HorasExtra_fijas += oHoras.HorasExtra_fijas
                        oHoras0.ClavePeriodo = oHoras.ClavePeriodo
                        oHoras0.Semana = oHoras.Semana
                        ' A merged week counts as truncated if any of its records is.
                        oHoras0.IsSemanaTrunca = oHoras0.IsSemanaTrunca Or oHoras.IsSemanaTrunca
                        ' The group is added only after its first record has been summed in; later
                        ' records of that week update it through the reference fetched from the
                        ' collection.
                        If oHoras.Semana <> nSemana Then ColHorasExtra.Add(oHoras0)
                        nSemana = oHoras.Semana
                    Next

                    nSemana = 0
                    ' Fetched once here; each helper fetches it again for its own cap.
                    Dim nSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim nTope As Double
                    For Each oHoras In ColHorasExtra
                        ' The cap is refilled for every week group, so unused exemption never
                        ' carries from one week to the next.
                        nTope = nSalarioMinimo * 5
                        ' Because there is one group per week, the week normally differs from
                        ' nSemana, so the accumulated exempt amount starts from zero for each
                        ' group.
                        If oHoras.Semana <> nSemana Then
                            AcumExentos = 0
                        End If

                        ' The total record count is passed as the helpers' count argument.
                        Dim lnNautica As Double = nItems
                        Dim lnHorasPrima As Integer = 200
                        ' The first 200 actual overtime hours go to doubles and anything beyond
                        ' goes to triples. For example, 210 hours give 200 doubles and 10 triples,
                        ' and 5 hours give 5 doubles and 0 triples. The values are added to
                        ' whatever the group already holds.
                        oHoras.HorasExtraDobles += IIf(oHoras.HorasExtraActuales >= lnHorasPrima, lnHorasPrima, oHoras.HorasExtraActuales)
                        oHoras.HorasExtraTriples += IIf(oHoras.HorasExtraActuales >= lnHorasPrima, oHoras.HorasExtraActuales - lnHorasPrima, 0)
                        ' Truncated weeks are skipped completely: no concept receives their hours
                        ' and nSemana is not advanced for them.
                        If (Not oHoras.IsSemanaTrunca) Then
                            'DOBLES
                            Dim mSngxHorasDo = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, oHoras.HorasExtraDobles, 0, lnNautica, AcumExentos)
                            ' In the helper's result, index 0 is the gross amount, 1 the exempt
                            ' part for this call, 2 the taxable part and 3 the running exempt
                            ' total the helper computed.
                            .Item("10").Cap1 += oHoras.HorasExtraDobles
                            .Item("10").Total += mSngxHorasDo(0)
                            AcumExentos += mSngxHorasDo(3)
                            ' If the exempt part reaches the remaining weekly cap, only the cap is
                            ' exempted and the cap is used up; nothing goes to PGR1 in that
                            ' branch. Otherwise the whole exempt part is taken, the taxable part
                            ' goes to PGR1, and the cap shrinks, floored at zero. Example: a cap
                            ' of 1000 and an exempt part of 300 leave 700 for holidays, rest days
                            ' and fixed hours.
                            Select Case mSngxHorasDo(1)
                                Case Is >= nTope
                                    With .Item("EX10")
                                        .Total += nTope
                                    End With
                                    With .Item("10")
                                        .Exento += nTope
                                        .Gravado = .Total - .Exento
                                    End With
                                    nTope = 0
                                Case Else
                                    With .Item("EX10")
                                        .Total += mSngxHorasDo(1)
                                    End With
                                    With .Item("PGR1")
                                        .Total += mSngxHorasDo(2)
                                    End With
                                    With .Item("10")
                                        .Exento += mSngxHorasDo(1)
                                        .Gravado = .Total - .Exento
                                    End With
                                    nTope -= mSngxHorasDo(1)
                                    nTope = IIf(nTope <= 0, 0, nTope)
                            End Select


                            '----------
                            'TRIPLES

                            Dim mSngxHorasT = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, oHoras.HorasExtraTriples)

                            ' Triple hours are fully taxable: the helper leaves the exempt slots
                            ' at zero, and the whole amount goes to PGR1.
                            .Item("11").Cap1 += oHoras.HorasExtraTriples
                            .Item("11").Total += mSngxHorasT(0)
                            With .Item("PGR1")
                                .Total += mSngxHorasT(2)
                            End With
                            With .Item("11")
                                .Exento = 0
                                .Gravado = .Total - .Exento
                            End With

                            'Festivos
                            Dim mSngxFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, oHoras.FestivoActual, 0, lnNautica, AcumExentos)

                            ' Holidays use the same exempt split as doubles, against whatever cap
                            ' the doubles left, and report their exempt part in EX17.
                            .Item("17").Cap1 += oHoras.FestivoActual
                            .Item("17").Total += mSngxFestivo(0)
                            AcumExentos += mSngxFestivo(3)
                            Select Case mSngxFestivo(1)
                                Case Is >= nTope
                                    With .Item("EX17")
                                        .Total += nTope
                                    End With
                                    With .Item("17")
                                        .Exento += nTope
                                        .Gravado = .Total - .Exento
                                    End With
                                    nTope = 0
                                Case Else
                                    With .Item("EX17")
                                        .Total += mSngxFestivo(1)
                                    End With
                                    With .Item("PGR1")
                                        .Total += mSngxFestivo(2)
                                    End With
                                    With .Item("17")
                                        .Exento += mSngxFestivo(1)
                                        .Gravado = .Total - .Exento
                                    End With
                                    nTope -= mSngxFestivo(1)
                                    nTope = IIf(nTope <= 0, 0, nTope)
                            End Select


                            'Descanso
                            Dim SngxDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, oHoras.DescansoActuales, 0, lnNautica, AcumExentos)
                            ' Rest days follow the same pattern, consuming what remains of the cap
                            ' and reporting their exempt part in EX18.
                            .Item("18").Cap1 += oHoras.DescansoActuales
                            .Item("18").Total += SngxDescanso(0)
                            AcumExentos += SngxDescanso(3)
                            Select Case SngxDescanso(1)
                                Case Is >= nTope
                                    With .Item("EX18")
                                        .Total += nTope
                                    End With
                                    With .Item("18")
                                        .Exento += nTope
                                        .Gravado = .Total - .Exento
                                    End With
                                    nTope = 0
                                Case Else
                                    With .Item("EX18")
                                        .Total += SngxDescanso(1)
                                    End With
                                    With .Item("PGR1")
                                        .Total += SngxDescanso(2)
                                    End With
                                    With .Item("18")
                                        .Exento += SngxDescanso(1)
                                        .Gravado = .Total - .Exento
                                    End With
                                    nTope -= SngxDescanso(1)
                                    nTope = IIf(nTope <= 0, 0, nTope)
                            End Select

                            'HORAS FIJAS
                            Dim SngxHorasFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, oHoras.HorasExtra_fijas, 0, lnNautica, AcumExentos, .Item("10C").Exento_UMA)
                            ' Fixed hours get their own cap inside the helper, based on UMA or the
                            ' daily minimum as chosen by Exento_UMA on 10C. They are then limited
                            ' here by what remains of the weekly cap. Their exempt part is
                            ' reported in EX10 together with the doubles, and index 1 rather than
                            ' index 3 is added to AcumExentos.
                            .Item("10C").Cap1 += oHoras.HorasExtra_fijas
                            .Item("10C").Total += SngxHorasFijas(0)
                            AcumExentos += SngxHorasFijas(1)
                            ' There are three cases. If the exempt part covers the remaining cap,
                            ' the cap is exhausted. If it fits below the cap, it is exempted in
                            ' full. If neither applies but 10C has a total, Gravado is recomputed
                            ' and the cap is zeroed. When the cap is already zero, the first two
                            ' cases are skipped and no exemption is granted.
                            If SngxHorasFijas(1) >= nTope And nTope > 0 Then
                                With .Item("EX10")
                                    .Total += nTope
                                End With
                                With .Item("10C")
                                    .Exento += nTope
                                    .Gravado = .Total - .Exento
                                End With
                                nTope = 0
                            ElseIf SngxHorasFijas(1) > 0 And nTope > 0 And SngxHorasFijas(1) < nTope Then
                                With .Item("EX10")
                                    .Total += SngxHorasFijas(1)
                                End With

                                With .Item("10C")
                                    .Exento += SngxHorasFijas(1)
                                    .Gravado = .Total - .Exento
                                End With

                                nTope -= SngxDescanso(1)
                                nTope = IIf(nTope <= 0, 0, nTope)

                            ElseIf (.Item("10C").Total <> 0) And (SngxHorasFijas(1) >= 0) Then

                                With .Item("EX10")
                                    .Total += 0
                                End With

                                With .Item("10C")
                                    .Exento += 0
                                    .Gravado = .Total - .Exento
                                End With
                                nTope = 0

                            End If

                            ' nSemana is only updated inside the branch for weeks that are not
                            ' truncated.
                            nSemana = oHoras.Semana
                        End If
                    Next
                    ' The per-category exempt totals are rolled into EXEN once, after all weeks;
                    ' EX10 holds both doubles and fixed hours.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices triple hours at SueldoDiario / 8 per hour times three: SueldoDiario = 400 and 2 hours
    ''' give 400 / 8 * 3 * 2 = 300. Index 2 repeats the amount as taxable, and indexes 1 and 3 stay
    ''' zero, so no exemption comes out. Zero or negative hours return an all-zero array. On an
    ''' exception the message is shown and Nothing is returned.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR As CLS_TRABAJADORc, Horas As Double) As Double()
        '-----------------------------------------------
        'Objetivo: Calcular Horas extra semana extra y semana corrida
        '-----------------------------------------------
        Dim SngReturn(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    SngReturn(0) = .SueldoDiario / 8 * 3 * Horas
                    SngReturn(2) = SngReturn(0)
                    SngReturn(2) = SngReturn(0)
                End If
            End With
            SUB_HORAS_EXTRAS_TRIPLES_01_ = SngReturn

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices double hours and splits them against a cap of the GetSalarioMinimo_ value * 5 *
    ''' nExentos. At or below that value the whole amount is exempt; otherwise half is exempt up to
    ''' the cap and the rest is taxable. The exemption is then limited by AcumEx, the exemption
    ''' already granted, and index 3 returns the new running total. Example: SueldoDiario 400,
    ''' minimum 200 and nExentos 1 give a cap of 1000. Then 10 hours give 1000, split 500 exempt and
    ''' 500 taxable; with AcumEx 700 the exempt part drops to 300 and index 3 becomes 1000.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double,
                                          MontoAnterior As Double, nExentos As Integer, AcumEx As Double) As Double()
        '-----------------------------------------------
        'Objetivo: Calcular Horas extra semana extra y semana corrida
        '-----------------------------------------------
        Dim SngReturn(4) As Double
        Try
            With mTRABAJADOR
                ' Zero or negative hours return the five-slot array with all zeros.
                If Horas > 0 Then
                    Dim nSalmin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim nTope = nSalmin * 5 * nExentos
                    ' The hourly rate is the daily salary over 8 hours, doubled.
                    SngReturn(0) = .SueldoDiario / 8 * 2 * Horas
                    ' Low-wage case: index 2 stays zero, so nothing is taxable.
                    If .SueldoDiario <= nSalmin Then
                        SngReturn(1) = SngReturn(0)
                        SngReturn(3) = SngReturn(0)
                    Else
                        If SngReturn(0) / 2 <= nTope Then
                            SngReturn(1) = SngReturn(0) / 2
                            SngReturn(2) = SngReturn(0) / 2
                            SngReturn(3) = SngReturn(0) / 2
                        Else
                            SngReturn(1) = nTope
                            SngReturn(2) = SngReturn(0) - nTope
                            SngReturn(3) = nTope
                        End If
                    End If
                    ' Limits the exemption to what is left of the cap after AcumEx, never below
                    ' zero.
                    If AcumEx + SngReturn(3) > nTope Then
                        SngReturn(1) = nTope - AcumEx
                        SngReturn(1) = IIf(SngReturn(1) < 0, 0, SngReturn(1))
                        SngReturn(3) = nTope
                    Else
                        SngReturn(3) = AcumEx + SngReturn(3)
                    End If

                End If
            End With
            SUB_HORAS_EXTRAS_DOBLES_P_ = SngReturn

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works like the doubles helper, but with an hourly rate of SueldoDiario / 7 and no adjustment
    ''' for AcumEx. The cap is five times gPARAMS02.UMA_Diario when ExentoUMA is set, otherwise five
    ''' times gPARAMS02.SalarioMinimoDf, and nExentos does not affect it. Example: SueldoDiario 350
    ''' and 3 hours give 350 / 7 * 2 * 3 = 300.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double,
                                               MontoAnterior As Double, nExentos As Integer, AcumEx As Double, ExentoUMA As Boolean) As Double()
        '-----------------------------------------------
        'Objetivo: Calcular Horas extra semana extra y semana corrida
        '-----------------------------------------------
        Dim SngReturn(4) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    ' IIf returns Object, so the chosen value is converted to Double before
                    ' scaling.
                    Dim nTope As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5

                    SngReturn(0) = .SueldoDiario / 7 * 2 * Horas
                    ' The full-exemption test always compares with SalarioMinimoDf, even when the
                    ' cap is based on UMA.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        SngReturn(1) = SngReturn(0)
                        SngReturn(3) = SngReturn(0)
                    Else
                        If SngReturn(0) / 2 <= nTope Then
                            SngReturn(1) = SngReturn(0) / 2
                            SngReturn(2) = SngReturn(0) / 2
                            SngReturn(3) = SngReturn(0) / 2
                        Else
                            SngReturn(1) = nTope
                            SngReturn(2) = SngReturn(0) - nTope
                            SngReturn(3) = nTope
                        End If
                    End If

                End If
            End With
            SUB_HORAS_EXTRAS_FIJAS_P_ = SngReturn

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices worked rest days at double the daily salary per day and splits them by the same rules
    ''' as the doubles helper. The cap is the GetSalarioMinimo_ value * 5 * nExentos. At or below
    ''' that value the whole amount is exempt; otherwise half is exempt up to the cap, then limited
    ''' by AcumEx. Example: SueldoDiario 400 and 1 day give 800, of which 400 is exempt if the cap
    ''' allows.
    ''' </summary>
    Private Function SUB_DESCANSO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double,
                                   MontoAnterior As Double, nExentos As Double, AcumEx As Double) As Double()
        '-----------------------------------------------
        'Objetivo: Calcular dias de descanso laborado
        '-----------------------------------------------
        Dim SngReturn(4) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim nSalmin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim nTope = nSalmin * 5 * nExentos

                    SngReturn(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= nSalmin Then
                        SngReturn(1) = SngReturn(0)
                        SngReturn(3) = SngReturn(0)
                    Else
                        If SngReturn(0) / 2 <= nTope Then
                            SngReturn(1) = SngReturn(0) / 2
                            SngReturn(2) = SngReturn(0) / 2
                            SngReturn(3) = SngReturn(0) / 2
                        Else
                            SngReturn(1) = nTope
                            SngReturn(2) = SngReturn(0) - nTope
                            SngReturn(3) = nTope
                        End If
                    End If
                    If AcumEx + SngReturn(3) > nTope Then
                        SngReturn(1) = nTope - AcumEx
                        SngReturn(1) = IIf(SngReturn(1) < 0, 0, SngReturn(1))
                        SngReturn(3) = nTope
                    Else
                        SngReturn(3) = AcumEx + SngReturn(3)
                    End If
                End If
            End With
            SUB_DESCANSO_ = SngReturn

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices worked holidays like rest days, but the cap multiplier is recomputed from the days
    ''' themselves, so the nExentos passed in by the caller is ignored.
    ''' </summary>
    Private Function SUB_FESTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double,
                                   MontoAnterior As Double, nExentos As Double, AcumEx As Double) As Double()
        '-----------------------------------------------
        'Objetivo: Calcular dias festivos laborados
        '-----------------------------------------------
        Dim SngReturn(4) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim nSalmin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Rounds Dias up to whole days: 1.5 truncates to 1 and has a fraction, giving
                    ' 2, while 2 stays 2. The cap is then five times the GetSalarioMinimo_ value
                    ' per started day.
                    nExentos = IIf(Dias - CDbl(Fix(CDec(Dias))) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))
                    Dim nTope = nSalmin * 5 * nExentos

                    SngReturn(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= nSalmin Then
                        SngReturn(1) = SngReturn(0)
                        SngReturn(3) = SngReturn(0)
                    Else
                        If SngReturn(0) / 2 <= nTope Then
                            SngReturn(1) = SngReturn(0) / 2
                            SngReturn(2) = SngReturn(0) / 2
                            SngReturn(3) = SngReturn(0) / 2
                        Else
                            SngReturn(1) = nTope
                            SngReturn(2) = SngReturn(0) - nTope
                            SngReturn(3) = nTope
                        End If
                    End If
                    ' Applies the same AcumEx limit as the other helpers; index 3 becomes the
                    ' running exempt total.
                    If AcumEx + SngReturn(3) > nTope Then
                        SngReturn(1) = nTope - AcumEx
                        SngReturn(1) = IIf(SngReturn(1) < 0, 0, SngReturn(1))
                        SngReturn(3) = nTope
                    Else
                        SngReturn(3) = AcumEx + SngReturn(3)
                    End If
                End If
            End With
            SUB_FESTIVO_ = SngReturn

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is taken as a ready amount rather than a count of days; when the concept is not
    ''' captured, the existing Total is kept. The whole amount is taxable and is added to PGR1.
    ''' </summary>
    Public Function p_10A_HorasDobles(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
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
    ''' Pays Cap1 days at the daily salary plus Cap2. When Cap1 is zero the current Total is not
    ''' cleared, and Cap2 is added on top of it. Example: Cap1 = 2, SueldoDiario = 400 and Cap2 =
    ''' 100 give 900, all taxable and added to PGR1.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("12").Cap1 <> 0 Then
                        .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                    .Item("12").Total += .Item("12").Cap2
                    .Item("PGR1").Total += .Item("12").Total

                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same rule as p_12_ANTICIPO_SUELDO_ to concept 13, including keeping the prior
    ''' Total when Cap1 is zero.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("13").Cap1 <> 0 Then
                        .Item("13").Total = .Item("13").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                    .Item("13").Total += .Item("13").Cap2
                    .Item("PGR1").Total += .Item("13").Total

                    .Item("13").Exento = 0
                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is the taxable amount and Cap2 the exempt amount; neither is multiplied by salary.
    ''' Example: Cap1 = 1000 and Cap2 = 300 give a Total of 1300, with Gravado 1000 added to PGR1
    ''' and Exento 300 added to EXEN.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Both locals start at zero, so an empty Cap1 or Cap2 leaves its part at zero.
        Dim dblCantidad As Double, dblExento As Double

        Try
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then
                    dblCantidad = .Item("14").Cap1
                End If

                If .Item("14").Cap2 <> 0 Then
                    dblExento = .Item("14").Cap2
                End If

                .Item("14").Total = dblCantidad + dblExento
                .Item("PGR1").Total += dblCantidad

                .Item("EXEN").Total += dblExento

                .Item("14").Exento = dblExento
                .Item("14").Gravado = dblCantidad

            End With

        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 shifts at double the daily salary plus Cap2. Captured or not, the result is Cap1 *
    ''' 2 * SueldoDiario, since a zero Cap1 yields zero either way. Example: Cap1 = 1, SueldoDiario
    ''' = 400 and Cap2 = 0 give 800, all taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try

    End Function

End Class
