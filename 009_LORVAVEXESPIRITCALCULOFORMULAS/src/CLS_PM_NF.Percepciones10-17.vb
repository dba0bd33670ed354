' Computes payroll amounts for overtime hours, worked holidays, rest days, fixed overtime and
' several captured concepts, writing Total, Exento and Gravado into the shared concept collection
' keyed by code strings. The main overtime routine first merges the period's time entries into one
' aggregate per week. Then, for each non-truncated week, it calls private helpers that return a
' Double array of amount, exempt part, taxable part and running exempt total. A weekly exempt
' allowance and an accumulated exempt value carry from one helper call to the next, so the steps
' must run in the order doubles, triples, holiday, rest day, fixed hours. Exempt amounts also go
' into the EX concepts, which are finally added into EXEN, and every routine catches its own
' exceptions and shows them in a message box.
Imports LORVAVEX.ESPIRIT.CALCULO.DATOS
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms

Partial Public Class CLS_PM_NF
    Implements I_FORMULARIO


    ''' <summary>
    ''' Does nothing when no time-entry collection is given. Always returns Nothing; all results are
    ''' written into mCONCEPTOS.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim N_Horas As Double
        Dim MontoHoraExtra As Double
        Dim i As Integer
        ' Exempt amount accumulated within the current week, passed to each helper so its cap
        ' accounts for what earlier concepts already took.
        Dim AcumEx As Double
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mTIEMPOEXTRA As CLS_TIEMPoEXTRA
        Dim mTIEMPOEXTRAC As CLS_TIEMPoEXTRA
        Dim mTIEMPOEXTRAT As CLS_TIEMPoEXTRA_COLLECTION
        Dim HorasDobles() As Double
        Dim HorasTriples() As Double
        Dim HorasDomingos() As Double
        Dim Festivo() As Double
        Dim Descanso() As Double
        Dim HorasExFij() As Double
        Dim HE3() As Double
        Dim OtrasHoras() As Double
        Dim HrsAdicionales As Double
        Dim HrsAdicionales2 As Double
        Dim Km As Double
        ' Hour count at which overtime moves from double to triple pay; set to 18 inside the
        ' weekly loop.
        Dim NF As Integer
        Dim AcumEx2 As Double
        Dim kiAcumMixtos As Double
        Dim KiAcumDoblesMixtos As Double
        ' Week number of the previous entry or aggregate; starts at 0 and drives both the grouping
        ' and the AcumEx reset.
        Dim NumSemana As Integer
        Dim nExentos As Double
        Dim nExentos2 As Double
        Dim FactorUMADD As Double
        ' Remaining exempt allowance for the week, consumed in turn by doubles, holiday, rest day
        ' and fixed hours.
        Dim LimiteDD As Double
        Dim HoraSimple As Double
        Dim MonDD As Double
        Dim MonT As Double
        Dim LimiteT As Double

        If Not mCONCEPTOSHrs Is Nothing Then
            Try
                With mCONCEPTOS
                    ' Only these three concepts are cleared; 17, 18, 10C, their EX concepts and
                    ' PGR1 keep their earlier values and are added to below.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    AcumEx = 0
                    mTIEMPOEXTRAT = New CLS_TIEMPoEXTRA_COLLECTION
                    i = 0
                    ' Merges consecutive entries with the same week number into one aggregate
                    ' keyed by the week as a string. An entry starts a new aggregate whenever its
                    ' week differs from the previous entry's, so entries of one week must be
                    ' adjacent: weeks 1, 1, 2 give two aggregates, the first holding the summed
                    ' hours of both week-1 entries.
                    For Each mTIEMPOEXTRA In mCONCEPTOSHrs
                        ' i ends as the total number of raw entries, not weeks, and is later
                        ' passed as nExentos.
                        i = i + 1
                        If mTIEMPOEXTRA.Semana <> NumSemana Then
                            mTIEMPOEXTRAC = New CLS_TIEMPoEXTRA
                            mTIEMPOEXTRAC.ClaveConcepto = mTIEMPOEXTRA.Semana.ToString
                        Else
                            ' Same week as the previous entry: reuse the aggregate already stored
                            ' under that key so its sums keep growing.
                            mTIEMPOEXTRAC = mTIEMPOEXTRAT.Item(mTIEMPOEXTRA.Semana.ToString)
                        End If
                        With mTIEMPOEXTRAC
                            .DescansoActuales += mTIEMPOEXTRA.DescansoActuales
                            .DescansoAnteriores += mTIEMPOEXTRA.DescansoAnteriores
                            .DescansoTotal += mTIEMPOEXTRA.DescansoTotal
                            .FestivoActual += mTIEMPOEXTRA.FestivoActual
                            .FestivoAnteriores += mTIEMPOEXTRA.FestivoAnteriores
                            .FestivoTotal += mTIEMPOEXTRA.FestivoTotal
                            .HorasExtraActuales += mTIEMPOEXTRA.HorasExtraActuales
                            .HorasExtraAnteriores += mTIEMPOEXTRA.HorasExtraAnteriores
                            .HorasExtraTotales += mTIEMPOEXTRA.HorasExtraTotales
                            .HorasExtra_fijas += mTIEMPOEXTRA.HorasExtra_fijas
                            .ClavePeriodo = mTIEMPOEXTRA.ClavePeriodo
                            .Semana = mTIEMPOEXTRA.Semana
                            ' A merged week counts as truncated if any of its entries is.
                            .IsSemanaTrunca = .IsSemanaTrunca Or mTIEMPOEXTRA.IsSemanaTrunca

                        End With
                        ' A new aggregate is added only after its sums are set; a reused one is
                        ' already in the collection.
                        If mTIEMPOEXTRA.Semana <> NumSemana Then mTIEMPOEXTRAT.Add(mTIEMPOEXTRAC)
                        NumSemana = mTIEMPOEXTRA.Semana
                    Next


                    ' Reset so the first aggregate always starts with AcumEx cleared.
                    NumSemana = 0
                    ' Chooses the daily base for the weekly allowance from concept 10's Exento_UMA
                    ' flag; a base of 100 gives LimiteDD = 500 each week.
                    FactorUMADD = IIf(mCONCEPTOS.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    'aqui recorri el numero de semana
                    For Each mTIEMPOEXTRA In mTIEMPOEXTRAT

                        ' The allowance restarts for every aggregate, regardless of whether AcumEx
                        ' is cleared.
                        LimiteDD = FactorUMADD * 5
                        ' AcumEx is cleared whenever the week changes; NumSemana is updated only
                        ' at the end of a non-truncated week.
                        If mTIEMPOEXTRA.Semana <> NumSemana Then
                            AcumEx = 0
                        End If

                        ' This is the raw entry count from the grouping loop, not a per-week
                        ' value. SUB_DESCANSO_ multiplies its cap by it, and SUB_FESTIVO_
                        ' overwrites it.
                        nExentos = i
                        NF = 18
                        HrsAdicionales = mTIEMPOEXTRA.HorasExtraActuales
                        ' Splits the week's hours at NF, with up to 18 priced as doubles. Example:
                        ' 20 hours give Km = 18 and 2 remaining hours.
                        Km = IIf(HrsAdicionales > NF, NF, HrsAdicionales)
                        HrsAdicionales = HrsAdicionales - Km
                        HrsAdicionales = IIf(HrsAdicionales <= 0, 0, HrsAdicionales)
                        ' The flag is read from the current weekly aggregate, so each week is
                        ' gated on its own, and a truncated week adds nothing.
                        If mTIEMPOEXTRA.IsSemanaTrunca = False Then

                            ' Slot 0 is the amount and slot 1 the exempt part, already capped
                            ' against AcumEx.
                            HorasDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Km _
                                                                , 0, nExentos, AcumEx, mCONCEPTOS.Item("10").Exento_UMA)


                            mCONCEPTO = mCONCEPTOS.Item("10")
                            ' Cap1 counts HorasExtraDobles from the aggregate, a field separate
                            ' from the HorasExtraActuales used to price the hours.
                            mCONCEPTO.Cap1 += mTIEMPOEXTRA.HorasExtraDobles
                            ' Total grows week by week, and Gravado below is recomputed from the
                            ' running Total and Exento, so it matches after every week.
                            mCONCEPTO.Total += HorasDobles(0)
                            AcumEx += HorasDobles(1)
                            '
                            'Exento
                            AcumEx2 = HorasDobles(1)
                            ' Moves the exempt part into EX10 and concept 10's Exento, limited by
                            ' the weekly allowance. At or above LimiteDD, only the remaining
                            ' allowance is exempt and it is used up; below it, the full part is
                            ' exempt and the allowance shrinks. Example: LimiteDD 500 and an
                            ' exempt part of 300 leave 200 for later concepts.
                            If AcumEx2 >= LimiteDD Then
                                mCONCEPTO = mCONCEPTOS.Item("EX10")
                                mCONCEPTO.Total += LimiteDD
                                mCONCEPTO = mCONCEPTOS.Item("10")
                                mCONCEPTO.Exento += LimiteDD
                                mCONCEPTOS.Item("10").Gravado = mCONCEPTOS.Item("10").Total - mCONCEPTOS.Item("10").Exento
                                LimiteDD = 0
                            Else
                                mCONCEPTO = mCONCEPTOS.Item("EX10")
                                mCONCEPTO.Total += HorasDobles(1)
                                mCONCEPTO = mCONCEPTOS.Item("10")
                                mCONCEPTO.Exento += HorasDobles(1)
                                mCONCEPTOS.Item("10").Gravado = mCONCEPTOS.Item("10").Total - mCONCEPTOS.Item("10").Exento
                                LimiteDD -= (HorasDobles(1))
                                LimiteDD = IIf(LimiteDD <= 0, 0, LimiteDD)
                            End If
                            '

                            HrsAdicionales2 = IIf(mTIEMPOEXTRA.HorasExtraActuales > NF, mTIEMPOEXTRA.HorasExtraActuales - NF, 0)
                            ' HrsAdicionales2 equals the hours above 18, the same remainder
                            ' computed earlier, so HrsAdicionales drops to 0 here; triples are
                            ' priced only from HrsAdicionales2.
                            HrsAdicionales = HrsAdicionales - HrsAdicionales2
                            HrsAdicionales = IIf(HrsAdicionales <= 0, 0, HrsAdicionales)

                            ' Triple hours have no exempt part; the full amount, returned in slot
                            ' 2, is also added to PGR1.
                            HorasTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HrsAdicionales2)
                            mCONCEPTO = mCONCEPTOS.Item("11")
                            mCONCEPTO.Cap1 += mTIEMPOEXTRA.HorasExtraTriples
                            mCONCEPTO.Total += HorasTriples(0)
                            mCONCEPTOS.Item("PGR1").Total += HorasTriples(2)
                            ' Concept 11 is always fully taxable.
                            mCONCEPTOS.Item("11").Exento = 0
                            mCONCEPTOS.Item("11").Gravado = mCONCEPTOS.Item("11").Total - mCONCEPTOS.Item("11").Exento
                            '
                            'Festivo
                            Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mTIEMPOEXTRA.FestivoActual, 0 _
                                                         , nExentos _
                                                         , AcumEx, mCONCEPTOS.Item("17").Exento_UMA)

                            '
                            mCONCEPTO = mCONCEPTOS.Item("17")
                            ' The holiday shares AcumEx with the doubles, so the cap inside
                            ' SUB_FESTIVO_ counts the exempt amount already taken this week.
                            mCONCEPTO.Cap1 += mTIEMPOEXTRA.FestivoActual
                            mCONCEPTO.Total += Festivo(0)
                            AcumEx += Festivo(1)
                            AcumEx2 = Festivo(1)
                            ' Uses the same allowance split as for doubles, but only while
                            ' LimiteDD is above 0. The third branch adds nothing and only
                            ' refreshes Gravado, so once the allowance is exhausted the whole
                            ' holiday amount stays taxable.
                            If (AcumEx2 >= LimiteDD) And LimiteDD > 0 Then
                                mCONCEPTO = mCONCEPTOS.Item("EX17")
                                mCONCEPTO.Total += LimiteDD
                                mCONCEPTO = mCONCEPTOS.Item("17")
                                mCONCEPTO.Exento += LimiteDD
                                mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                                LimiteDD = 0
                            ElseIf (AcumEx2 > 0) And LimiteDD > 0 And (AcumEx2 < LimiteDD) Then
                                mCONCEPTO = mCONCEPTOS.Item("EX17")
                                mCONCEPTO.Total += Festivo(1)
                                mCONCEPTO = mCONCEPTOS.Item("17")
                                mCONCEPTO.Exento += Festivo(1)
                                mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                                LimiteDD -= (Festivo(1))
                                LimiteDD = IIf(LimiteDD <= 0, 0, LimiteDD)
                            ElseIf mCONCEPTOS.Item("17").Total <> 0 And AcumEx2 > 0 Then
                                mCONCEPTO = mCONCEPTOS.Item("EX17")
                                mCONCEPTO.Total += 0
                                mCONCEPTO = mCONCEPTOS.Item("17")
                                mCONCEPTO.Exento += 0
                                mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                            End If


                            'Descanso
                            Descanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mTIEMPOEXTRA.DescansoActuales, 0 _
                                                         , nExentos _
                                                         , AcumEx, mCONCEPTOS.Item("18").Exento_UMA)
                            '
                            mCONCEPTO = mCONCEPTOS.Item("18")
                            mCONCEPTO.Cap1 += mTIEMPOEXTRA.DescansoActuales
                            mCONCEPTO.Total += Descanso(0)
                            AcumEx += Descanso(1)
                            '
                            'Exento
                            AcumEx2 = Descanso(1)
                            ' Follows the holiday rules, except that when neither of the first two
                            ' branches applies and concept 18 holds a nonzero total, the last
                            ' branch also sets LimiteDD to 0. That leaves no allowance for the
                            ' fixed hours that follow in this week.
                            If (AcumEx2 >= LimiteDD) And LimiteDD > 0 Then
                                mCONCEPTO = mCONCEPTOS.Item("EX18")
                                mCONCEPTO.Total += LimiteDD
                                mCONCEPTO = mCONCEPTOS.Item("18")
                                mCONCEPTO.Exento += LimiteDD
                                mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento
                                LimiteDD = 0
                            ElseIf (AcumEx2 > 0) And LimiteDD > 0 And (AcumEx2 < LimiteDD) Then
                                mCONCEPTO = mCONCEPTOS.Item("EX18")
                                mCONCEPTO.Total += Descanso(1)
                                mCONCEPTO = mCONCEPTOS.Item("18")
                                mCONCEPTO.Exento += Descanso(1)
                                mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento
                                LimiteDD -= (Descanso(1))
                                LimiteDD = IIf(LimiteDD <= 0, 0, LimiteDD)
                            ElseIf mCONCEPTOS.Item("18").Total <> 0 And AcumEx2 >= 0 Then
                                mCONCEPTO = mCONCEPTOS.Item("EX18")
                                mCONCEPTO.Total += 0
                                mCONCEPTO = mCONCEPTOS.Item("18")
                                mCONCEPTO.Exento += 0
                                mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento
                                LimiteDD = 0
                            End If
                            'HorasExFij
                            HorasExFij = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mTIEMPOEXTRA.HorasExtra_fijas, 0 _
                                                         , nExentos, AcumEx, mCONCEPTOS.Item("10C").Exento_UMA)

                            ' Fixed overtime is priced by a helper that ignores AcumEx. Its exempt
                            ' part is credited to EX10 together with the doubles, but to concept
                            ' 10C's own Exento.
                            mCONCEPTO = mCONCEPTOS.Item("10C")
                            mCONCEPTO.Cap1 += mTIEMPOEXTRA.HorasExtra_fijas
                            mCONCEPTO.Total += HorasExFij(0)
                            AcumEx += HorasExFij(1)
                            'Exento
                            AcumEx2 = HorasExFij(1)
                            ' Uses the same allowance split and zeroing rule as for rest days.
                            If (AcumEx2 >= LimiteDD) And LimiteDD > 0 Then
                                mCONCEPTO = mCONCEPTOS.Item("EX10")
                                mCONCEPTO.Total += LimiteDD
                                mCONCEPTO = mCONCEPTOS.Item("10C")
                                mCONCEPTO.Exento += LimiteDD
                                mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total - mCONCEPTOS.Item("10C").Exento
                                LimiteDD = 0
                            ElseIf (AcumEx2 > 0) And LimiteDD > 0 And (AcumEx2 < LimiteDD) Then
                                mCONCEPTO = mCONCEPTOS.Item("EX10")
                                mCONCEPTO.Total += HorasExFij(1)
                                mCONCEPTO = mCONCEPTOS.Item("10C")
                                mCONCEPTO.Exento += HorasExFij(1)
                                mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total - mCONCEPTOS.Item("10C").Exento
                                LimiteDD -= (HorasExFij(1))
                                LimiteDD = IIf(LimiteDD <= 0, 0, LimiteDD)
                            ElseIf mCONCEPTOS.Item("10C").Total <> 0 And AcumEx2 >= 0 Then
                                mCONCEPTO = mCONCEPTOS.Item("EX10")
                                mCONCEPTO.Total += 0
                                mCONCEPTO = mCONCEPTOS.Item("10C")
                                mCONCEPTO.Exento += 0
                                mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total - mCONCEPTOS.Item("10C").Exento
                                LimiteDD = 0
                            End If
                            ' Recorded only for non-truncated weeks; a truncated week leaves
                            ' NumSemana unchanged.
                            NumSemana = mTIEMPOEXTRA.Semana
                        End If
                    Next
                    '
                    mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX10").Total
                    ' EX17 and EX18 were not cleared at the start, so any amount they held before
                    ' the call is added to EXEN as well.
                    mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX17").Total
                    mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX18").Total
                    '
                End With
            Catch ex As Exception
                ' Any exception stops processing of the remaining weeks; totals written so far are
                ' kept.
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If
        Return Nothing
    End Function


    ''' <summary>
    ''' Prices double-time hours at twice SueldoDiario / 8 per hour and splits the amount. Slots are
    ''' 0 amount, 1 exempt, 2 taxable and 3 running exempt including AcumEx; slot 4 and the
    ''' MontoAnterior and nExentos parameters are not used. With zero or negative hours, all slots
    ''' stay 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal Horas As Double, _
                                                ByVal MontoAnterior As Double, _
                                                ByVal nExentos As Integer, _
                                                ByVal AcumEx As Double, _
                                                ByVal ExentoUMA As Boolean) As Double()
        Dim TOPE_ As Double
        Dim MontoDoblesEx As Double
        Dim ReturnVars(4) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Dim FACTOR As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The cap covers 10 base days when the period category starts with Q and 5
                    ' otherwise; a base of 100 gives 1000 or 500.
                    Dim NumDias As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                    TOPE_ = (FACTOR * NumDias)
                    ' Example: SueldoDiario 800 and 9 hours give 800 / 8 * 2 * 9 = 1800.
                    ReturnVars(0) = ((.SueldoDiario / 8) * 2) * Horas
                    ' Workers at or below the minimum-wage parameter get the whole amount exempt;
                    ' otherwise half is exempt, up to TOPE_. Continuing the example with TOPE_
                    ' 500: half is 900, so 500 is exempt and 1300 taxable.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        ReturnVars(2 - 1) = ReturnVars(0)
                        ReturnVars(4 - 1) = ReturnVars(0)
                    ElseIf ReturnVars(0) / 2 <= TOPE_ Then
                        ReturnVars(2 - 1) = ReturnVars(0) / 2
                        ReturnVars((3 - 1)) = ReturnVars(0) / 2
                        ReturnVars((4 - 1)) = ReturnVars(0) / 2
                    Else
                        ReturnVars((2 - 1)) = TOPE_
                        ReturnVars((3 - 1)) = ReturnVars(0) - TOPE_
                        ReturnVars((4 - 1)) = TOPE_
                    End If

                    ' Limits the exempt part to what remains of TOPE_ after AcumEx. With AcumEx
                    ' 200 and 500 exempt, 700 exceeds 500, so slot 1 becomes 300 and slot 3
                    ' becomes 500. Only slots 1 and 3 change here; the caller derives the taxable
                    ' part as Total minus Exento.
                    If (AcumEx + ReturnVars((4 - 1))) > TOPE_ Then
                        ReturnVars((2 - 1)) = TOPE_ - AcumEx
                        If ReturnVars((2 - 1)) < 0 Then ReturnVars((2 - 1)) = 0
                        ReturnVars((4 - 1)) = TOPE_
                    Else
                        ReturnVars((4 - 1)) = AcumEx + ReturnVars((4 - 1))
                    End If
                End If
                Return ReturnVars
            End With
        Catch ex As Exception
            ' After the message, the function ends without a return value, so the caller receives
            ' Nothing.
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices triple-time hours at three times SueldoDiario / 8 per hour with no exempt part; slots
    ''' 0 and 2 hold the amount and slot 1 stays 0. Example: SueldoDiario 800 and 2 hours give 600.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim ReturnVars(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    ReturnVars((1 - 1)) = ((.SueldoDiario / 8) * 3) * Horas
                    ReturnVars((3 - 1)) = ReturnVars((1 - 1))
                    ReturnVars((3 - 1)) = ReturnVars((1 - 1))
                End If
                Return ReturnVars
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices worked holiday days at twice SueldoDiario per day, with the same slot layout and
    ''' exempt rules as the doubles helper, but with a cap of five base days per started holiday
    ''' day.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal Dias As Double, _
                                             ByVal MontoAnterior As Double, _
                                             ByVal nExentos As Double, _
                                             ByVal AcumEx As Double, _
                                             ByVal ExentoUMA As Boolean) As Double()
        Dim TOPE_ As Double
        Dim MontoDD As Double
        Dim ReturnVars(4) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim FACTOR As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The incoming nExentos is replaced by Dias rounded up to a whole day: 1.5
                    ' gives 2 and 2 stays 2. With a base of 100, that makes TOPE_ = 1000.
                    nExentos = IIf((Dias - Convert.ToDouble(Decimal.Truncate(Dias))) > 0, Decimal.Add(Decimal.Truncate(Dias), 1), Decimal.Truncate(Dias))
                    TOPE_ = ((FACTOR * 5)) * nExentos

                    ' Example: SueldoDiario 800 and 1.5 days give 2400. Half is 1200, above a
                    ' TOPE_ of 1000, so 1000 is exempt and 1400 taxable before the AcumEx check.
                    ReturnVars(0) = (.SueldoDiario * 2) * Dias
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        ReturnVars(2 - 1) = ReturnVars(0)
                        ReturnVars(4 - 1) = ReturnVars(0)
                    ElseIf ReturnVars(0) / 2 <= TOPE_ Then
                        ReturnVars(2 - 1) = ReturnVars(0) / 2
                        ReturnVars(3 - 1) = ReturnVars(0) / 2
                        ReturnVars(4 - 1) = ReturnVars(0) / 2
                    Else
                        ReturnVars(2 - 1) = TOPE_
                        ReturnVars(3 - 1) = ReturnVars(0) - TOPE_
                        ReturnVars(4 - 1) = TOPE_
                    End If

                    ' Applies the same AcumEx limit as the doubles helper, against this helper's
                    ' TOPE_.
                    If AcumEx + ReturnVars(4 - 1) > TOPE_ Then
                        ReturnVars(2 - 1) = TOPE_ - AcumEx
                        If ReturnVars(2 - 1) < 0 Then ReturnVars(2 - 1) = 0
                        ReturnVars(4 - 1) = TOPE_
                    Else
                        ReturnVars(4 - 1) = AcumEx + ReturnVars(4 - 1)
                    End If

                End If
                Return ReturnVars
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices and splits rest days the same way as SUB_FESTIVO_, except that the cap uses the
    ''' nExentos passed in rather than the day count. p_10_HORAS_EXTRAS_ passes its raw entry count,
    ''' so three entries and a base of 100 give TOPE_ = 1500.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal Dias As Double, _
                                             ByVal MontoAnterior As Double, _
                                             ByVal nExentos As Double, _
                                             ByVal AcumEx As Double, _
                                             ByVal ExentoUMA As Boolean) As Double()
        Dim TOPE_ As Double
        Dim MontoDD As Double
        Dim ReturnVars(4) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim FACTOR As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    TOPE_ = ((FACTOR * 5)) * nExentos
                    ReturnVars(0) = (.SueldoDiario * 2) * Dias
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        ReturnVars(2 - 1) = ReturnVars(0)
                        ReturnVars(4 - 1) = ReturnVars(0)
                    ElseIf ReturnVars(0) / 2 <= TOPE_ Then
                        ReturnVars(2 - 1) = ReturnVars(0) / 2
                        ReturnVars(3 - 1) = ReturnVars(0) / 2
                        ReturnVars(4 - 1) = ReturnVars(0) / 2
                    Else
                        ReturnVars(2 - 1) = TOPE_
                        ReturnVars(3 - 1) = ReturnVars(0) - TOPE_
                        ReturnVars(4 - 1) = TOPE_
                    End If

                    ' Limits the exempt part to the remainder after AcumEx, exactly as the holiday
                    ' helper does.
                    If AcumEx + ReturnVars(4 - 1) > TOPE_ Then
                        ReturnVars(2 - 1) = TOPE_ - AcumEx
                        If ReturnVars(2 - 1) < 0 Then ReturnVars(2 - 1) = 0
                        ReturnVars(4 - 1) = TOPE_
                    Else
                        ReturnVars(4 - 1) = AcumEx + ReturnVars(4 - 1)
                    End If

                End If
                Return ReturnVars
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices fixed overtime hours at twice SueldoDiario / 7 per hour, with a flat cap of five base
    ''' days. It has no AcumEx step, so slot 3 holds only this call's exempt part. Example:
    ''' SueldoDiario 700 and 4 hours give 800; with a base of 100, half (400) is exempt because it
    ''' is under 500.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal Horas As Double, _
                                               ByVal MontoAnterior As Double, _
                                               ByVal nExentos As Integer, _
                                               ByVal AcumEx As Double, _
                                               ByVal ExentoUMA As Boolean) As Double()
        Dim MontoDoblesEx As Double
        Dim ReturnVars(4) As Double
        Dim TOPE_ As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Dim FACTOR As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    TOPE_ = (FACTOR * 5)
                    ReturnVars(0) = ((.SueldoDiario / 7) * 2) * Horas
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        ReturnVars(2 - 1) = ReturnVars(0)
                        ReturnVars(4 - 1) = ReturnVars(0)
                    ElseIf ReturnVars(0) / 2 <= TOPE_ Then
                        ReturnVars(2 - 1) = ReturnVars(0) / 2
                        ReturnVars(3 - 1) = ReturnVars(0) / 2
                        ReturnVars(4 - 1) = ReturnVars(0) / 2
                    Else
                        ReturnVars(2 - 1) = TOPE_
                        ReturnVars(3 - 1) = ReturnVars(0) - TOPE_
                        ReturnVars(4 - 1) = TOPE_
                    End If
                End If
                Return ReturnVars
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function
#Region "CONCEPTOS CAPTURADOS"
    ''' <summary>
    ''' For a captured entry, prices Cap1 hours at three times SueldoDiario / 8; 800 and 2 hours
    ''' give 600. When not captured, the existing Total is kept. The amount is always fully taxable.
    ''' </summary>
    Public Function p_11A_HorasTriplesCapturadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("11A").Capturado Then
                    .Item("11A").Total = ((mTRABAJADOR.SueldoDiario / 8) * 3) * .Item("11A").Cap1
                End If
                .Item("11A").Exento = 0
                .Item("11A").Gravado = .Item("11A").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_11A_HorasTriplesCapturadas : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 days at twice SueldoDiario take precedence, then Cap2 as a direct
    ''' amount, otherwise 0. When not captured, Cap1 days are priced the same way. Example: Cap1 1.5
    ''' and SueldoDiario 800 give 2400. The exempt part is always 0.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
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
            MessageBox.Show("p_15_TURNOS_DOBLES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Copies the captured Cap1 amount into Total, or keeps the existing Total when not captured;
    ''' the whole amount is taxable.
    ''' </summary>
    Public Function p_15B_Tarjeta_One_Card_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15B").Capturado Then
                    .Item("15B").Total = .Item("15B").Cap1
                End If
                .Item("15B").Exento = 0
                .Item("15B").Gravado = .Item("15B").Total - .Item("15B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15B_Tarjeta_One_Card_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the captured Cap1 amount into Total, or keeps the existing Total when not captured;
    ''' the whole amount is taxable.
    ''' </summary>
    Public Function p_15C_Beneficios_Sociales_Sindicales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15C").Capturado Then
                    .Item("15C").Total = .Item("15C").Cap1
                End If
                .Item("15C").Exento = 0
                .Item("15C").Gravado = .Item("15C").Total - .Item("15C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15C_Beneficios_Sociales_Sindicales_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets concept 17 to Cap1 days at twice SueldoDiario plus Cap2 as an extra amount, and adds
    ''' that total to PGR1. Half the total is exempt, capped at five base days when Cap1 is under 2
    ''' and ten otherwise. It assigns rather than adds to 17 and EX17, so it replaces any values
    ''' left there by p_10_HORAS_EXTRAS_.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim FACTOR As Double
                ' The base is chosen by AplicaUma being the text SI, not by the Exento_UMA flag
                ' used in the overtime routine.
                FACTOR = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2

                .Item("PGR1").Total += .Item("17").Total
                .Item("17").Exento = 0

                ' 02/11/2018
                If .Item("17").Cap1 < 2 Then
                    ' Example: Cap1 1, SueldoDiario 800 and Cap2 0 give 1600. Half is 800, above
                    ' 500 with a base of 100, so 500 is exempt and 1100 taxable. With Cap1 3, the
                    ' total is 4800 and the cap is 1000.
                    If .Item("17").Total / 2 > ((FACTOR * 5)) Then
                        .Item("17").Exento = (FACTOR * 5)
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                Else
                    If .Item("17").Total / 2 > ((FACTOR * 10)) Then
                        .Item("17").Exento = (FACTOR * 10)
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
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

End Class
