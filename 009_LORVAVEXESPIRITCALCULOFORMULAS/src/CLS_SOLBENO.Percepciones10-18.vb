' Works out overtime, holiday-worked and rest-day-worked pay for one worker in one period and
' writes the results into the shared concept collection under codes such as "10", "11", "10C",
' "17" and "18", each split into Total, Exento and Gravado. p_10_HORAS_EXTRAS_ merges the time
' rows into one row per Semana. For each week not marked IsSemanaTrunca it then calls the private
' helpers in a fixed order: double hours, triple hours, holiday, rest day, fixed hours. AcumEx and
' the shrinking nExentos_Descanso cap pass from one helper to the next, so a later concept can
' only use the exemption an earlier one left. Each helper returns a Double array: slot 0 is the
' gross amount, slot 1 the exempt part, slot 2 the taxed part and slot 3 the exempt amount
' accumulated so far. p_15, p_17 and p_18 work from the captured Cap1/Cap2 values alone. p_17
' assigns the "17" Total, and p_18 assigns the "18" Total when Capturado, so running either after
' p_10 replaces what p_10 added to those concepts.
#Region "Imports"

Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS

Imports ESP = LORVAVEX.ESPIRIT


#End Region


Partial Public Class CLS_SOLBENO
    Implements I_FORMULARIO


#Region "Percepciones"

