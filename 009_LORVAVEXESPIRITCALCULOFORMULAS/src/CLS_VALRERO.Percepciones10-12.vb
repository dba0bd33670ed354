' Computes overtime and related pay concepts (double and triple overtime hours, fixed overtime,
' holiday and rest-day work, salary advance) and writes them into a concept collection keyed by
' code strings such as "10", "11", "17", "18", "10C", each split into Total, Exento and Gravado.
' p_10_HORAS_EXTRAS_ folds the time records into one record per week, splits each week's hours
' into doubles and triples, and calls the private SUB_ helpers. Each helper returns a Double array
' holding pay, exempt part, taxable part and exempt part again. A weekly exempt allowance of five
' times the daily UMA or minimum wage from gPARAMS02 is spent in a fixed order: doubles, holiday,
' rest day, then fixed hours. The other p_ routines price manually captured amounts, and several
' add into the shared EX10, EXEN and PGR1 accumulators.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_VALRERO
    Implements I_FORMULARIO


#Region "Prestaciones"

#Region "HORAS EXTRAS Y FIJAS"
    ''' <summary>
    ''' Returns nothing meaningful. The whole result is left in mCONCEPTOS. Only 10, EX10 and 11 are
    ''' zeroed first. Totals for 17, 18, 10C, EX17, EX18, PGR1 and EXEN are added to, so the
    ''' caller's starting values carry into them. A Nothing time collection leaves every concept
    ''' untouched.
    ''' </summary>
    Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim [SUB] As CLS_COLLECTION_CONCEPTOS
        Dim SubTotal, PeriodoHrs As Double
        Dim TrabajadorHrs As CLS_TIEMPoEXTRA_COLLECTION
        Dim TrabajadorHr As CLS_TIEMPoEXTRA
        Dim NewTrabajadorHr As CLS_TIEMPoEXTRA
        Dim ExentoHrs(), ExentoHrs11(), ExentoFestivo(), ExentoDescanso(), ExentoHrsFijas() As Double
        Dim Cont, SemanaAnt, KEY As Integer
        Dim FactorUma As Double
        Dim CapUMA, TotalPrest As Double
        If mCONCEPTOSHrs IsNot Nothing Then
            Try
                [SUB] = mCONCEPTOS
                [SUB].Item("10").Total = 0
                [SUB].Item("EX10").Total = 0
                [SUB].Item("11").Total = 0
                SubTotal = 0
                ' First pass: builds TrabajadorHrs with one entry per week, keyed by the week
                ' number as text, adding up all amounts of consecutive records of that week. Cont
                ' counts the raw records, not the weeks.
                TrabajadorHrs = New CLS_TIEMPoEXTRA_COLLECTION
                Cont = 0
                For Each TrabajadorHr In mCONCEPTOSHrs
                    Cont = Cont + 1
                    ' A new week is detected only by comparison with the previous record's week.
                    ' Records must therefore arrive grouped by Semana for the merge to work.
                    If TrabajadorHr.Semana <> SemanaAnt Then
                        NewTrabajadorHr = New CLS_TIEMPoEXTRA
                        NewTrabajadorHr.ClaveConcepto = TrabajadorHr.Semana.ToString
                    Else
                        ' Same week as the record before, so the entry already in TrabajadorHrs is
                        ' fetched and summed into.
                        NewTrabajadorHr = TrabajadorHrs.Item(TrabajadorHr.Semana.ToString)
                    End If
                    NewTrabajadorHr.DescansoActuales += TrabajadorHr.DescansoActuales
                    NewTrabajadorHr.DescansoAnteriores += TrabajadorHr.DescansoAnteriores
                    NewTrabajadorHr.DescansoTotal += TrabajadorHr.DescansoTotal
                    NewTrabajadorHr.FestivoActual += TrabajadorHr.FestivoActual
                    NewTrabajadorHr.FestivoAnteriores += TrabajadorHr.FestivoAnteriores
                    NewTrabajadorHr.FestivoTotal += TrabajadorHr.FestivoTotal
                    NewTrabajadorHr.HorasExtraActuales += TrabajadorHr.HorasExtraActuales
                    NewTrabajadorHr.HorasExtraAnteriores += TrabajadorHr.HorasExtraAnteriores
                    NewTrabajadorHr.HorasExtraTotales += TrabajadorHr.HorasExtraTotales
                    NewTrabajadorHr.HorasExtra_fijas += TrabajadorHr.HorasExtra_fijas
                    NewTrabajadorHr.ClavePeriodo = TrabajadorHr.ClavePeriodo
                    NewTrabajadorHr.Semana = TrabajadorHr.Semana
                    ' A week counts as truncated if any one of its records is truncated. Such
                    ' weeks are skipped entirely in the second pass.
                    NewTrabajadorHr.IsSemanaTrunca = NewTrabajadorHr.IsSemanaTrunca Or TrabajadorHr.IsSemanaTrunca
                    ' The entry is added only when it was created in this iteration, so each week
                    ' is stored once.
                    If TrabajadorHr.Semana <> SemanaAnt Then TrabajadorHrs.Add(NewTrabajadorHr)
                    SemanaAnt = TrabajadorHr.Semana
                Next
                SemanaAnt = 0
                ' The exemption base is chosen from concept 10's Exento_UMA flag. It is used here
                ' for every concept in the week, including 17, 18 and 10C.
                CapUMA = IIf([SUB].Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                For Each TrabajadorHr In TrabajadorHrs
                    ' Weekly exempt allowance, restored on every iteration, so each week gets its
                    ' own five-base cap. For example, a base of 100 gives 500 per week. The
                    ' concepts below consume it in order.
                    TotalPrest = CapUMA * 5
                    If TrabajadorHr.Semana <> SemanaAnt Then
                        SubTotal = 0
                    End If
                    ' nExentos for the helpers is the raw record count. Of the helpers, only
                    ' SUB_DESCANSO_ uses it, multiplying its cap by it.
                    PeriodoHrs = Cont
                    KEY = 9
                    ' The first KEY (9) actual extra hours of the week are doubles and the excess
                    ' is triples. For example, 12 hours add 9 to doubles and 3 to triples, and 7
                    ' hours add 7 and 0. The values are added to whatever the merged record
                    ' already holds.
                    TrabajadorHr.HorasExtraDobles += IIf(TrabajadorHr.HorasExtraActuales >= KEY, KEY, TrabajadorHr.HorasExtraActuales)
                    TrabajadorHr.HorasExtraTriples += IIf(TrabajadorHr.HorasExtraActuales >= KEY, TrabajadorHr.HorasExtraActuales - KEY, 0)

                    If Not TrabajadorHr.IsSemanaTrunca Then

                        ' Pays the doubles. ExentoHrs(0) is the pay and ExentoHrs(1) is the
                        ' helper's exempt part, already capped at five bases.
                        ExentoHrs = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, TrabajadorHr.HorasExtraDobles, 0, CInt(PeriodoHrs), SubTotal, [SUB].Item("10").Exento_UMA)
                        [SUB].Item("10").Cap1 += TrabajadorHr.HorasExtraDobles
                        [SUB].Item("10").Total += ExentoHrs(0)
                        SubTotal += ExentoHrs(1)

                        FactorUma = ExentoHrs(1)
                        ' If the exempt part reaches the remaining allowance, only the allowance
                        ' is exempt and it is used up. Gravado is recalculated from the running 10
                        ' Total, which covers all weeks so far.
                        If FactorUma >= TotalPrest Then 'Exento
                            [SUB].Item("EX10").Total += TotalPrest
                            [SUB].Item("10").Exento += TotalPrest
                            [SUB].Item("10").Gravado = [SUB].Item("10").Total - [SUB].Item("10").Exento
                            TotalPrest = 0
                        ElseIf [SUB].Item("10").Total > 0 Then
                            [SUB].Item("EX10").Total += ExentoHrs(1)
                            [SUB].Item("10").Exento += ExentoHrs(1)
                            [SUB].Item("10").Gravado = [SUB].Item("10").Total - [SUB].Item("10").Exento
                            TotalPrest -= ExentoHrs(1)
                            TotalPrest = IIf(TotalPrest <= 0, 0, TotalPrest)
                        End If

                        ' Triples are never exempt. The full triple pay goes to 11 as taxable and
                        ' is also added to PGR1 through element 2.
                        ExentoHrs11 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, TrabajadorHr.HorasExtraTriples)
                        [SUB].Item("11").Cap1 += TrabajadorHr.HorasExtraTriples
                        [SUB].Item("11").Total += ExentoHrs11(0)
                        [SUB].Item("PGR1").Total += ExentoHrs11(2)
                        [SUB].Item("11").Exento = 0
                        [SUB].Item("11").Gravado = [SUB].Item("11").Total - [SUB].Item("11").Exento

                        ' Holiday work is priced with concept 17's own Exento_UMA flag, but its
                        ' exempt part competes for the same weekly allowance left over after the
                        ' doubles.
                        ExentoFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, TrabajadorHr.FestivoActual, 0, PeriodoHrs, SubTotal, [SUB].Item("17").Exento_UMA)
                        [SUB].Item("17").Cap1 += TrabajadorHr.FestivoActual
                        [SUB].Item("17").Total += ExentoFestivo(0)
                        SubTotal += ExentoFestivo(1)
                        FactorUma = ExentoFestivo(1)
                        ' The TotalPrest > 0 guards keep an exhausted allowance from adding
                        ' anything. With an allowance of 0, only the third branch applies and it
                        ' just refreshes Gravado.
                        If FactorUma >= TotalPrest And TotalPrest > 0 Then 'Exento
                            [SUB].Item("EX17").Total += TotalPrest
                            [SUB].Item("17").Exento += TotalPrest
                            [SUB].Item("17").Gravado = [SUB].Item("17").Total - [SUB].Item("17").Exento
                            TotalPrest = 0
                        ElseIf FactorUma > 0 And TotalPrest > 0 And FactorUma < TotalPrest Then
                            [SUB].Item("EX17").Total += ExentoFestivo(1)
                            [SUB].Item("17").Exento += ExentoFestivo(1)
                            [SUB].Item("17").Gravado = [SUB].Item("17").Total - [SUB].Item("17").Exento
                            TotalPrest -= ExentoFestivo(1)
                            TotalPrest = IIf(TotalPrest <= 0, 0, TotalPrest)
                        ElseIf [SUB].Item("17").Total <> 0 And FactorUma > 0 Then
                            [SUB].Item("EX17").Total += 0
                            [SUB].Item("17").Exento += 0
                            [SUB].Item("17").Gravado = [SUB].Item("17").Total - [SUB].Item("17").Exento
                        End If

                        ' Rest-day work is handled like holiday work. The difference is that the
                        ' helper's cap scales with the record count rather than with the days.
                        ExentoDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, TrabajadorHr.DescansoActuales, 0, PeriodoHrs, SubTotal, [SUB].Item("18").Exento_UMA)
                        [SUB].Item("18").Cap1 += TrabajadorHr.DescansoActuales
                        [SUB].Item("18").Total += ExentoDescanso(0)
                        SubTotal += ExentoDescanso(1)
                        FactorUma = ExentoDescanso(1)
                        If FactorUma >= TotalPrest And TotalPrest > 0 Then 'Exento
                            [SUB].Item("EX18").Total += TotalPrest
                            [SUB].Item("18").Exento += TotalPrest
                            [SUB].Item("18").Gravado = [SUB].Item("18").Total - [SUB].Item("18").Exento
                            TotalPrest = 0
                        ElseIf FactorUma > 0 And TotalPrest > 0 And FactorUma < TotalPrest Then
                            [SUB].Item("EX18").Total += ExentoDescanso(1)
                            [SUB].Item("18").Exento += ExentoDescanso(1)
                            [SUB].Item("18").Gravado = [SUB].Item("18").Total - [SUB].Item("18").Exento
                            TotalPrest -= ExentoDescanso(1)
                            TotalPrest = IIf(TotalPrest <= 0, 0, TotalPrest)
                        ElseIf [SUB].Item("18").Total <> 0 And FactorUma >= 0 Then
                            [SUB].Item("EX18").Total += 0
                            [SUB].Item("18").Exento += 0
                            [SUB].Item("18").Gravado = [SUB].Item("18").Total - [SUB].Item("18").Exento
                            TotalPrest = 0
                        End If
                        'horas fijas 10C

                        ExentoHrsFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, TrabajadorHr.HorasExtra_fijas, 0, CInt(PeriodoHrs), SubTotal, [SUB].Item("10C").Exento_UMA)
                        ' Fixed hours take whatever allowance remains. Their exempt part is booked
                        ' on 10C.Exento but accumulated into EX10, not into a separate
                        ' accumulator.
                        [SUB].Item("10C").Cap1 += TrabajadorHr.HorasExtra_fijas
                        [SUB].Item("10C").Total += ExentoHrsFijas(0)
                        SubTotal += ExentoHrsFijas(1)
                        FactorUma = ExentoHrsFijas(1)
                        If FactorUma >= TotalPrest And TotalPrest > 0 Then 'Exento
                            [SUB].Item("EX10").Total += TotalPrest
                            [SUB].Item("10C").Exento += TotalPrest
                            [SUB].Item("10C").Gravado = [SUB].Item("10C").Total - [SUB].Item("10C").Exento
                            TotalPrest = 0
                        ElseIf FactorUma > 0 And TotalPrest > 0 And FactorUma < TotalPrest Then
                            [SUB].Item("EX10").Total += ExentoHrsFijas(1)
                            [SUB].Item("10C").Exento += ExentoHrsFijas(1)
                            [SUB].Item("10C").Gravado = [SUB].Item("10C").Total - [SUB].Item("10C").Exento
                            TotalPrest -= ExentoHrsFijas(1)
                            TotalPrest = IIf(TotalPrest <= 0, 0, TotalPrest)
                        ElseIf [SUB].Item("10C").Total <> 0 And FactorUma >= 0 Then
                            [SUB].Item("EX10").Total += 0
                            [SUB].Item("10C").Exento += 0
                            [SUB].Item("10C").Gravado = [SUB].Item("10C").Total - [SUB].Item("10C").Exento
                            TotalPrest = 0
                        End If

                        ' SemanaAnt advances only for weeks actually processed. SubTotal is reset
                        ' at the top of the next differing week.
                        SemanaAnt = TrabajadorHr.Semana
                    End If
                Next
                ' The final exempt total adds the three weekly accumulators. EX10 already includes
                ' the fixed-hour exemptions.
                [SUB].Item("EXEN").Total += [SUB].Item("EX10").Total
                [SUB].Item("EXEN").Total += [SUB].Item("EX17").Total
                [SUB].Item("EXEN").Total += [SUB].Item("EX18").Total

            Catch ex As Exception
                ' Any error, including an array of Nothing returned by a failing helper, is shown
                ' in a message box. Processing stops partway and leaves the concepts partly
                ' updated.
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Prices triple hours at three times the hourly rate, where the hourly rate is SueldoDiario /
    ''' 8. For example, 400 / 8 * 3 * 3 hours = 450. Element 1 (exempt) stays 0. Element 2 repeats
    ''' the pay as the taxable part. Zero or negative hours return an all-zero array.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim TRABAJDOR As CLS_TRABAJADORc
        Dim HORAS_EXTRA(3) As Double
        Try
            TRABAJDOR = mTRABAJADOR
            If Horas > 0 Then
                HORAS_EXTRA(0) = TRABAJDOR.SueldoDiario / 8 * 3 * Horas
                HORAS_EXTRA(2) = HORAS_EXTRA(0)
                HORAS_EXTRA(2) = HORAS_EXTRA(0)
            End If
            Return HORAS_EXTRA

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns {pay, exempt, taxable, exempt}. MontoAnterior, nExentos and AcumEx do not affect the
    ''' result. On an exception it shows a message and returns Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim TRABAJDOR As CLS_TRABAJADORc
        Dim HORAS_EXTRA(4), CapUMA As Double
        Try
            TRABAJDOR = mTRABAJADOR
            If Horas > 0 Then
                CapUMA = (IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5
                ' Double rate per hour: SueldoDiario / 8 * 2. For example, 400 / 8 * 2 * 9 hours =
                ' 900.
                HORAS_EXTRA(0) = TRABAJDOR.SueldoDiario / 8 * 2 * Horas
                ' Half of the pay is exempt up to five bases. With 900 pay and a base of 100 (cap
                ' 500), 450 is exempt and 450 taxable. With 1200 pay, 500 is exempt and 700
                ' taxable.
                If (HORAS_EXTRA(0) / 2) <= CapUMA Then
                    HORAS_EXTRA(1) = HORAS_EXTRA(0) / 2
                    HORAS_EXTRA(2) = HORAS_EXTRA(0) / 2
                    HORAS_EXTRA(3) = HORAS_EXTRA(0) / 2
                Else
                    HORAS_EXTRA(1) = CapUMA
                    HORAS_EXTRA(2) = HORAS_EXTRA(0) - CapUMA
                    HORAS_EXTRA(3) = CapUMA
                End If
            End If
            Return HORAS_EXTRA

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_P_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same array layout as the doubles helper, but the hourly rate is SueldoDiario / 7. There is
    ''' also a full-exemption case for low salaries.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim TRABAJDOR As CLS_TRABAJADORc
        Dim HORAS_EXTRA(4), CapUMA As Double
        Try
            TRABAJDOR = mTRABAJADOR
            If Horas > 0 Then
                CapUMA = (IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5
                ' For example, 350 / 7 * 2 * 3 hours = 300.
                HORAS_EXTRA(0) = TRABAJDOR.SueldoDiario / 7 * 2 * Horas
                ' A worker earning no more than the minimum wage gets the entire amount exempt,
                ' with no five-base cap. Element 2 then stays 0.
                If TRABAJDOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    HORAS_EXTRA(1) = HORAS_EXTRA(0)
                    HORAS_EXTRA(3) = HORAS_EXTRA(0)
                ElseIf (HORAS_EXTRA(0) / 2) <= CapUMA Then
                    HORAS_EXTRA(1) = HORAS_EXTRA(0) / 2
                    HORAS_EXTRA(2) = HORAS_EXTRA(0) / 2
                    HORAS_EXTRA(3) = HORAS_EXTRA(0) / 2
                Else
                    HORAS_EXTRA(1) = CapUMA
                    HORAS_EXTRA(2) = HORAS_EXTRA(0) - CapUMA
                    HORAS_EXTRA(3) = CapUMA
                End If
            End If
            Return HORAS_EXTRA

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices rest days at twice the daily salary per day. Half is exempt up to five bases times
    ''' nExentos, which is the raw record count passed by p_10_HORAS_EXTRAS_. For example, 1 day at
    ''' 400 pays 800, and with a base of 100 and 2 records the cap is 1000, so 400 is exempt.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim TRABAJDOR As CLS_TRABAJADORc
        Dim HORAS_EXTRA(4), CapUMA As Double
        Try
            TRABAJDOR = mTRABAJADOR
            If Dias > 0 Then
                CapUMA = (IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
                HORAS_EXTRA(0) = TRABAJDOR.SueldoDiario * 2 * Dias
                If (HORAS_EXTRA(0) / 2) <= CapUMA Then
                    HORAS_EXTRA(1) = HORAS_EXTRA(0) / 2
                    HORAS_EXTRA(2) = HORAS_EXTRA(0) / 2
                    HORAS_EXTRA(3) = HORAS_EXTRA(0) / 2
                Else
                    HORAS_EXTRA(1) = CapUMA
                    HORAS_EXTRA(2) = HORAS_EXTRA(0) - CapUMA
                    HORAS_EXTRA(3) = CapUMA
                End If
            End If
            Return HORAS_EXTRA

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices holiday days at twice the daily salary per day. The cap scales with the number of
    ''' days rounded up, and the incoming nExentos is overwritten.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim TRABAJDOR As CLS_TRABAJADORc
        Dim HORAS_EXTRA(4), CapUMA, valor As Double
        Try
            TRABAJDOR = mTRABAJADOR
            If Dias > 0 Then
                valor = (IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                ' Rounds Dias up to a whole count: 1.5 gives 2 and 2 stays 2. So the cap is the
                ' base times 5 times that count. For example, 100 * 5 * 2 = 1000.
                nExentos = IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))

                CapUMA = valor * 5 * nExentos
                HORAS_EXTRA(0) = TRABAJDOR.SueldoDiario * 2 * Dias
                If (HORAS_EXTRA(0) / 2) <= CapUMA Then
                    HORAS_EXTRA(1) = HORAS_EXTRA(0) / 2
                    HORAS_EXTRA(2) = HORAS_EXTRA(0) / 2
                    HORAS_EXTRA(3) = HORAS_EXTRA(0) / 2
                Else
                    HORAS_EXTRA(1) = CapUMA
                    HORAS_EXTRA(2) = HORAS_EXTRA(0) - CapUMA
                    HORAS_EXTRA(3) = CapUMA
                End If
            End If
            Return HORAS_EXTRA
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 10A uses a captured amount directly as its Total when Capturado is set. Any non-zero 10A is
    ''' wholly taxable, so EX10 receives nothing from it.
    ''' </summary>
    Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim H10, Exen_Gral As Double
        Try
            CONCEPTOS = mCONCEPTOS
            H10 = IIf(CONCEPTOS.Item("10A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            CONCEPTOS.Item("10A").Exento = 0
            CONCEPTOS.Item("10A").Gravado = 0

            If CONCEPTOS.Item("10A").Capturado Then
                CONCEPTOS.Item("10A").Total = CONCEPTOS.Item("10A").Cap1
            End If

            If CONCEPTOS.Item("10A").Total <> 0 Then
                CONCEPTOS.Item("10A").Exento = 0
                CONCEPTOS.Item("10A").Gravado = CONCEPTOS.Item("10A").Total
                CONCEPTOS.Item("EX10").Total += CONCEPTOS.Item("10A").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 10B takes a captured money amount and splits it like the doubles helper. It adds its exempt
    ''' part to EX10 only when the amount was captured.
    ''' </summary>
    Function p_10B_HorasDoblesCapturadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim H10, Exen_Gral As Double
        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            H10 = IIf(CONCEPTOS.Item("10B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Cap of five bases for a single exemption. For example, a base of 100 gives 500.
            Exen_Gral = H10 * 5 * 1 'nExentos
            CONCEPTOS.Item("10B").Exento = 0
            CONCEPTOS.Item("10B").Gravado = 0

            If CONCEPTOS.Item("10B").Capturado Then
                CONCEPTOS.Item("10B").Total = CONCEPTOS.Item("10B").Cap1
                ' A daily salary at or below the chosen base makes the whole captured amount
                ' exempt.
                If TRABAJADOR.SueldoDiario <= H10 Then
                    CONCEPTOS.Item("10B").Exento = CONCEPTOS.Item("10B").Total
                    CONCEPTOS.Item("10B").Gravado = 0
                Else
                    ' Otherwise, half of the amount is exempt up to the cap. For example, 1200
                    ' captured with a cap of 500 gives 500 exempt and 700 taxable, and 800
                    ' captured gives 400 and 400.
                    If CONCEPTOS.Item("10B").Total / 2 <= Exen_Gral Then
                        CONCEPTOS.Item("10B").Exento = CONCEPTOS.Item("10B").Total / 2
                        CONCEPTOS.Item("10B").Gravado = CONCEPTOS.Item("10B").Total / 2
                    Else
                        CONCEPTOS.Item("10B").Exento = Exen_Gral
                        CONCEPTOS.Item("10B").Gravado = CONCEPTOS.Item("10B").Total - Exen_Gral
                    End If
                End If
                CONCEPTOS.Item("EX10").Total += CONCEPTOS.Item("10B").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_10B_HorasDoblesCapturadas : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices captured fixed hours at SueldoDiario / 7 * 2 each and overwrites 10C.Total. It reads
    ''' the exemptions already stored on 10, 17 and 18, so its outcome depends on those having been
    ''' set, as p_10_HORAS_EXTRAS_ does.
    ''' </summary>
    Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim SumFaltDiv, CatFalt, CapUMA, TotalPrest, H10 As Double
        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            If CONCEPTOS.Item("10C").Capturado Then
                ' For example, 3 captured hours at a daily salary of 350 give 3 * 50 * 2 = 300.
                CONCEPTOS.Item("10C").Total = CONCEPTOS.Item("10C").Cap1 * (TRABAJADOR.SueldoDiario / 7) * 2
                CONCEPTOS.Item("10C").Exento = 0
                CONCEPTOS.Item("10C").Gravado = 0
                H10 = IIf(CONCEPTOS.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                CapUMA = H10 * 5
                If CONCEPTOS.Item("10C").Total <> 0 Then

                    If TRABAJADOR.SueldoDiario <= H10 Then
                        CONCEPTOS.Item("10C").Exento = CONCEPTOS.Item("10C").Total
                        CONCEPTOS.Item("10C").Gravado = 0
                    Else
                        If (CONCEPTOS.Item("10C").Total / 2) <= CapUMA Then
                            CONCEPTOS.Item("10C").Exento = CONCEPTOS.Item("10C").Total / 2
                            CONCEPTOS.Item("10C").Gravado = CONCEPTOS.Item("10C").Total / 2
                        Else
                            CONCEPTOS.Item("10C").Exento = CapUMA
                            CONCEPTOS.Item("10C").Gravado = CONCEPTOS.Item("10C").Total - CapUMA
                        End If
                        ' If the weekly-style exemptions already granted on 10, 17 and 18 together
                        ' exceed the five-base cap, 10C loses its exemption entirely and becomes
                        ' fully taxable.
                        If CONCEPTOS.Item("10").Exento + CONCEPTOS.Item("17").Exento + CONCEPTOS.Item("18").Exento > CapUMA Then
                            CONCEPTOS.Item("10C").Exento = 0
                            CONCEPTOS.Item("10C").Gravado = CONCEPTOS.Item("10C").Total
                        End If
                    End If
                    ' The 10C exempt part is added to both EX10 and EXEN directly, since this
                    ' routine runs outside the EXEN summation in p_10_HORAS_EXTRAS_.
                    CONCEPTOS.Item("EX10").Total += CONCEPTOS.Item("10C").Exento
                    CONCEPTOS.Item("EXEN").Total += CONCEPTOS.Item("10C").Exento
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 11A copies a captured amount into Total and Gravado, making it fully taxable. Exento is left
    ''' as it was, and nothing happens when it is not captured.
    ''' </summary>
    Function p_11A_HorasTriplesCapturadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim H11 As Double
        Try
            CONCEPTOS = mCONCEPTOS
            H11 = IIf(CONCEPTOS.Item("11A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If CONCEPTOS.Item("11A").Capturado Then
                CONCEPTOS.Item("11A").Total = CONCEPTOS.Item("11A").Cap1
                CONCEPTOS.Item("11A").Gravado = CONCEPTOS.Item("11A").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("p_11A_HorasTriplesCapturadas : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Salary advance: Cap1 is a number of days priced at the daily salary, and Cap2 is an extra
    ''' fixed amount. For example, 2 days at 300 plus 100 gives 700. The whole total is taxable and
    ''' is also added to PGR1.
    ''' </summary>
    Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            ' Cap1 is tested as a Boolean, so any non-zero value counts. When Cap1 is zero, Total
            ' is not reset, and Cap2 is added onto whatever Total already holds.
            If CONCEPTOS.Item("12").Cap1 Then
                CONCEPTOS.Item("12").Total = CONCEPTOS.Item("12").Cap1 * TRABAJADOR.SueldoDiario
            End If
            CONCEPTOS.Item("12").Total += CONCEPTOS.Item("12").Cap2
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("12").Total
            CONCEPTOS.Item("12").Exento = 0
            CONCEPTOS.Item("12").Gravado = CONCEPTOS.Item("12").Total - CONCEPTOS.Item("12").Exento
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

End Class
