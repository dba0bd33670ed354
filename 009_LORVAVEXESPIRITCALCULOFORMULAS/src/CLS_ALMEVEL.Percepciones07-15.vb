' Turns the captured values of perception concepts 07 to 15 into a Total, an Exento and a Gravado
' per concept, mostly by scaling Cap1 by the worker's SueldoDiario and adding Cap2. The public
' methods work on shared concept objects looked up by key and only ever add to the PGR1 and EXEN
' totals, so running one twice adds its amounts twice, and the calling order decides those sums.
' The overtime method first merges time records into weekly aggregates. It then walks the weeks,
' calling private helpers that return arrays of amount, exempt part, taxed part and accumulated
' exempt amount, and lets doubles, holidays (17), rest days (18) and fixed hours (10C) draw in
' turn on one weekly exempt budget. Each method catches its own errors and shows them in a message
' box instead of passing them to the caller.
Imports MinetraLogic

Partial Public Class CLS_ALMEVEL
    Implements I_FORMULARIO

#Region "COM.PRESTACIONES "

    ''' <summary>
    ''' Scales captured days by the daily wage: when Capturado is set, Total = Cap1 × SueldoDiario +
    ''' Cap2, so Cap1 2, SueldoDiario 500 and Cap2 100 give 1100. When it is not captured, Total
    ''' keeps whatever it already held. The whole Total is added to PGR1 and recorded as fully
    ''' taxed.
    ''' </summary>
    Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                If .Item("07").Capturado Then
                    .Item("07").Total = (.Item("07").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("07").Cap2
                End If

                .Item("PGR1").Total += .Item("07").Total

                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Same pattern as concept 07 but at twice the daily wage: Cap1 1, SueldoDiario 500 and Cap2 0
    ''' give 1000. The result is wholly taxed and added to PGR1.
    ''' </summary>
    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                If .Item("08").Capturado Then
                    .Item("08").Total = (.Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2)) + .Item("08").Cap2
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
    ''' HORAS EXTRAS
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' When the time-record collection is Nothing, nothing runs, not even the resets below, so
        ' concept totals from any earlier run stay in place.
        If Not IsNothing(mCONCEPTOSHrs) Then
            Try
                Dim mPER = mPERIODO
                Dim mCPT = mCONCEPTOS
                Dim mTRA = mTRABAJADOR

                Dim mHorasExtra As CLS_TIEMPoEXTRA
                Dim aHorasExtra As CLS_TIEMPoEXTRA
                Dim mHorasExtraCollection As CLS_TIEMPoEXTRA_COLLECTION

                Dim HrsDobles05 As Double()
                Dim HrsTriples01 As Double()
                Dim Descaso01 As Double()
                Dim Festivo01 As Double()
                Dim HrsFijas02 As Double()
                Dim ExentosSemana As Integer
                Dim Exentos As Double
                Dim SemanaExt As Integer
                Dim AcumulodoExentos As Double
                Dim MontoExento As Double
                Dim TopeAnterior As Double
                Dim TopeActual As Integer
                Dim Uma As Double

                With mCPT
                    ' Only the totals of 10, EX10 and 11 are reset here. Cap1 values and the
                    ' totals of 17, 18, 10C, EX17 and EX18 are added onto whatever they already
                    ' hold.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    AcumulodoExentos = 0


                    mHorasExtraCollection = New CLS_TIEMPoEXTRA_COLLECTION
                    ' ExentosSemana counts every input record, not every distinct week. It later
                    ' multiplies the exempt cap in the doubles and rest-day helpers, so three
                    ' records give a cap of value × 5 × 3.
                    ExentosSemana = 0
                    For Each aHorasExtra In mCONCEPTOSHrs

                        ExentosSemana += 1

                        ' Records are grouped by comparing each one with the previous record's
                        ' week, so consecutive records of one week merge into one aggregate keyed
                        ' by the week number. A week that reappears after a different week starts
                        ' a fresh aggregate. A first record with Semana 0 takes the lookup branch,
                        ' because SemanaExt starts at 0.
                        If (aHorasExtra.Semana <> SemanaExt) Then
                            mHorasExtra = New CLS_TIEMPoEXTRA
                            mHorasExtra.ClaveConcepto = aHorasExtra.Semana.ToString
                        Else
                            mHorasExtra = mHorasExtraCollection.Item(aHorasExtra.Semana.ToString)
                        End If

                        With mHorasExtra

                            .DescansoActuales += aHorasExtra.DescansoActuales
                            .DescansoAnteriores += aHorasExtra.DescansoAnteriores
                            .DescansoTotal += aHorasExtra.DescansoTotal
                            .FestivoActual += aHorasExtra.FestivoActual
                            .FestivoAnteriores += aHorasExtra.FestivoAnteriores
                            .FestivoTotal += aHorasExtra.FestivoTotal
                            .HorasExtraActuales += aHorasExtra.HorasExtraActuales
                            .HorasExtraAnteriores += aHorasExtra.HorasExtraAnteriores
                            .HorasExtraTotales += aHorasExtra.HorasExtraTotales
                            .HorasExtra_fijas += aHorasExtra.HorasExtra_fijas
                            ' A week counts as truncated if any of its records is, and truncated
                            ' weeks are skipped entirely in the pay loop below.
                            .IsSemanaTrunca = .IsSemanaTrunca Or aHorasExtra.IsSemanaTrunca


                            .ClavePeriodo = aHorasExtra.ClavePeriodo
                            .Semana = aHorasExtra.Semana

                        End With

                        ' Contains checks for the object itself, so an aggregate fetched on the
                        ' lookup branch is not added a second time.
                        If Not mHorasExtraCollection.Contains(mHorasExtra) Then mHorasExtraCollection.Add(mHorasExtra)
                        SemanaExt = aHorasExtra.Semana
                    Next

                    SemanaExt = 0
                    ' The value from GetSalarioMinimo_ sets the weekly exempt budget at five times
                    ' that value. The budget is set again at the start of every aggregate.
                    Uma = MOD_FUNCIONES.GetSalarioMinimo_(mTRA, mPER)
                    For Each aHorasExtra In mHorasExtraCollection

                        ' MontoExento is the budget left for this week. Doubles, holidays, rest
                        ' days and fixed hours share it in that order, and each stage may use part
                        ' of it and pass on the rest.
                        MontoExento = Uma * 5

                        ' AcumulodoExentos is the running exempt amount handed to the helpers. It
                        ' restarts whenever the week differs from the last non-truncated week
                        ' processed.
                        If (aHorasExtra.Semana <> SemanaExt) Then
                            AcumulodoExentos = 0
                        End If
                        TopeAnterior = ExentosSemana
                        ' Up to 200 actual hours are paid as doubles and anything above that as
                        ' triples, so 210 hours give 200 double and 10 triple. Both are added onto
                        ' the aggregate's existing values.
                        TopeActual = 200
                        'HORAS EXTRAS DOBLES
                        aHorasExtra.HorasExtraDobles += IIf(aHorasExtra.HorasExtraActuales >= TopeActual, TopeActual, aHorasExtra.HorasExtraActuales)
                        aHorasExtra.HorasExtraTriples += IIf(aHorasExtra.HorasExtraActuales >= TopeActual, aHorasExtra.HorasExtraActuales - TopeActual, 0)

                        If Not aHorasExtra.IsSemanaTrunca Then

                            ' The helper returns the amount, exempt part, taxed part and
                            ' accumulated exempt total at indexes 0 to 3. Index 3 already includes
                            ' the AcumulodoExentos passed in.
                            HrsDobles05 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, aHorasExtra.HorasExtraDobles, 0, CInt(TopeAnterior), AcumulodoExentos)

                            mCPT("10").Cap1 += aHorasExtra.HorasExtraDobles
                            mCPT("10").Total += HrsDobles05(0)
                            AcumulodoExentos += HrsDobles05(3)

                            Exentos = HrsDobles05(1) 'Importe exento del a referencia dobles 

                            ' When the helper's exempt part meets or exceeds the remaining budget,
                            ' only the budget is credited as exempt, and nothing goes to PGR1 on
                            ' this branch. Otherwise the full exempt part is credited, the taxed
                            ' part goes to PGR1 and the budget shrinks. With a value of 100 the
                            ' budget is 500: a doubles exemption of 300 is credited in full,
                            ' leaving 200, and then a holiday exemption of 250 is capped at 200,
                            ' leaving 0.
                            If Exentos >= MontoExento Then '¿El Exento de la referencia es mayor al tope?  SI
                                mCPT("EX10").Total += MontoExento
                                mCPT("10").Exento += MontoExento

                                ' Gravado is recomputed from the running Total and Exento, so
                                ' after several weeks it reflects the sum over all processed
                                ' weeks.
                                mCPT("10").Gravado = mCPT("10").Total - mCPT("10").Exento
                                MontoExento = 0
                            Else
                                mCPT("EX10").Total += HrsDobles05(1)
                                mCPT("PGR1").Total += HrsDobles05(2)

                                mCPT("10").Exento += HrsDobles05(1)
                                mCPT("10").Gravado = mCPT("10").Total - mCPT("10").Exento

                                '¿El Exento de la referencia es mayor al tope? No
                                MontoExento -= HrsDobles05(1)
                                ' Clamping keeps the budget from going negative for the stages
                                ' that follow.
                                MontoExento = IIf(MontoExento <= 0, 0, MontoExento) 'Es el exento que le corresponde aplicar a la siguente referencia(concepto)
                            End If

                            'HORAS EXTRAS TRIPLES

                            HrsTriples01 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, aHorasExtra.HorasExtraTriples)

                            ' Triple hours get no exemption. The whole amount, returned at index
                            ' 2, goes to PGR1, and Exento is forced to 0 for each week.
                            mCPT("11").Cap1 += aHorasExtra.HorasExtraTriples
                            mCPT("11").Total += HrsTriples01(0)
                            mCPT("PGR1").Total += HrsTriples01(2)
                            mCPT("11").Exento = 0
                            mCPT("11").Gravado = mCPT("11").Total - mCPT("11").Exento

                            'FESTIVOS
                            Descaso01 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, aHorasExtra.FestivoActual, 0, TopeAnterior, AcumulodoExentos)

                            ' Descaso01 holds the SUB_FESTIVO_ result and feeds concept 17 and
                            ' EX17. That helper computes its own cap from the holiday days, so
                            ' TopeAnterior has no effect on it.
                            mCPT("17").Cap1 += aHorasExtra.FestivoActual
                            mCPT("17").Total += Descaso01(0)
                            AcumulodoExentos += Descaso01(3)

                            Exentos = Descaso01(1) 'Importe exento de la referencia festivos

                            If Exentos >= MontoExento Then '¿El Exento de la referencia es mayor al tope?  SI
                                mCPT("EX17").Total += MontoExento
                                mCPT("17").Exento += MontoExento
                                mCPT("17").Gravado = mCPT("17").Total - mCPT("17").Exento
                                MontoExento = 0
                            Else
                                mCPT("EX17").Total += Descaso01(1)
                                mCPT("PGR1").Total += Descaso01(2)
                                mCPT("17").Exento += Descaso01(1)
                                mCPT("17").Gravado = mCPT("17").Total - mCPT("17").Exento

                                '¿El Exento de la referencia es mayor al tope? No
                                MontoExento -= Descaso01(1)
                                MontoExento = IIf(MontoExento <= 0, 0, MontoExento) 'Es el exento que le corresponde aplicar a la siguente referencia(concepto)
                            End If

                            'DESCANSOS


                            Festivo01 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, aHorasExtra.DescansoActuales, 0, TopeAnterior, AcumulodoExentos)

                            ' Festivo01 holds the SUB_DESCANSO_ result and feeds concept 18 and
                            ' EX18, drawing on whatever budget is left after holidays.
                            mCPT("18").Cap1 += aHorasExtra.DescansoActuales
                            mCPT("18").Total += Festivo01(0)
                            AcumulodoExentos += Festivo01(3)

                            Exentos = Festivo01(1) 'Importe exento de la referencia descansos

                            If Exentos >= MontoExento Then '¿El Exento de la referencia es mayor al tope?  SI
                                mCPT("EX18").Total += MontoExento
                                mCPT("18").Exento += MontoExento
                                mCPT("18").Gravado = mCPT("18").Total - mCPT("18").Exento
                                MontoExento = 0
                            Else
                                mCPT("EX18").Total += Festivo01(1)
                                mCPT("PGR1").Total += Festivo01(2)
                                mCPT("18").Exento += Festivo01(1)
                                mCPT("18").Gravado = mCPT("18").Total - mCPT("18").Exento

                                '¿El Exento de la referencia es mayor al tope? No
                                MontoExento -= Festivo01(1)
                                MontoExento = IIf(MontoExento <= 0, 0, MontoExento) 'Es el exento que le corresponde aplicar a la siguente referencia(concepto)
                            End If


                            ' Fixed hours pass the 10C concept's Exento_UMA flag to choose the
                            ' base of the cap. The helper does not take the accumulated amount
                            ' into account, and its index 1 (the exempt part), not index 3, is
                            ' what gets added to AcumulodoExentos.
                            HrsFijas02 = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, aHorasExtra.HorasExtra_fijas, 0,
                                                                   CInt(TopeAnterior), AcumulodoExentos, mCPT("10C").Exento_UMA)

                            mCPT("10C").Cap1 += aHorasExtra.HorasExtra_fijas
                            mCPT("10C").Total += HrsFijas02(0)
                            AcumulodoExentos += HrsFijas02(1)

                            Exentos = HrsFijas02(1)
                            ' Unlike the earlier stages, this first branch requires a positive
                            ' budget. Fixed-hour results never add to PGR1 on any branch.
                            If Exentos >= MontoExento And MontoExento > 0 Then '¿El Exento de la referencia es mayor al tope?  SI

                                mCPT("EX10").Total += MontoExento
                                mCPT("10C").Exento += MontoExento
                                mCPT("10C").Gravado = mCPT("10C").Total - mCPT("10C").Exento
                                MontoExento = 0

                            ElseIf Exentos > 0 And MontoExento > 0 And Exentos < MontoExento Then
                                mCPT("EX10").Total += HrsFijas02(1)
                                mCPT("10C").Exento += HrsFijas02(1)
                                mCPT("10C").Gravado = mCPT("10C").Total - mCPT("10C").Exento

                                MontoExento -= Festivo01(1)
                                MontoExento = IIf(MontoExento <= 0, 0, MontoExento) 'Es el exento que le corresponde aplicar a la siguente referencia(concepto)
                            ElseIf mCPT("10C").Total <> 0 And Exentos >= 0 Then
                                mCPT("EX10").Total += 0
                                mCPT("10C").Exento += 0
                                mCPT("10C").Gravado = mCPT("10C").Total - mCPT("10C").Exento
                                MontoExento = 0
                            End If


                            ' SemanaExt is updated only for non-truncated weeks, so a truncated
                            ' week never changes the week that the accumulator reset compares
                            ' against.
                            SemanaExt = aHorasExtra.Semana

                        End If

                    Next

                    ' EXEN receives the three exempt totals after all weeks are done. EX17 and
                    ' EX18 are not reset in this method, so any value they held beforehand is
                    ' carried in too.
                    mCPT("EXEN").Total += mCPT("EX10").Total
                    mCPT("EXEN").Total += mCPT("EX17").Total
                    mCPT("EXEN").Total += mCPT("EX18").Total


                End With

            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If

    End Function

    ''' <summary>
    ''' Pays triple time at one eighth of SueldoDiario per hour: SueldoDiario 400 and 4 hours give
    ''' 50 × 3 × 4 = 600. That amount is copied to index 2 as taxed, and index 1 stays 0. Zero or
    ''' negative hours return all zeros. On an exception the message is shown and the function
    ''' returns Nothing, so the caller's indexing fails into the caller's own handler.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim Importes(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Importes(0) = ((.SueldoDiario / 8) * 3 * Horas)
                    Importes(2) = Importes(0)
                    Importes(2) = Importes(0)
                End If
            End With
            Return Importes
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes double-time pay at one eighth of SueldoDiario per hour and splits it. The whole
    ''' amount is exempt when SueldoDiario is at most the GetSalarioMinimo_ value. Otherwise half is
    ''' exempt, up to Tope = that value × 5 × nExentos. The exempt part is then limited so that
    ''' AcumEx plus it stays within Tope, and it never goes below 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double,
                                               ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim Importes(4) As Double
        Try

            With mTRABAJADOR
                If Horas > 0 Then
                    Dim UMA As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim Tope As Double = UMA * 5 * nExentos
                    Importes(0) = ((.SueldoDiario / 8) * 2 * Horas)

                    ' The AcumEx limit below applies to this branch as well, so a low-wage amount
                    ' can still end up partly taxed.
                    If .SueldoDiario <= UMA Then
                        Importes(1) = Importes(0)
                        Importes(3) = Importes(0)
                    Else


                        If Importes(0) / 2 <= Tope Then
                            Importes(1) = Importes(0) / 2
                            Importes(2) = Importes(0) / 2
                            Importes(3) = Importes(0) / 2
                        Else
                            Importes(1) = Tope
                            Importes(2) = Importes(0) - Tope
                            Importes(3) = Tope

                        End If
                    End If


                    ' Example: a value of 100 and nExentos 2 give Tope 1000. SueldoDiario 400 and
                    ' 10 hours give 1000, half of which, 500, is exempt. With AcumEx 700 the sum
                    ' is 1200, which exceeds Tope, so the exempt part becomes 300, the taxed part
                    ' 700, and index 3 is set to Tope.
                    If AcumEx + Importes(3) > Tope Then
                        Importes(1) = Tope - AcumEx
                        If Importes(1) < 0 Then Importes(1) = 0
                        Importes(2) = Importes(0) - Importes(1)
                        Importes(3) = Tope
                    Else
                        Importes(3) = AcumEx + Importes(3)
                    End If


                End If
            End With
            Return Importes
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed overtime is paid at double rate on one seventh of SueldoDiario per hour. The cap is
    ''' five times either UMA_Diario or SalarioMinimoDf from gPARAMS02, chosen by ExentoUMA, and it
    ''' is not multiplied by nExentos. No AcumEx limit is applied.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double,
                                           ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Importes(4) As Double
        Try

            With mTRABAJADOR
                If Horas > 0 Then
                    Dim Tope As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5
                    Importes(0) = ((.SueldoDiario / 7) * 2 * Horas)

                    ' The full-exemption test compares with SalarioMinimoDf whatever ExentoUMA
                    ' says. Example, with SueldoDiario above SalarioMinimoDf: SueldoDiario 700 and
                    ' 3 hours give 100 × 2 × 3 = 600. With a cap of 500, the half, 300, fits, so
                    ' 300 is exempt and 300 is taxed.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Importes(1) = Importes(0)
                        Importes(3) = Importes(0)
                    Else

                        If Importes(0) / 2 <= Tope Then
                            Importes(1) = Importes(0) / 2
                            Importes(2) = Importes(0) / 2

                            Importes(3) = Importes(0) / 2
                        Else
                            Importes(1) = Tope
                            Importes(2) = Importes(0) - Tope
                            Importes(3) = Tope
                        End If
                    End If


                End If
            End With
            Return Importes
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Rest days are paid at twice SueldoDiario per day, with the same exempt split and AcumEx
    ''' limit as the doubles helper; nExentos is a Double here. Example: SueldoDiario 300 and 1.5
    ''' days give 900. With a value of 100 and nExentos 1, Tope is 500, and half, 450, is exempt
    ''' unless an AcumEx above 50 pushes the sum past 500.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double,
                                  ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim Importes(4) As Double
        Try

            With mTRABAJADOR
                If Dias > 0 Then
                    Dim UMA As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim Tope As Double = UMA * 5 * nExentos
                    Importes(0) = ((.SueldoDiario) * 2 * Dias)

                    If .SueldoDiario <= UMA Then
                        Importes(1) = Importes(0)
                        Importes(3) = Importes(0)
                    Else


                        If Importes(0) / 2 <= Tope Then
                            Importes(1) = Importes(0) / 2
                            Importes(2) = Importes(0) / 2
                            Importes(3) = Importes(0) / 2
                        Else
                            Importes(1) = Tope
                            Importes(2) = Importes(0) - Tope
                            Importes(3) = Tope

                        End If
                    End If


                    If AcumEx + Importes(3) > Tope Then
                        Importes(1) = Tope - AcumEx
                        If Importes(1) < 0 Then Importes(1) = 0
                        Importes(2) = Importes(0) - Importes(1)
                        Importes(3) = Tope
                    Else
                        Importes(3) = AcumEx + Importes(3)
                    End If


                End If
            End With
            Return Importes
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Holidays use the same formula and limits as rest days, but the nExentos argument is replaced
    ''' by the day count rounded up.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double,
                                  ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim Importes(4) As Double
        Try

            With mTRABAJADOR
                If Dias > 0 Then
                    Dim UMA As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)


                    ' Rounds Dias up to a whole count, so 2.5 gives 3 and 2 gives 2, and the cap
                    ' becomes value × 5 × that count.
                    nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))


                    Dim Tope As Double = UMA * 5 * nExentos
                    Importes(0) = ((.SueldoDiario) * 2 * Dias)

                    If .SueldoDiario <= UMA Then
                        Importes(1) = Importes(0)
                        Importes(3) = Importes(0)
                    Else


                        If Importes(0) / 2 <= Tope Then
                            Importes(1) = Importes(0) / 2
                            Importes(2) = Importes(0) / 2
                            Importes(3) = Importes(0) / 2
                        Else
                            Importes(1) = Tope
                            Importes(2) = Importes(0) - Tope
                            Importes(3) = Tope

                        End If
                    End If


                    If AcumEx + Importes(3) > Tope Then
                        Importes(1) = Tope - AcumEx
                        If Importes(1) < 0 Then Importes(1) = 0
                        Importes(2) = Importes(0) - Importes(1)
                        Importes(3) = Tope
                    Else
                        Importes(3) = AcumEx + Importes(3)
                    End If


                End If
            End With
            Return Importes
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When the concept is captured, Cap1 is taken as the amount itself rather than as hours. The
    ''' Total, captured or left from before, goes fully taxed to PGR1.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
    ''' Cap1 days are valued at SueldoDiario, and Cap2 is added as an amount. When Cap1 is 0, Total
    ''' is not reset, so Cap2 is added onto whatever Total already held. The result is wholly taxed
    ''' and added to PGR1.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Follows the same days-plus-amount rule as concept 12, including keeping a prior Total when
    ''' Cap1 is 0. For example, Cap1 3, SueldoDiario 200 and Cap2 50 give 650.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Cap1 is treated as the taxed part and Cap2 as the exempt part: Cap1 800 and Cap2 200 give a
    ''' Total of 1000, with 800 to PGR1 and 200 to EXEN. The locals start at 0, so a zero capture
    ''' contributes nothing.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TipoCambio, Manual As Double

            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then
                    Manual = .Item("14").Cap1

                End If

                If .Item("14").Cap2 <> 0 Then
                    TipoCambio = .Item("14").Cap2
                End If

                .Item("14").Total = Manual + TipoCambio
                .Item("PGR1").Total += Manual

                .Item("EXEN").Total += TipoCambio


                .Item("14").Exento = TipoCambio
                .Item("14").Gravado = Manual
            End With

        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Both branches reset Total to Cap1 days at twice SueldoDiario (0 when Cap1 is 0) before Cap2
    ''' is added. For example, Cap1 1, SueldoDiario 500 and Cap2 50 give 1050, all taxed and added
    ''' to PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
#End Region

End Class