#Region "Tiempo Extra"

    ''' <summary>
    ''' Results reach the caller only through mCONCEPTOS; the function never sets a return value, so
    ''' it returns Nothing.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' With no time rows, no concept is touched, not even the resets below.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lTIEMPOSemana As CLS_TIEMPoEXTRA
        Dim lTIEMPOExtra As CLS_TIEMPoEXTRA
        Dim lCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION
        Dim LiqExtra As Double()
        Dim LiqDescanso As Double()
        Dim LiqFestivo As Double()
        Dim LiqHrsFijas As Double()
        Dim nExentos As Integer
        Dim c As Double
        Dim nExentos_Descanso As Double
        Dim vUMA As Double
        Dim AcumEx As Double
        Dim LiqExtraTriples As Double()
        Dim fDoble As Integer
        Dim JKT As Integer
        Try
            With mPERIODO

                Dim SemanaAnt As Integer
                Dim vSum As Double
                Dim lCONTSEMANA As Integer

                lCONCEPTOS = mCONCEPTOS
                ' Only the "10", "EX10" and "11" totals start from zero here. "10C", "17", "18",
                ' "EX17", "EX18", "EXEN" and every Cap1 keep their earlier values and are added
                ' onto.
                lCONCEPTOS.Item("10").Total = 0
                '----------------------------
                lCONCEPTOS.Item("EX10").Total = 0
                lCONCEPTOS.Item("11").Total = 0
                AcumEx = 0
                '----------------------------
                lCONCEPTOSHrs = New CLS_TIEMPoEXTRA_COLLECTION
                ' lCONTSEMANA ends up as the number of input rows, not the number of weeks, and is
                ' later passed to the helpers as c.
                lCONTSEMANA = 0
                For Each lTIEMPOExtra In mCONCEPTOSHrs

                    lCONTSEMANA = lCONTSEMANA + 1

                    ' Grouping assumes rows of the same Semana arrive one after another. SemanaAnt
                    ' starts at 0, so a first row with Semana 0 takes the lookup path instead of
                    ' creating a week.
                    If lTIEMPOExtra.Semana <> SemanaAnt Then
                        lTIEMPOSemana = New CLS_TIEMPoEXTRA
                        lTIEMPOSemana.ClaveConcepto = lTIEMPOExtra.Semana.ToString
                    Else
                        ' A row continuing the current week adds its hours to the row already
                        ' stored under that week's key.
                        lTIEMPOSemana = lCONCEPTOSHrs.Item(lTIEMPOExtra.Semana.ToString)
                    End If

                    lTIEMPOSemana.DescansoActuales += lTIEMPOExtra.DescansoActuales
                    lTIEMPOSemana.DescansoAnteriores += lTIEMPOExtra.DescansoAnteriores
                    lTIEMPOSemana.DescansoTotal += lTIEMPOExtra.DescansoTotal

                    lTIEMPOSemana.FestivoActual += lTIEMPOExtra.FestivoActual
                    lTIEMPOSemana.FestivoAnteriores += lTIEMPOExtra.FestivoAnteriores
                    lTIEMPOSemana.FestivoTotal += lTIEMPOExtra.FestivoTotal

                    lTIEMPOSemana.HorasExtraActuales += lTIEMPOExtra.HorasExtraActuales
                    lTIEMPOSemana.HorasExtraAnteriores += lTIEMPOExtra.HorasExtraAnteriores
                    lTIEMPOSemana.HorasExtraTotales += lTIEMPOExtra.HorasExtraTotales
                    '' 22/09/2021. Horas Extras Fijas
                    lTIEMPOSemana.HorasExtra_fijas += lTIEMPOExtra.HorasExtra_fijas
                    '' 22/09/2021. Horas Extras Fijas
                    lTIEMPOSemana.IsSemanaTrunca = lTIEMPOSemana.IsSemanaTrunca Or lTIEMPOExtra.IsSemanaTrunca

                    ' ClavePeriodo and Semana come from the last row merged into the week.
                    lTIEMPOSemana.ClavePeriodo = lTIEMPOExtra.ClavePeriodo
                    lTIEMPOSemana.Semana = lTIEMPOExtra.Semana
                    ' The week object is added only once, when its first row is seen; later rows
                    ' change it in place through the reference taken above.
                    If lTIEMPOExtra.Semana <> SemanaAnt Then lCONCEPTOSHrs.Add(lTIEMPOSemana)
                    SemanaAnt = lTIEMPOExtra.Semana

                Next
                '---------------------------------------------------------
                SemanaAnt = 0
                ' The base amount comes from the "10" concept's Exento_UMA flag and is reused for
                ' every week.
                vUMA = CDbl(IIf(lCONCEPTOS.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                For Each lTIEMPOExtra In lCONCEPTOSHrs

                    ' A Categoria starting with "Q" gets 10 base amounts of weekly exemption and
                    ' any other gets 5. For example, a vUMA of 100 gives a cap of 500 for a non-Q
                    ' category.
                    nExentos = IIf(Microsoft.VisualBasic.Mid(.Categoria, 1, 1) = "Q", 10, 5)
                    ' The cap is rebuilt at the start of each week, so unused exemption never
                    ' carries into the next week.
                    nExentos_Descanso = vUMA * nExentos
                    ' Merged weeks have distinct Semana values, so AcumEx is zero at the start of
                    ' each week's calculations.
                    If lTIEMPOExtra.Semana <> SemanaAnt Then
                        AcumEx = 0
                    End If
                    ' c is the total row count from the merge loop. SUB_DESCANSO_ multiplies its
                    ' cap by it, and SUB_FESTIVO_ replaces it with its own day count.
                    c = lCONTSEMANA
                    JKT = IIf(Microsoft.VisualBasic.Mid(.Categoria, 1, 1) = "Q", 18, 9)
                    ' The first 9 actual overtime hours are paid double and the rest triple. For
                    ' example, 12 HorasExtraActuales gives 9 double hours and 3 triple hours.
                    fDoble = 9

                    lTIEMPOExtra.HorasExtraDobles += IIf((lTIEMPOExtra.HorasExtraActuales >= fDoble), fDoble, lTIEMPOExtra.HorasExtraActuales)
                    lTIEMPOExtra.HorasExtraTriples += IIf((lTIEMPOExtra.HorasExtraActuales >= fDoble), (lTIEMPOExtra.HorasExtraActuales - fDoble), 0)

                    ' A truncated week still gets its double/triple split above, but it earns no
                    ' amounts and does not update SemanaAnt.
                    If Not lTIEMPOExtra.IsSemanaTrunca Then

                        ' Double hours are priced first, so they use the week's exemption before
                        ' triples, holidays, rest days and fixed hours.
                        LiqExtra = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, lTIEMPOExtra.HorasExtraDobles, 0, c, AcumEx, lCONCEPTOS.Item("10").Exento_UMA)
                        lCONCEPTOS.Item("10").Cap1 += lTIEMPOExtra.HorasExtraDobles '03-02-2021
                        lCONCEPTOS.Item("10").Total += LiqExtra(0)
                        ' Slot 3 holds the exempt amount accumulated so far, capped by the helper,
                        ' so Max keeps the larger running figure.
                        AcumEx = Math.Max(AcumEx, LiqExtra(3))
                        vSum = LiqExtra(1)

                        ' When the exempt part reaches the remaining cap, only the cap is exempted
                        ' and the cap drops to zero. For example, with a cap of 500 and a slot 1
                        ' of 150, 150 is exempted and 350 remains.
                        If vSum >= nExentos_Descanso Then
                            lCONCEPTOS.Item("EX10").Total += nExentos_Descanso
                            lCONCEPTOS.Item("10").Exento += nExentos_Descanso
                            lCONCEPTOS.Item("10").Gravado = lCONCEPTOS.Item("10").Total - lCONCEPTOS.Item("10").Exento
                            nExentos_Descanso = 0
                        Else
                            ' Gravado is always recomputed as Total minus Exento, so the helper's
                            ' slot 2 is never read.
                            lCONCEPTOS.Item("EX10").Total += LiqExtra(1)
                            lCONCEPTOS.Item("10").Exento += LiqExtra(1)
                            lCONCEPTOS.Item("10").Gravado = lCONCEPTOS.Item("10").Total - lCONCEPTOS.Item("10").Exento
                            nExentos_Descanso -= LiqExtra(1)
                            nExentos_Descanso = IIf(nExentos_Descanso <= 0, 0, nExentos_Descanso)

                        End If

                        ' Triple hours are fully taxed: their exempt part is forced to zero and
                        ' they do not touch the cap or AcumEx.
                        LiqExtraTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, lTIEMPOExtra.HorasExtraTriples)
                        lCONCEPTOS.Item("11").Cap1 += lTIEMPOExtra.HorasExtraTriples
                        lCONCEPTOS.Item("11").Total += LiqExtraTriples(0)
                        lCONCEPTOS.Item("11").Exento = 0
                        lCONCEPTOS.Item("11").Gravado = lCONCEPTOS.Item("11").Total - lCONCEPTOS.Item("11").Exento


                        ' Holiday pay is priced with the "17" concept's Exento_UMA flag. Its
                        ' exempt part goes to "EX17" and uses up the same weekly cap left by the
                        ' double hours.
                        LiqFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, lTIEMPOExtra.FestivoActual, 0, c, AcumEx, lCONCEPTOS.Item("17").Exento_UMA)
                        lCONCEPTOS.Item("17").Cap1 += lTIEMPOExtra.FestivoActual
                        lCONCEPTOS.Item("17").Total += LiqFestivo(0)
                        AcumEx = Math.Max(AcumEx, LiqFestivo(3))
                        vSum = LiqFestivo(1)

                        ' If the cap is already zero, nothing is exempted. The branches that add 0
                        ' only refresh Gravado and keep the cap at zero.
                        If vSum >= nExentos_Descanso Then
                            If nExentos_Descanso > 0 Then
                                lCONCEPTOS.Item("EX17").Total += nExentos_Descanso
                                lCONCEPTOS.Item("17").Exento += nExentos_Descanso
                                lCONCEPTOS.Item("17").Gravado = lCONCEPTOS.Item("17").Total - lCONCEPTOS.Item("17").Exento
                                nExentos_Descanso = 0
                            Else
                                If lCONCEPTOS.Item("17").Total <> 0 Then
                                    lCONCEPTOS.Item("EX17").Total += 0
                                    lCONCEPTOS.Item("17").Exento += 0
                                    lCONCEPTOS.Item("17").Gravado = lCONCEPTOS.Item("17").Total - lCONCEPTOS.Item("17").Exento
                                    nExentos_Descanso = 0
                                End If

                            End If
                        Else
                            ' A holiday exempt part below the remaining cap is exempted in full
                            ' and taken off the cap, which is floored at zero.
                            If vSum <> 0 Then
                                lCONCEPTOS.Item("EX17").Total += vSum
                                lCONCEPTOS.Item("17").Exento += vSum
                                lCONCEPTOS.Item("17").Gravado = lCONCEPTOS.Item("17").Total - lCONCEPTOS.Item("17").Exento
                                nExentos_Descanso -= vSum
                                nExentos_Descanso = IIf(nExentos_Descanso <= 0, 0, nExentos_Descanso)
                            Else
                                If lCONCEPTOS.Item("17").Total <> 0 And vSum > 0 Then
                                    lCONCEPTOS.Item("EX17").Total += 0
                                    lCONCEPTOS.Item("17").Exento += 0
                                    lCONCEPTOS.Item("17").Gravado = lCONCEPTOS.Item("17").Total - lCONCEPTOS.Item("17").Exento
                                    nExentos_Descanso = 0
                                End If
                            End If
                        End If

                        ' The rest-day exempt part goes to "EX18" and uses whatever cap the double
                        ' hours and holiday left.
                        LiqDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, lTIEMPOExtra.DescansoActuales, 0, c, AcumEx, lCONCEPTOS.Item("18").Exento_UMA)
                        lCONCEPTOS.Item("18").Cap1 += lTIEMPOExtra.DescansoActuales
                        lCONCEPTOS.Item("18").Total += LiqDescanso(0)
                        AcumEx = Math.Max(AcumEx, LiqDescanso(3))
                        vSum = LiqDescanso(1)

                        ' The allocation follows the same rule as for double hours: exempt the
                        ' smaller of the helper's exempt part and the remaining cap.
                        If vSum >= nExentos_Descanso Then
                            lCONCEPTOS.Item("EX18").Total += nExentos_Descanso
                            lCONCEPTOS.Item("18").Exento += nExentos_Descanso
                            lCONCEPTOS.Item("18").Gravado = lCONCEPTOS.Item("18").Total - lCONCEPTOS.Item("18").Exento
                            nExentos_Descanso = 0
                        Else
                            lCONCEPTOS.Item("EX18").Total += LiqDescanso(1)
                            lCONCEPTOS.Item("18").Exento += LiqDescanso(1)
                            lCONCEPTOS.Item("18").Gravado = lCONCEPTOS.Item("18").Total - lCONCEPTOS.Item("18").Exento
                            nExentos_Descanso -= LiqDescanso(1)
                            nExentos_Descanso = IIf(nExentos_Descanso <= 0, 0, nExentos_Descanso)
                        End If

                        ''10C, 22/09/2021

                        LiqHrsFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, lTIEMPOExtra.HorasExtra_fijas, 0, c, AcumEx, lCONCEPTOS.Item("10C").Exento_UMA)
                        ' Fixed hours are priced last. Their helper applies no AcumEx limit, and
                        ' their exempt part is booked under "EX10", not a separate exempt concept.
                        lCONCEPTOS.Item("10C").Cap1 += lTIEMPOExtra.HorasExtra_fijas
                        lCONCEPTOS.Item("10C").Total += LiqHrsFijas(0)
                        ' Fixed hours add their exempt part to AcumEx instead of taking the
                        ' maximum as the earlier helpers do.
                        AcumEx += LiqHrsFijas(1)
                        vSum = LiqHrsFijas(1)

                        ' Fixed-hour exemption is granted only while some cap remains. When the
                        ' exempt part reaches the cap, the cap is used up.
                        If vSum >= nExentos_Descanso And nExentos_Descanso > 0 Then
                            lCONCEPTOS.Item("EX10").Total += nExentos_Descanso
                            lCONCEPTOS.Item("10C").Exento += nExentos_Descanso
                            lCONCEPTOS.Item("10C").Gravado = lCONCEPTOS.Item("10C").Total - lCONCEPTOS.Item("10C").Exento
                            nExentos_Descanso = 0
                        Else
                            If vSum > 0 And nExentos_Descanso > 0 And vSum < nExentos_Descanso Then
                                lCONCEPTOS.Item("EX10").Total += LiqHrsFijas(1)
                                lCONCEPTOS.Item("10C").Exento += LiqHrsFijas(1)
                                lCONCEPTOS.Item("10C").Gravado = lCONCEPTOS.Item("10C").Total - lCONCEPTOS.Item("10C").Exento
                                nExentos_Descanso -= LiqDescanso(1)
                                nExentos_Descanso = IIf(nExentos_Descanso <= 0, 0, nExentos_Descanso)
                            Else
                                ' When no exemption applies but "10C" has an amount, Gravado is
                                ' refreshed so it equals the full Total, and the cap is set to
                                ' zero.
                                If lCONCEPTOS.Item("10C").Total <> 0 And vSum >= 0 Then
                                    lCONCEPTOS.Item("EX10").Total += 0
                                    lCONCEPTOS.Item("10C").Exento += 0
                                    lCONCEPTOS.Item("10C").Gravado = lCONCEPTOS.Item("10C").Total - lCONCEPTOS.Item("10C").Exento
                                    nExentos_Descanso = 0
                                End If
                            End If
                        End If


                        ' SemanaAnt is updated only for weeks that were priced.
                        SemanaAnt = lTIEMPOExtra.Semana
                    End If
                Next
                '-----------------------------------------------------------------------------------------
                lCONCEPTOS.Item("EXEN").Total += lCONCEPTOS.Item("EX10").Total
                ' Together with the "EX10" addition just before, this adds the exempt totals of
                ' all three concepts into "EXEN" without resetting it first. "EX17" and "EX18"
                ' include any amounts they held before this call.
                lCONCEPTOS.Item("EXEN").Total += lCONCEPTOS.Item("EX17").Total
                lCONCEPTOS.Item("EXEN").Total += lCONCEPTOS.Item("EX18").Total

            End With
        Catch ex As Exception
            ' Any exception, including one from indexing a helper result that came back as
            ' Nothing, stops the remaining weeks and only shows a message box. Concepts keep
            ' whatever was written up to that point.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices double overtime hours at twice the hourly rate (daily salary over 8) and splits the
    ''' amount into exempt and taxed parts. The exempt part is limited both by this call's cap and
    ''' by the exemption the week has already used (AcumEx). With Horas of zero or less, it returns
    ''' the five-slot array with every slot zero.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                      Horas As Double, MontoAnterior As Double, nExentos As Integer,
                                      AcumEx As Double, ExentoUMA As Boolean) As Double()
        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim lPERIODO As CLS_PERIODO
        Dim nExentosD As Double
        Dim HorasExtra(4) As Double
        Try
            With mTRABAJADOR
                lTRABAJADOR = mTRABAJADOR
                lPERIODO = mPERIODO

                If Horas > 0 Then
                    ' The cap is the base amount times 10 for a Categoria starting with "Q" and
                    ' times 5 otherwise, the same rule the caller uses for its weekly cap.
                    nExentosD = (CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * CDbl(IIf(Microsoft.VisualBasic.Mid(lPERIODO.Categoria, 1, 1) = "Q", 10, 5)))
                    Dim dobles As Double() 'VAr Array
                    Dim basedobles As Double
                    dobles = HorasExtra
                    basedobles = 0

                    '-----------------------------------------------------------------------------------------
                    dobles(0) = (lTRABAJADOR.SueldoDiario / 8) * 2 * Horas

                    ' A worker earning at most SalarioMinimoDf per day has the whole amount exempt
                    ' before the AcumEx limit below; slot 2 stays zero.
                    If lTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        dobles(1) = dobles(0)
                        dobles(3) = dobles(0)
                    Else
                        ' Otherwise half the amount is exempt, up to the cap. For example,
                        ' SueldoDiario 400 and 3 hours give 400/8*2*3 = 300, so 150 is exempt if
                        ' the cap is 500.
                        If (dobles(0) / 2) <= nExentosD Then
                            dobles(1) = dobles(0) / 2
                            dobles(2) = dobles(0) / 2
                            dobles(3) = dobles(0) / 2
                        Else
                            dobles(1) = nExentosD
                            dobles(2) = dobles(0) - nExentosD
                            dobles(3) = nExentosD
                        End If
                    End If

                    '' 03-03-2021
                    If (AcumEx + dobles(3)) > nExentosD Then
                        ' When the week's earlier exemption plus this one would pass the cap, only
                        ' the headroom is exempt. For example, with AcumEx 400, a cap of 500 and
                        ' 150 exempt, slot 1 becomes 100 and slot 3 becomes 500. Slot 2 is left as
                        ' computed above.
                        dobles(1) = (nExentosD - AcumEx)
                        dobles(1) = IIf(dobles(1) < 0, 0, dobles(1))
                        dobles(3) = nExentosD
                    Else
                        ' Otherwise slot 3 carries the running exempt total, AcumEx plus this
                        ' call's exempt part.
                        dobles(3) = AcumEx + dobles(3)
                    End If
                    '' 03-03-2021

                End If
                ' The array returned is the same one the code filled through dobles, because both
                ' names refer to a single array.
                Return HorasExtra

            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices triple overtime hours at three times the hourly rate (daily salary over 8). The
    ''' amount goes in slot 0 and is repeated in slot 2, and no exempt part is computed. For
    ''' example, SueldoDiario 400 and 3 hours give 450.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR As CLS_TRABAJADORc, Horas As Double) As Double()
        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim HorasExtra_01(3) As Double
        Try

            With mTRABAJADOR
                lTRABAJADOR = mTRABAJADOR
                ' With Horas of zero or less, the four-slot array comes back with every slot zero.
                If Horas > 0 Then
                    Dim triple_01 As Double() 'VAr Array

                    triple_01 = HorasExtra_01

                    triple_01(0) = (lTRABAJADOR.SueldoDiario / 8) * 3 * Horas

                    triple_01(2) = triple_01(0)
                    triple_01(2) = triple_01(0)

                End If
                Return HorasExtra_01

            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Prices worked holidays at double the daily salary per day and limits the exempt part to five
    ''' base amounts per started day, also counting the week's earlier exemption.
    ''' </summary>
    Private Function SUB_FESTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                 Dias As Double, MontoAnterior As Double, nExentos As Double,
                                 AcumEx As Double, ExentoUMA As Boolean) As Double()
        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim LiqSeptimo As Double
        Dim Festivo(4) As Double
        Try
            With mTRABAJADOR
                lTRABAJADOR = mTRABAJADOR
                If Dias > 0 Then
                    Dim nExentosD As Double

                    nExentosD = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                    ' The nExentos argument is replaced by the day count rounded up. For example,
                    ' Dias 1.5 gives 2 and Dias 1 gives 1.
                    nExentos = (IIf((Dias - Decimal.Truncate(Dias)) > 0, Decimal.Add(Decimal.Truncate(Dias), Decimal.One), Decimal.Truncate(Dias)))
                    ' For example, a base amount of 100 and 1 day give a cap of 500.
                    LiqSeptimo = ((nExentosD) * 5) * nExentos
                    ' For example, SueldoDiario 400 and 1 day give 800.
                    Festivo(0) = ((lTRABAJADOR.SueldoDiario * 2)) * Dias
                    If lTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Festivo(1) = Festivo(0)
                        Festivo(3) = Festivo(0)
                    Else
                        ' Half the amount is exempt unless it passes the cap. Continuing the
                        ' example, 400 is no more than 500, so 400 is exempt and 400 taxed.
                        If (Festivo(0) / 2) <= LiqSeptimo Then
                            Festivo(1) = Festivo(0) / 2
                            Festivo(2) = Festivo(0) / 2
                            Festivo(3) = Festivo(0) / 2
                        Else
                            Festivo(1) = LiqSeptimo
                            Festivo(2) = Festivo(0) - LiqSeptimo
                            Festivo(3) = LiqSeptimo
                        End If

                    End If
                    ' Same AcumEx limit as for double hours: only the headroom under the cap stays
                    ' exempt, and slot 3 becomes the new running total.
                    If (AcumEx + Festivo(3)) > LiqSeptimo Then
                        Festivo(1) = (LiqSeptimo - AcumEx)
                        Festivo(1) = IIf(Festivo(1) < 0, 0, Festivo(1))
                        Festivo(3) = LiqSeptimo
                    Else
                        Festivo(3) = AcumEx + Festivo(3)
                    End If
                End If
                Return Festivo

            End With
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices worked rest days like holidays, at double the daily salary per day. Here the cap is
    ''' five base amounts times the nExentos argument, which the caller passes as its row count c.
    ''' For example, a base of 100 and c = 2 give a cap of 1000.
    ''' </summary>
    Private Function SUB_DESCANSO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double,
                                  MontoAnterior As Double, nExentos As Double, AcumEx As Double,
                                  ExentoUMA As Boolean) As Double()
        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim LiqSeptimo As Double
        Dim Descanso(4) As Double
        Try
            With mTRABAJADOR
                lTRABAJADOR = mTRABAJADOR
                If Dias > 0 Then
                    Dim nExentosD As Double

                    nExentosD = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                    LiqSeptimo = ((nExentosD) * 5) * nExentos
                    Descanso(0) = ((lTRABAJADOR.SueldoDiario * 2)) * Dias

                    ' A worker at or below SalarioMinimoDf has the whole amount exempt before the
                    ' AcumEx limit; otherwise half is exempt, up to the cap.
                    If lTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Descanso(1) = Descanso(0)
                        Descanso(3) = Descanso(0)
                    Else
                        If (Descanso(0) / 2) <= LiqSeptimo Then
                            Descanso(1) = Descanso(0) / 2
                            Descanso(2) = Descanso(0) / 2
                            Descanso(3) = Descanso(0) / 2
                        Else
                            Descanso(1) = LiqSeptimo
                            Descanso(2) = Descanso(0) - LiqSeptimo
                            Descanso(3) = LiqSeptimo
                        End If

                    End If

                    ' The exempt part is cut to the headroom left by AcumEx, and the running total
                    ' in slot 3 is capped at the cap.
                    If (AcumEx + Descanso(3)) > LiqSeptimo Then
                        Descanso(1) = (LiqSeptimo - AcumEx)
                        Descanso(1) = IIf(Descanso(1) < 0, 0, Descanso(1))
                        Descanso(3) = LiqSeptimo
                    Else
                        Descanso(3) = AcumEx + Descanso(3)
                    End If

                End If
                Return Descanso

            End With
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices fixed overtime hours at double a rate of daily salary over 7. The cap is five base
    ''' amounts whatever the Categoria, and no AcumEx limit is applied. With Horas of zero or less,
    ''' every slot is zero.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                       Horas As Double, MontoAnterior As Double, nExentos As Integer,
                                       AcumEx As Double, ExentoUMA As Boolean) As Double()


        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim nExentosD As Double
        Dim HorasExtra(4) As Double

        '' FIJAS 
        '' 22/09/2021. Horas Extras Fijas

        Try
            With mTRABAJADOR
                lTRABAJADOR = mTRABAJADOR

                If Horas > 0 Then
                    nExentosD = (CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5)
                    Dim dobles As Double() 'VAr Array
                    Dim basedobles As Double
                    dobles = HorasExtra
                    basedobles = 0

                    '-----------------------------------------------------------------------------------------
                    '' horas extras fijas, al estar fijas. se asume que siempre son los mismos días. 7
                    '' 22/09/2021.

                    dobles(0) = (lTRABAJADOR.SueldoDiario / 7) * 2 * Horas

                    ' For example, SueldoDiario 350 and 2 hours give 350/7*2*2 = 200. Above
                    ' SalarioMinimoDf, 100 is exempt if the cap allows; at or below it, all 200 is
                    ' exempt.
                    If lTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        dobles(1) = dobles(0)
                        dobles(3) = dobles(0)
                    Else
                        If (dobles(0) / 2) <= nExentosD Then
                            dobles(1) = dobles(0) / 2
                            dobles(2) = dobles(0) / 2
                            dobles(3) = dobles(0) / 2
                        Else
                            dobles(1) = nExentosD
                            dobles(2) = dobles(0) - nExentosD
                            dobles(3) = nExentosD
                        End If
                    End If

                End If
                ' Slot 3 here is just this call's exempt amount; the caller adds slot 1 to AcumEx
                ' itself.
                Return HorasExtra

            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

#End Region


#Region "Primas"

    ''' <summary>
    ''' Double shifts are paid at twice the daily salary per captured shift and are always fully
    ''' taxed. For example, Cap1 2 and SueldoDiario 400 give 1600.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            lCONCEPTOS = mCONCEPTOS
            With lCONCEPTOS
                ' A captured concept prefers the shift count in Cap1, then a fixed amount in Cap2,
                ' and otherwise pays zero.
                If .Item("15").Capturado Then
                    If lCONCEPTOS.Item("15").Cap1 <> 0 Then
                        lCONCEPTOS.Item("15").Total = lCONCEPTOS.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    ElseIf lCONCEPTOS.Item("15").Cap2 <> 0 Then
                        lCONCEPTOS.Item("15").Total = lCONCEPTOS.Item("15").Cap2
                    Else
                        lCONCEPTOS.Item("15").Total = 0
                    End If
                Else
                    ' When not captured, only Cap1 is used, so a zero Cap1 gives a zero Total.
                    lCONCEPTOS.Item("15").Total = lCONCEPTOS.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                ' With Exento set to zero, Gravado always equals Total.
                lCONCEPTOS.Item("15").Exento = 0
                lCONCEPTOS.Item("15").Gravado = lCONCEPTOS.Item("15").Total - lCONCEPTOS.Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the worked-holiday concept from captured days and an extra amount, then exempts
    ''' half of it up to five or ten base amounts. It overwrites "17" and "EX17" instead of adding
    ''' to them.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim UMA As Double
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc
            lCONCEPTOS = mCONCEPTOS
            lTRABAJADOR = mTRABAJADOR
            ' The base is chosen by the concept's AplicaUma text being exactly "SI". This is a
            ' different flag from the Exento_UMA used in p_10_HORAS_EXTRAS_.
            UMA = CDbl(IIf(lCONCEPTOS.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            With lTRABAJADOR
                ' Cap1 is days at double the daily salary and Cap2 is a fixed amount added on top.
                lCONCEPTOS.Item("17").Total = (lCONCEPTOS.Item("17").Cap1 * lTRABAJADOR.SueldoDiario * 2) + lCONCEPTOS.Item("17").Cap2
                ' "PGR1" accumulates, so each call adds this Total again.
                lCONCEPTOS.Item("PGR1").Total += lCONCEPTOS.Item("17").Total
                lCONCEPTOS.Item("17").Exento = 0
                ' Fewer than 2 days caps the exemption at five base amounts; 2 or more caps it at
                ' ten. For example, Cap1 1, SueldoDiario 400, Cap2 0 and a base of 100 give Total
                ' 800, with 400 exempt because 400 is under 500.
                If lCONCEPTOS.Item("17").Cap1 < 2 Then
                    If (lCONCEPTOS.Item("17").Total / 2) > (UMA * 5) Then
                        lCONCEPTOS.Item("17").Exento = UMA * 5
                    Else
                        lCONCEPTOS.Item("17").Exento = lCONCEPTOS.Item("17").Total / 2
                    End If
                Else
                    If (lCONCEPTOS.Item("17").Total / 2) > (UMA * 10) Then
                        lCONCEPTOS.Item("17").Exento = UMA * 10
                    Else
                        lCONCEPTOS.Item("17").Exento = lCONCEPTOS.Item("17").Total / 2
                    End If
                End If
                ' "EX17" is assigned, not added, so it holds only this concept's exemption.
                lCONCEPTOS.Item("EX17").Total = lCONCEPTOS.Item("17").Exento
                lCONCEPTOS.Item("17").Gravado = lCONCEPTOS.Item("17").Total - lCONCEPTOS.Item("17").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Applies the same half-exempt rule as the holiday concept to the rest-day concept "18",
    ''' overwriting "18" and "EX18".
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim UMA As Double
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc
            lCONCEPTOS = mCONCEPTOS
            lTRABAJADOR = mTRABAJADOR
            UMA = CDbl(IIf(lCONCEPTOS.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            With lTRABAJADOR
                ' Total is recalculated only for a captured concept, preferring days in Cap1, then
                ' the amount in Cap2, otherwise zero. An uncaptured concept keeps whatever Total
                ' it already held, such as the amount added by p_10_HORAS_EXTRAS_.
                If lCONCEPTOS.Item("18").Capturado Then
                    If lCONCEPTOS.Item("18").Cap1 <> 0 Then
                        lCONCEPTOS.Item("18").Total = lCONCEPTOS.Item("18").Cap1 * lTRABAJADOR.SueldoDiario * 2
                    ElseIf lCONCEPTOS.Item("18").Cap2 <> 0 Then
                        lCONCEPTOS.Item("18").Total = lCONCEPTOS.Item("18").Cap2
                    Else
                        lCONCEPTOS.Item("18").Total = 0
                    End If
                End If
                lCONCEPTOS.Item("18").Exento = 0
                ' For example, an uncaptured Total of 1200 with Cap1 0 and a base of 100 gives 500
                ' exempt, because half (600) passes five bases, and 700 taxed.
                If lCONCEPTOS.Item("18").Cap1 < 2 Then
                    If (lCONCEPTOS.Item("18").Total / 2) > (UMA * 5) Then
                        lCONCEPTOS.Item("18").Exento = UMA * 5
                    Else
                        lCONCEPTOS.Item("18").Exento = lCONCEPTOS.Item("18").Total / 2
                    End If
                Else
                    If (lCONCEPTOS.Item("18").Total / 2) > (UMA * 10) Then
                        lCONCEPTOS.Item("18").Exento = UMA * 10
                    Else
                        lCONCEPTOS.Item("18").Exento = lCONCEPTOS.Item("18").Total / 2
                    End If
                End If
                ' "EX18" is overwritten with this concept's exemption, replacing any amount added
                ' earlier.
                lCONCEPTOS.Item("EX18").Total = lCONCEPTOS.Item("18").Exento
                lCONCEPTOS.Item("18").Gravado = lCONCEPTOS.Item("18").Total - lCONCEPTOS.Item("18").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function


#End Region

#End Region


End Class
